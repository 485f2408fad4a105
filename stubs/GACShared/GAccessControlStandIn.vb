' Stand-in for the maker's gate-system drivers: the part the three driver stand-ins (GACSki370, GACHSH2, GACDTA) share, compiled into each.
Imports GSDControl
Imports GKDLibCS

''' <summary>
''' A driver with no online server and no database of its own. The members this library calls
''' work through the library; the members nothing in it calls throw NotSupportedException.
''' </summary>
Public MustInherit Class GAccessControlStandIn
    Inherits GSDControl.GAccessControl

    Public Overrides Function Init() As Boolean
        Return True
    End Function

    Public Overrides Function ConnectDB() As Boolean
        Return True
    End Function

    Public Overrides Sub DisconnectDB()
    End Sub

    ''' <summary>
    ''' Whether the product has control data, looked up with its code and usage as the cash desk
    ''' writes them ("SKI" and 1 give "SKI1").
    ''' </summary>
    Public Overrides Function IsProductControlled(Filter As GProductFilter) As Boolean
        Dim answer As GFindControlDataSki370Answer = Nothing
        Return New GSDGlobal().GGSDC.FindControlDataFromG7(Filter.Ticket.CompanyCode, New GBasic.GBString(Filter.Ticket.Code.Value & Filter.TicketUsage.ToString()),
                                                         Nothing, Nothing, Nothing, Nothing, answer)
    End Function

    Protected Overrides Function GetAccessControlFeatures() As Integer
        Return 0
    End Function

    Public Overrides Function AllowOnCardCompatibility() As Boolean
        Return False
    End Function

    Public Overrides Function GetBarCodePermissions(companyCode As String, BarCodeData As String, ByRef SerialNumber As DataCarrierIdView) As PermissionResponseView
        Return New PermissionResponseView With {.RequestStatus = New ValidationView(False, AccessControlType.ToString() & " reads no permissions from a barcode")}
    End Function

    Public Overrides Function CancelPermissionById(companyCode As String, DataCarrier As DataCarrierIdView, permissionId As String, EndDate As Date) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetRideForInvoicing(CompanyCode As String, StartDate As Date, EndDate As Date, Mode As IRide.RideForInvoicingModeEnum, RideFilters As GCollectionGRideFilter) As GCollectionGRideView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetRideHistory(CompanyCode As String, StartDate As Date, EndDate As Date, RideFilter As GRideFilter, IncludeErroneous As Boolean) As GCollectionGRideView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetCounters(CompanyCode As String, flags As CounterTypeEnum) As Global.GAccessControl.Wrapz.Views.CounterView()
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetKeycardPermissions(companyCode As String, datacarrier As RFDataCarrier) As PermissionResponseView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function BlockDataCarrier(companyCode As String, SerialNumber As DataCarrierIdView, StartDate As DateTime, EndDate As DateTime, message As String) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function BlockPermissions(CompanyCode As String, Permissions As GPermissionCollection, StartDate As Date, EndDate As Date, message As String) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function IsDataCarrierBlocked(CompanyCode As String, DatacarrierId As DataCarrierIdView) As DataCarrierStatusEnum
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetBlockingMessage(CompanyCode As String, DatacarrierId As DataCarrierIdView) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function UnblockDataCarrier(CompanyCode As String, DatacarrierId As DataCarrierIdView) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function UnblockPermission(CompanyCode As String, DatacarrierId As DataCarrierIdView, PermissionId As String) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetG7PermissionId(DTAReservationId As DTAReservationIdView, AccessControlReservationId As String) As G7PermissionIdView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetPermissions(companyCode As String, datacarrierId As String) As PermissionResponseView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function CancelPermission(companyCode As String, permission As PermissionView) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub DecodePermissionId(PermissionId As String, ByRef CashDeskCode As Integer, ByRef TicketNumber As Integer)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Function CancelKeycard(BLLDevice As BLLDevice, dc As RFDataCarrier, Request As GDevice.GRequest) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function EncodeKeycard(BLLDevice As IDataCarrierUpdater, dc As RFDataCarrier, Request As GDevice.GRequest, AutoRecycle As Boolean, DeleteExpiredLevels As Boolean, IsBatch As Boolean) As EncodeKeycardResponseView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function CreateBarcodePermissions(request As GDevice.GRequest) As CreateBarcodePermissionsView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function AddBarcodePermissions(request As GDevice.GRequest, barcodeData As String) As CreateBarcodePermissionsStatusEnum
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeletePermissionOnDataCarrier(companyCode As String, bllDevice As BLLDevice, directory As Directory, Permission As PermissionView) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function RecycleDataCarrier(companyCode As String, bllDevice As BLLDevice, directory As Directory) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function RevokePermission(PermissionId As String, Reason As String) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAccessControlProduct(Filter As GProductFilter) As GProductView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function IsProductDeposit(Filter As GProductFilter) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetProductDTAProperties(Filter As GProductFilter) As GCollectionDTAProperty
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetEncodingProductProperties(SupportedChipIds As Integer(), Filter As GProductFilter) As GCollectionDTAProperty
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetDTALocations(CompanyCode As String) As GCollectionLocationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function CheckDTAProductConfiguration(companyCode As String, ProductFilter As GProductFilter, clientId As Integer) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetDTAContractorId(CompanyCode As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetDTACatalogId(DefaultValue As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetDTACashDeskId(DTAClientId As String, ByRef EmitterId As String, ByRef CashDeskId As Integer) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetWebCashDeskConfig(EmitterId As String, ClienId As String, TicketSellerId As String, ByRef TicketSellerName As String) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function Connect(CompanyCode As String) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function Disconnect(CompanyCode As String) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function CheckOnlineServer(CompanyCode As String) As ValidationView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function CountPendingPermission(companyCode As String) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function EncodingMode() As EncodingModeEnum
        Throw New NotSupportedException()
    End Function

End Class
