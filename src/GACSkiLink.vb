' Holds one link record between an ACSki validity and a unit and product-type code pair, and sends
' its add, update, delete and find to GGlobal.MACSki. Each write method runs its own validation
' first and calls the matching MACSki method only when that returns True, passing GCommit through
' unchanged. AddNew takes a fresh InternalRef from GB before the mandatory check, so the caller's
' InternalRef is always replaced. Mandatory records at most one error through GSDControlI.Error
' and returns False on the first missing key.
Option Strict Off
Option Explicit On
Imports GBasic
Public Class GACSkiValidityLink
    Private Enum Error_Renamed
        EMandatoryInternalRef
        EMandatoryGCompanyCode
        EMandatoryACSkiValidity_SDInternalRef
    End Enum
    Public InternalRef As Double
    Public ACSkiValidity_SDInternalRef As Integer
    Public GUnit_Code As New GBString
    Public GUnit_CompanyCode As New GBString
    Public GUsage As Short
    Public GProductType_Code As New GBString
    Public GProductType_CompanyCode As New GBString
    ''' <summary>
    ''' Puts the link back to its defaults: no keys, usage 0 and every code empty.
    ''' </summary>
    Friend Sub Init()
        InternalRef = 0
        ACSkiValidity_SDInternalRef = 0
        GUnit_Code = New GBString
        GUnit_CompanyCode = New GBString
        GUsage = 0
        GProductType_Code = New GBString
        GProductType_CompanyCode = New GBString
    End Sub
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        Dim ReturnValue As Boolean = True
        ReturnValue = ValidateAddNew()
        If ReturnValue Then ReturnValue = GGlobal.MACSki.AddNewValidityLink(Me, GCommit)
        AddNew = ReturnValue
    End Function
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Dim ReturnValue As Boolean = True
        ReturnValue = ValidateDelete()
        If ReturnValue Then ReturnValue = GGlobal.MACSki.DeleteValidityLink(Me, GCommit)
        Delete = ReturnValue
    End Function
    ''' <summary>
    ''' The parameter shadows the InternalRef field, so the lookup uses the caller's value and not
    ''' the field's current value.
    ''' </summary>
    Public Function Find(ByRef InternalRef As Double) As Boolean
        Find = GGlobal.MACSki.FindValidityLink(InternalRef, Me)
    End Function
    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Dim ReturnValue As Boolean = True
        ReturnValue = ValidateUpdate()
        If ReturnValue Then ReturnValue = GGlobal.MACSki.UpdateValidityLink(Me, GCommit)
        Update = ReturnValue
    End Function
    Private Function ValidateAddNew() As Boolean
        ' Any InternalRef set by the caller is discarded, so on add the InternalRef check in
        ' Mandatory fails only when GB.InternalRef returns 0.
        InternalRef = UpgradeSupport.GBasicGBGlobal_definst.GB.InternalRef() 'and we rmove the previous InternalRef
        ValidateAddNew = Mandatory()
    End Function
    Private Function ValidateUpdate() As Boolean
        ValidateUpdate = Mandatory()
    End Function
    Private Function ValidateDelete() As Boolean
        ' Delete needs no field checks, so DeleteValidityLink is always reached.
        ValidateDelete = True
    End Function
    Private Function Mandatory() As Boolean
        Dim ReturnValue As Boolean = True
        If InternalRef = 0 Then
            GSDControlI.Error.Init(MMessage, GDeclaration.EGSDDomain.EGSDACSkiValidityLink, Error_Renamed.EMandatoryInternalRef, GBasic.GDeclaration.EErrorLevel.ElError,
                                   "GACSkiValidityLink", "Mandatory")
            ReturnValue = False
        End If
        ' Runs only when the InternalRef check passed, so a record missing both keys reports just
        ' EMandatoryInternalRef.
        If ReturnValue And ACSkiValidity_SDInternalRef = 0 Then
            GSDControlI.Error.Init(MMessage, GDeclaration.EGSDDomain.EGSDACSkiValidityLink, Error_Renamed.EMandatoryACSkiValidity_SDInternalRef,
                                   GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiValidityLink", "Mandatory")
            ReturnValue = False
        End If
        Mandatory = ReturnValue
    End Function
End Class
''' <summary>
''' Typed collection of validity links with no members of its own.
''' </summary>
Public Class GCollectionGACSkiValidityLink : Inherits GGenericCollection(Of GACSkiValidityLink)
End Class
