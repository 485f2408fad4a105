' Stand-in for the maker's HSH2 (handshake) gate-system driver: a card's permissions read and cancelled on the HS2 server through GGSDHS2.
Imports GSDControl

Public Class GAccessControlHSH2
    Inherits GAccessControlStandIn

    Public Sub New()
        m_AccessControlType = AccessControlTypeEnum.HSH2
    End Sub

    Protected Overrides Function GetAccessControlFeatures() As Integer
        Return AccessControlFeaturesEnum.OnlineServer Or AccessControlFeaturesEnum.PermissionBlocking
    End Function

    Public Overrides Function AllowOnCardCompatibility() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The barcode is read as a card's number ("chip-serial"), handed back in SerialNumber; the
    ''' answer holds the card's permissions, with the inquiry's status.
    ''' </summary>
    Public Overrides Function GetBarCodePermissions(companyCode As String, BarCodeData As String, ByRef SerialNumber As DataCarrierIdView) As PermissionResponseView
        Dim hs2 As GGSDHS2 = New GSDGlobal().GGSDHS2
        Dim response As New PermissionResponseView With {.Permissions = New GPermissionCollection}
        SerialNumber = New DataCarrierIdView(BarCodeData)
        response.RequestStatus = hs2.GetAllPermissions(companyCode, GHandShake.GGlobal.MakeCoding(SerialNumber.ChipType), SerialNumber.ToHandshakeUTID())
        If response.RequestStatus.Value Then
            Dim permission As GHandShake.GPermission = Nothing
            Dim found As Boolean = hs2.GetFirstPermission(permission)
            While found
                response.Permissions.Add(New PermissionViewHSH2(SerialNumber, companyCode, permission))
                found = hs2.GetNextPermission(permission)
            End While
        End If
        Return response
    End Function

    Public Overrides Function CancelPermissionById(companyCode As String, DataCarrier As DataCarrierIdView, permissionId As String, EndDate As Date) As ValidationView
        Dim sd As New GSDGlobal
        If sd.GGSDHS2.CancelPermission(companyCode, GHandShake.GGlobal.MakeCoding(DataCarrier.ChipType), DataCarrier.ToHandshakeUTID(), permissionId, EndDate) Then
            Return New ValidationView(True)
        End If
        Return New ValidationView(False, sd.GGSDC.Error.Message.Message)
    End Function

End Class
