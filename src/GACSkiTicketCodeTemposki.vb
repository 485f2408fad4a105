' Temposki code record of a ski ticket, keyed by SDInternalRef, with an hour value and a minimum
' amount held as GBDouble wrappers. Find, AddNew, Update and Delete forward Me and GCommit to the
' GGlobal.MACSki temposki methods. AddNew and Update first reject a zero SDInternalRef, reporting
' it through GGlobal.GSDControlI.Error. GACSkiTicket creates one for EGCTHourNonConsumed.
Option Strict Off
Option Explicit On
Public Class GACSkiTicketCodeTemposki

    ''' <summary>
    ''' Error domain passed to Error.Init in Mandatory, in place of a GDeclaration.EGSDDomain
    ''' member.
    ''' </summary>
    Private Const MyDomain As Integer = 19

    Private Enum Error_Renamed
        EMandatorySDInternalRef = 0
    End Enum

    Private mvarSDInternalRef  As Integer

    Public Property SDInternalRef() As Integer
        Get
            SDInternalRef = mvarSDInternalRef
        End Get

        Set(ByVal Value As Integer)
            mvarSDInternalRef = Value
        End Set
    End Property
    Private mvarGHourValue As GBasic.GBDouble


    Public Property GHourValue() As GBasic.GBDouble
        Get
            GHourValue = mvarGHourValue
        End Get

        Set(ByVal Value As GBasic.GBDouble)
            mvarGHourValue = Value
        End Set
    End Property
    Private mvarGMinAmount As GBasic.GBDouble


    Public Property GMinAmount() As GBasic.GBDouble
        Get
            GMinAmount = mvarGMinAmount
        End Get

        Set(ByVal Value As GBasic.GBDouble)
            mvarGMinAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes SDInternalRef ByRef, with Me, for MACSki to use; the result is MACSki's.
    ''' </summary>
    Public Function Find(ByRef SDInternalRef As Integer) As Boolean
        Find = GGlobal.MACSki.FindTicketCodeTemposki(SDInternalRef, Me)
    End Function
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = ValidateAddNew()
        If AddNew Then
            AddNew = GGlobal.MACSki.AddNewTicketCodeTemposki(Me, GCommit)
        End If
    End Function
    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Update = ValidateUpdate()
        If Update Then
            Update = GGlobal.MACSki.UpdateTicketCodeTemposki(Me, GCommit)
        End If
    End Function
    ''' <summary>
    ''' No validation blocks a delete, because ValidateDelete always returns True.
    ''' </summary>
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Delete = ValidateDelete()
        If Delete Then
            Delete = GGlobal.MACSki.DeleteTicketCodeTemposki(Me, GCommit)
        End If
    End Function
    Private Function ValidateAddNew() As Boolean
        Return Mandatory()
    End Function
    Private Function ValidateUpdate() As Boolean
        Return Mandatory()
    End Function
    Private Function ValidateDelete() As Boolean
        Return True
    End Function
    Private Function Mandatory() As Boolean

        Dim GoodToGo As Boolean
        GoodToGo = True

        If SDInternalRef = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EMandatorySDInternalRef, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiTicketCodeTemposki", "Mandatory", "", "", 0, "")
            GoodToGo = False
        End If

        Mandatory = GoodToGo
    End Function
    ''' <summary>
    ''' Calls SetNull on both wrappers, so they must already exist; New builds them before calling
    ''' this. Both values therefore start null, not 0.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarSDInternalRef = 0
        mvarGHourValue.SetNull()
        mvarGMinAmount.SetNull()
    End Sub

	Public Sub New()
		MyBase.New()
		mvarGHourValue = New GBasic.GBDouble
		mvarGMinAmount = New GBasic.GBDouble
		Class_Initialize_Renamed()
	End Sub

    ''' <summary>
    ''' Called only from Finalize, when the object is collected.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
		mvarGHourValue = Nothing
		mvarGMinAmount = Nothing
    End Sub

    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
