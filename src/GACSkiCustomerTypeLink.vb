Imports GBasic
Imports GData

Public Class GACSkiCustomerTypeLink
    ''' <summary>
    ''' InternalRef is a Double assigned by ValidateAddNew; ACSkiCustomerType_SDInternalRef ties the
    ''' link to a customer type and must be nonzero to pass validation.
    ''' </summary>
    Public InternalRef As Double
    Public ACSkiCustomerType_SDInternalRef As Integer
    Public GContractCustomer_Code As GBasic.GBString
    Public GContractCustomer_CompanyCode As GBasic.GBString
    Public GPriceGroup_Code As GBasic.GBString
    Public GPriceGroup_CompanyCode As GBasic.GBString
    Public GProductType_Code As GBasic.GBString
    Public GProductType_CompanyCode As GBasic.GBString
    Public GCustomerType_Code As GBasic.GBString
    Public GCustomerType_CompanyCode As GBasic.GBString
    Public GMoreInfo_Code As GBasic.GBString
    Public GMoreInfo_CompanyCode As GBasic.GBString
    Public GMoreInfo_Value As GBasic.GBString
    Public Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Puts the link back to its defaults: no keys and every code empty.
    ''' </summary>
    Friend Sub Init()
        InternalRef = 0
        ACSkiCustomerType_SDInternalRef = 0
        Me.GContractCustomer_Code = New GBString
        Me.GContractCustomer_CompanyCode = New GBString
        Me.GPriceGroup_Code = New GBString
        Me.GPriceGroup_CompanyCode = New GBString
        Me.GProductType_Code = New GBString
        Me.GProductType_CompanyCode = New GBString
        Me.GCustomerType_Code = New GBString
        Me.GCustomerType_CompanyCode = New GBString
        Me.GMoreInfo_Code = New GBString
        Me.GMoreInfo_CompanyCode = New GBString
        Me.GMoreInfo_Value = New GBString
    End Sub
    ''' <summary>
    ''' Validation runs before the store call; for AddNew that step also assigns a new InternalRef,
    ''' so the object carries the new key even if the store call then fails.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateAddNew()
        If mResult Then
            mResult = GGlobal.MACSki.AddNewCustomerTypeLink(Me, GCommit)
        End If
        AddNew = mResult
    End Function

    ''' <summary>
    ''' Because ValidateDelete always returns True, Delete returns whatever DeleteCustomerTypeLink
    ''' returns.
    ''' </summary>
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateDelete()
        If mResult Then
            mResult = GGlobal.MACSki.DeleteCustomerTypeLink(Me, GCommit)
        End If
        Delete = mResult
    End Function

    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateUpdate()
        If mResult Then
            mResult = GGlobal.MACSki.UpdateCustomerTypeLink(Me, GCommit)
        End If
        Update = mResult
    End Function

    ''' <summary>
    ''' The parameter shadows the InternalRef field, so the argument, not the field, is sent to the
    ''' lookup along with this instance.
    ''' </summary>
    Public Function Find(ByRef InternalRef As Double) As Boolean
        Find = GGlobal.MACSki.FindCustomerTypeLink(InternalRef, Me)
    End Function
    ''' <summary>
    ''' Takes a fresh value from GB.InternalRef before Mandatory runs, overwriting any InternalRef
    ''' the caller set; the InternalRef check then fails only if that call returns 0.
    ''' </summary>
    Private Function ValidateAddNew() As Boolean
        Dim mResult As Boolean
        InternalRef = GBasicGBGlobal_definst.GB.InternalRef()
        mResult = Mandatory()
        ValidateAddNew = mResult
    End Function

    ''' <summary>
    ''' No new key is taken here, so an object whose InternalRef was never set or loaded fails
    ''' Mandatory on Update.
    ''' </summary>
    Private Function ValidateUpdate() As Boolean
        Dim mResult As Boolean
        mResult = Mandatory()
        ValidateUpdate = mResult
    End Function

    Private Function ValidateDelete() As Boolean
        Dim mResult As Boolean = True
        ValidateDelete = mResult
    End Function

    ''' <summary>
    ''' Checks run in order, and the second runs only while mResult is True, so at most one warning
    ''' is raised.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim mResult As Boolean
        mResult = True
        If InternalRef = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiCustomerTypeLink, Error_Renamed.EMandatoryInternalRef, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiCustomerTypeLink", "Mandatory", "", "", 0, "")
            mResult = False
        End If
        If mResult And ACSkiCustomerType_SDInternalRef = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiCustomerTypeLink, Error_Renamed.EMandatoryACSkiCustomerType_SDInternalRef, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiCustomerTypeLink", "Mandatory", "", "", 0, "")
            mResult = False
        End If
        Mandatory = mResult
    End Function

    ''' <summary>
    ''' Codes follow declaration order: 0, 1 and 2, so a missing customer type ref is reported as 2,
    ''' not 1.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatoryInternalRef
        EMandatoryGCompanyCode
        EMandatoryACSkiCustomerType_SDInternalRef
    End Enum
End Class
