Imports GBasic
Imports GData

Public Class GACSkiCustomerType
    ''' <summary>
    ''' AddNew and Update reach the store only when SDInternalRef and SDDomainCode are nonzero and
    ''' SDRightCode is at most 255.
    ''' </summary>
    Private mvarSDInternalRef As Integer
    Private mvarSDDomainCode As Short
    Private mvarSDCode As GBasic.GBString
    Private mvarSDRightCode As Integer
    Private mvarSDLabel As GBasic.GBString

    Public Property SDInternalRef() As Integer
        Get
            SDInternalRef = mvarSDInternalRef
        End Get
        Set(ByVal Value As Integer)
            mvarSDInternalRef = Value
        End Set
    End Property

    Public Property SDDomainCode() As Short
        Get
            SDDomainCode = mvarSDDomainCode
        End Get
        Set(ByVal Value As Short)
            mvarSDDomainCode = Value
        End Set
    End Property

    Public Property SDCode() As GBasic.GBString
        Get
            SDCode = mvarSDCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarSDCode = Value
        End Set
    End Property

    Public Property SDRightCode() As Integer
        Get
            SDRightCode = mvarSDRightCode
        End Get
        Set(ByVal Value As Integer)
            mvarSDRightCode = Value
        End Set
    End Property

    Public Property SDLabel() As GBasic.GBString
        Get
            SDLabel = mvarSDLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarSDLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' AddNew and Update share Mandatory through their Validate methods; the store is called only
    ''' when it passes, and GCommit is handed on by reference.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateAddNew()
        If mResult Then
            mResult = GGlobal.MACSki.AddNewCustomerType(Me, GCommit)
        End If
        AddNew = mResult
    End Function

    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateDelete()
        If mResult Then
            mResult = GGlobal.MACSki.DeleteCustomerType(Me, GCommit)
        End If
        Delete = mResult
    End Function

    ''' <summary>
    ''' Unlike Delete, this goes straight to the store with no validation step.
    ''' </summary>
    Public Function DeleteWithLink(GCommit As Boolean) As Boolean
        DeleteWithLink = GGlobal.MACSki.DeleteWithLinkCustomerType(Me, GCommit)
    End Function

    ''' <summary>
    ''' The ByRef parameter has the same name as the property, so inside this method SDInternalRef
    ''' means the argument, not this object's value; the object itself is passed as the second
    ''' argument.
    ''' </summary>
    Public Function Find(ByRef SDInternalRef As Integer) As Boolean
        Find = GGlobal.MACSki.FindCustomerType(SDInternalRef, Me)
    End Function

    ''' <summary>
    ''' The same shadowing applies to both parameters; the lookup receives the domain code, the
    ''' right code and this instance.
    ''' </summary>
    Public Function FindByRightCode(ByRef SDDomainCode As Short, ByRef SDRightCode As Integer) As Boolean
        FindByRightCode = GGlobal.MACSki.FindCustomerTypeByRightCode(SDDomainCode, SDRightCode, Me)
    End Function

    Public Function FindByRightCodeWithoutDomain(ByRef SDRightCode As Integer) As Boolean
        FindByRightCodeWithoutDomain = GGlobal.MACSki.FindCustomerTypeByRightCodeWithoutDomain(SDRightCode, Me)
    End Function

    ''' <summary>
    ''' Hands this customer type and the caller's collection to the store and returns its Boolean as
    ''' is.
    ''' </summary>
    Public Function GetAllCustomerTypeLink(
          ACSkiCustomerTypeLinks As GCollectionGACSkiCustomerTypeLink) As Boolean
        GetAllCustomerTypeLink = GGlobal.MACSki.GetAllCustomerTypeLink(Me, ACSkiCustomerTypeLinks)
    End Function

    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateUpdate()
        If mResult Then
            mResult = GGlobal.MACSki.UpdateCustomerType(Me, GCommit)
        End If
        Update = mResult
    End Function

    Private Function ValidateAddNew() As Boolean
        Dim mResult As Boolean
        mResult = Mandatory()
        ValidateAddNew = mResult
    End Function

    Private Function ValidateUpdate() As Boolean
        Dim mResult As Boolean
        mResult = Mandatory()
        ValidateUpdate = mResult
    End Function

    Private Function ValidateDelete() As Boolean
        Dim mResult As Boolean
        mResult = True
        ValidateDelete = mResult
    End Function

    ''' <summary>
    ''' An ElseIf chain, so exactly one branch runs and at most one warning is raised, checked in
    ''' the order internal ref, domain code, right code. Example: SDInternalRef 5, SDDomainCode 1
    ''' and SDRightCode 256 reach the third branch, which reports EOverflowCustomerType (code 2)
    ''' with the text 256 as a parameter and returns False; with SDRightCode 255 the Else branch
    ''' returns True. mResult needs no initial value because every branch assigns it.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim mResult As Boolean
        If SDInternalRef = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiCustomerType, Error_Renamed.EMandatorySDInternalRef, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiCustomerType", "Mandatory", "", "", 0, "")
            mResult = False
        Else If (SDDomainCode = 0) Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiCustomerType, Error_Renamed.EMandatorySDDomainCode, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiCustomerType", "Mandatory", "", "", 0, "")
            mResult = False
        Else If SDRightCode > 255 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiCustomerType, Error_Renamed.EOverflowCustomerType, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiCustomerType", "Mandatory", SDRightCode.ToString(), "", 0, "")
            mResult = False
        Else
            mResult = True
        End If
        Mandatory = mResult
    End Function

    ''' <summary>
    ''' Assigns through .Value on both GBString fields, so New must create them before calling this.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarSDInternalRef = 0
        mvarSDDomainCode = 0
        mvarSDCode.Value = ""
        mvarSDLabel.Value = ""
        mvarSDRightCode = 0
    End Sub

    Public Sub New()
        mvarSDCode = New GBasic.GBString
        mvarSDLabel = New GBasic.GBString
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Members are 0, 1 and 2 in declaration order; these are the codes passed to Error.Init.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatorySDInternalRef
        EMandatorySDDomainCode
        EOverflowCustomerType
    End Enum

    Private Sub Class_Terminate_Renamed()
        mvarSDCode = Nothing
        mvarSDLabel = Nothing
    End Sub

    ''' <summary>
    ''' Nullable, so it starts as Nothing rather than 0; Class_Initialize_Renamed leaves it
    ''' untouched.
    ''' </summary>
    Public UserType As Integer?
End Class
