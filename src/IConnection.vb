' Lists the connection operations an implementation provides per company code, each returning a
' ValidationView, plus queries for feature support, pending permission count and encoding mode.
Imports gawv = GAccessControl.Wrapz.Views

Public Interface IConnection
    Function IsAccessControlFeatureSupported(ByVal Feature As GAccessControl.AccessControlFeaturesEnum) As Boolean
    Function Connect(ByVal CompanyCode As String) As ValidationView
    Function Disconnect(ByVal CompanyCode As String) As ValidationView
    Function CheckOnlineServer(ByVal CompanyCode As String) As ValidationView
    Function CountPendingPermission(ByVal CompanyCode As String) As Integer
    Function EncodingMode() As GAccessControl.EncodingModeEnum
End Interface
