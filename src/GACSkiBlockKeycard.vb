Imports GBasic
Imports GData
Imports GDevice

Public Class GACSkiBlockKeycard
        ''' <summary>
        ''' SDInternalRef and SDCurrentCode must both be nonzero for Block to pass validation; the
        ''' date and string fields are object references that New creates.
        ''' </summary>
        Private mvarSDInternalRef As Integer
        Private mvarSDCurrentCode As Integer
        Private mvarSDChid As Short
        Private mvarSDBlockDate As GBDate
        Private mvarSDBlockLabel As GBString
        Private mvarSDEndDate As GBDate
        Private mvarSDSerialNumber As GBString

        Public Property SDInternalRef() As Integer
            Get
                SDInternalRef = mvarSDInternalRef
            End Get
            Set(ByVal Value As Integer)
                mvarSDInternalRef = Value
            End Set
        End Property

        Public Property SDCurrentCode() As Integer
            Get
                SDCurrentCode = mvarSDCurrentCode
            End Get
            Set(ByVal Value As Integer)
                mvarSDCurrentCode = Value
            End Set
        End Property

        Public Property SDChid() As Short
            Get
                SDChid = mvarSDChid
            End Get
            Set(ByVal Value As Short)
                mvarSDChid = Value
            End Set
        End Property

        Public Property SDBlockDate() As GBDate
            Get
                SDBlockDate = mvarSDBlockDate
            End Get
            Set(ByVal Value As GBDate)
                mvarSDBlockDate = Value
            End Set
        End Property

        Public Property SDBlockLabel() As GBString
            Get
                SDBlockLabel = mvarSDBlockLabel
            End Get
            Set(ByVal Value As GBString)
                mvarSDBlockLabel = Value
            End Set
        End Property

        Public Property SDEndDate() As GBDate
            Get
                SDEndDate = mvarSDEndDate
            End Get
            Set(ByVal Value As GBDate)
                mvarSDEndDate = Value
            End Set
        End Property

        Public Property SDSerialNumber() As GBString
            Get
                SDSerialNumber = mvarSDSerialNumber
            End Get
            Set(ByVal Value As GBString)
                mvarSDSerialNumber = Value
            End Set
        End Property

        ''' <summary>
        ''' Block is the only operation here that validates before calling MSD370; the others go
        ''' straight to the store. On a validation failure the store is never called and False is
        ''' returned.
        ''' </summary>
        Public Function Block(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
            mResult = ValidateBlock()
            If mResult Then
                mResult = GGlobal.MSD370.BlockKeycard(Me, GCommit)
            End If
            Block = mResult
        End Function

        ''' <summary>
        ''' Returns the store's answer for this object unchanged.
        ''' </summary>
        Public Function IsKeycardBlocked() As Boolean
            IsKeycardBlocked = GGlobal.MSD370.IsKeycardBlocked(Me)
        End Function

        Public Function Unblock(ByRef GCommit As Boolean) As Boolean
            Unblock = GGlobal.MSD370.UnblockKeycard(Me, GCommit)
        End Function

        ''' <summary>
        ''' Unlike the other calls, Delete passes only SDChid and SDSerialNumber rather than the
        ''' object, so those two fields are the only values this instance supplies to it.
        ''' </summary>
        Public Function Delete(ByRef GCommit As Boolean) As Boolean
            Delete = GGlobal.MSD370.DeleteBlockKeycard(SDChid, SDSerialNumber, GCommit)
        End Function

        ''' <summary>
        ''' Runs an update and then an unblock; the unblock is attempted only when the update
        ''' returned True, and Replace returns False if either step fails. The same ByRef GCommit
        ''' goes to both calls, so any change the first call makes to it is seen by the second.
        ''' </summary>
        Public Function Replace(ByRef GCommit As Boolean) As Boolean
            Replace = GGlobal.MSD370.UpdateBlockKeycard(Me, GCommit)
            If (Replace) Then
                Replace = GGlobal.MSD370.UnblockKeycard(Me, GCommit)
            End If
        End Function

        Private Function ValidateBlock() As Boolean
        Dim mResult As Boolean
        mResult = Mandatory()
        ValidateBlock = mResult
    End Function

    ''' <summary>
    ''' Checks SDInternalRef before SDCurrentCode and stops after the first failure, so at most one
    ''' warning is raised; the error codes are 0 for the internal ref and 1 for the current code.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim mResult As Boolean
        mResult = True
        If SDInternalRef = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiBlockKeycard, Error_Renamed.EMandatorySDInternalRef, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiBlockKeycard", "Mandatory", "", "", 0, "")
            mResult = False
        End If
        If mResult And SDCurrentCode = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiBlockKeycard, Error_Renamed.EMandatorySDCurrentCode, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiBlockKeycard", "Mandatory", "", "", 0, "")
            mResult = False
        End If
        Mandatory = mResult
    End Function

    Private Enum Error_Renamed
        EMandatorySDInternalRef
        EMandatorySDCurrentCode
    End Enum

    ''' <summary>
    ''' Writes through mvarSDBlockLabel.Value, so the GBString must already exist; New creates it
    ''' first.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarSDInternalRef = 0
        mvarSDCurrentCode = 0
        mvarSDBlockLabel.Value = ""
    End Sub

    ''' <summary>
    ''' The four reference fields are created before Class_Initialize_Renamed runs; reversing the
    ''' order would make the assignment to mvarSDBlockLabel.Value hit a null reference.
    ''' </summary>
    Public Sub New()
            mvarSDBlockDate = New GBDate
            mvarSDBlockLabel = New GBString
            mvarSDEndDate = New GBDate
            mvarSDSerialNumber = New GBString

        Class_Initialize_Renamed()
		End Sub

		''' <summary>
		''' Releases the object references; SDEndDate is cleared through its property setter, which
		''' stores Nothing in mvarSDEndDate.
		''' </summary>
		Private Sub Class_Terminate_Renamed()
        mvarSDBlockDate = Nothing
        mvarSDBlockLabel = Nothing
        SDEndDate = Nothing
        mvarSDSerialNumber = Nothing
    End Sub

    
End Class
