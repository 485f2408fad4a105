Imports GBasic
Imports GData

Public Class GACSkiCompany
        ''' <summary>
        ''' Fields are public, so callers set them directly before AddNew, Update or Delete; New
        ''' creates the GBString fields, and SDCompanyCode starts at 0.
        ''' </summary>
        Public GCompanyCode As GBasic.GBString
        Public SDCompanyCode As Integer
        Public MoreInfoPhotoControl_Code As GBasic.GBString
        Public MoreInfoPhotoControl_CompanyCode As GBasic.GBString
        Public WebServerName As GBasic.GBString
        Public DAZServer As GBasic.GBString
        Public DAZDatabase As GBasic.GBString
        ''' <summary>
        ''' Creates every GBString field, so Mandatory can read GCompanyCode.Value without hitting a
        ''' null reference.
        ''' </summary>
        Public Sub New()
            Me.GCompanyCode = New GBString
            Me.MoreInfoPhotoControl_Code = New GBString
            Me.MoreInfoPhotoControl_CompanyCode = New GBString
            Me.WebServerName = New GBString
            Me.DAZServer = New GBString
            Me.DAZDatabase = New GBString
        End Sub

        ''' <summary>
        ''' Only AddNew runs Mandatory; Update calls the store with no validation, and Delete's
        ''' validation always returns True.
        ''' </summary>
        Public Function AddNew(GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
            mResult = ValidateAddNew()
            If mResult Then
                mResult = GGlobal.MACSki.AddNewCompany(Me, GCommit)
            End If
            AddNew = mResult
        End Function

        Public Function Update(GCommit As Boolean) As Boolean
            Update = GGlobal.MACSki.UpdateCompany(Me, GCommit)
        End Function

        Public Function Delete(GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateDelete()
        If mResult Then
            mResult = GGlobal.MACSki.DeleteCompany(Me, GCommit)
        End If
        Delete = mResult
    End Function

    ''' <summary>
    ''' Passes the code and this instance to the lookup and returns its Boolean.
    ''' </summary>
    Public Function Find(CompanyCode As GBString) As Boolean
        Find = GGlobal.MACSki.FindACSkiCompany(CompanyCode, Me)
    End Function

    Private Function ValidateAddNew() As Boolean
        Dim mResult As Boolean
        mResult = Mandatory()
        ValidateAddNew = mResult
    End Function

    Private Function ValidateDelete() As Boolean
        Dim mResult As Boolean
        mResult = True
        ValidateDelete = mResult
    End Function

    ''' <summary>
    ''' The only rule is a nonblank GCompanyCode; mResult is always True when the test runs, so the
    ''' And part does not change the outcome.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim mResult As Boolean
        mResult = True
        If mResult And GCompanyCode.Value = "" Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiCompany, Error_Renamed.EMandatoryGCompanyCode, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiCompany", "Mandatory", "", "", 0, "")
            mResult = False
        End If
        Mandatory = mResult
    End Function

    ''' <summary>
    ''' Members are 0 and 1, so a blank company code is reported with error code 1.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatorySDCompanyCode
        EMandatoryGCompanyCode
    End Enum
End Class
