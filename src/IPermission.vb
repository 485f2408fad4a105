' Declares two contracts. IPermission covers reading, blocking, unblocking, cancelling, encoding
' and revoking permissions on keycards and barcodes. IRide returns ride records over a date range
' and counters for a company. Most members take a company code plus a data-carrier or permission
' id, and they report through a ValidationView or a dedicated response view.
Imports GAccessControl.Wrapz.Views
Imports gd = GData

Public Interface IPermission
   Function GetKeycardPermissions(ByVal CompanyCode As String, ByVal DataCarrier As GKDLibCS.RFDataCarrier) As PermissionResponseView
   ''' <summary>
   ''' SerialNumber is ByRef, so an implementation can hand a data-carrier id back to the caller
   ''' along with the permissions.
   ''' </summary>
   Function GetBarCodePermissions(ByVal CompanyCode As String, ByVal BarCodeData As String, ByRef SerialNumber As DataCarrierIdView) As PermissionResponseView
   Function GetPermissions(ByVal CompanyCode As String, ByVal DatacarrierId As String) As PermissionResponseView
   ''' <summary>
   ''' A block is bounded by StartDate and EndDate and carries a message; the same DataCarrierIdView
   ''' type is taken by IsDataCarrierBlocked, GetBlockingMessage and UnblockDataCarrier.
   ''' </summary>
   Function BlockDataCarrier(ByVal CompanyCode As String, ByVal SerialNumber As DataCarrierIdView, ByVal StartDate As Date, ByVal EndDate As Date, ByVal message As String) As ValidationView
   Function BlockPermissions(ByVal CompanyCode As String, ByVal Permissions As GPermissionCollection, ByVal StartDate As Date, ByVal EndDate As Date, ByVal message As String) As ValidationView
   ''' <summary>
   ''' This returns a DataCarrierStatusEnum instead of a ValidationView, so callers branch on the
   ''' status value.
   ''' </summary>
   Function IsDataCarrierBlocked(ByVal CompanyCode As String, ByVal DatacarrierId As DataCarrierIdView) As DataCarrierStatusEnum
   Function GetBlockingMessage(ByVal CompanyCode As String, ByVal DatacarrierId As DataCarrierIdView) As String
   Function UnblockDataCarrier(ByVal CompanyCode As String, ByVal DatacarrierId As DataCarrierIdView) As ValidationView
   Function UnblockPermission(ByVal CompanyCode As String, ByVal DatacarrierId As DataCarrierIdView, ByVal PermissionId As String) As ValidationView
   Function CancelPermission(ByVal CompanyCode As String, ByVal Permission As PermissionView) As ValidationView
   Function CancelPermissionById(ByVal CompanyCode As String, ByVal DataCarrier As DataCarrierIdView, ByVal PermissionId As String, ByVal EndDate As Date) As ValidationView
   Function GetG7PermissionId(ByVal DTAReservationId As DTAReservationIdView, ByVal AccessControlReservationId As String) As G7PermissionIdView
   Function DeletePermissionOnDataCarrier(companyCode As String, bllDevice As GKDLibCS.BLLDevice, directory As GKDLibCS.Directory, permission As PermissionView) As ValidationView
   Function RecycleDataCarrier(companyCode As String, bllDevice As GKDLibCS.BLLDevice, directory As GKDLibCS.Directory) As ValidationView
   ''' <summary>
   ''' As a Sub, it returns both results through the ByRef CashDeskCode and TicketNumber parameters.
   ''' </summary>
   Sub DecodePermissionId(ByVal PermissionId As String, ByRef CashDeskCode As Integer, ByRef TicketNumber As Integer)
   ''' <summary>
   ''' The device is typed as the IDataCarrierUpdater interface here, whereas CancelKeycard,
   ''' DeletePermissionOnDataCarrier and RecycleDataCarrier require a concrete BLLDevice.
   ''' </summary>
   Function EncodeKeycard(ByVal BLLDevice As GKDLibCS.IDataCarrierUpdater, ByVal dc As GKDLibCS.RFDataCarrier, ByVal Request As GDevice.GRequest, ByVal AutoRecycle As Boolean, ByVal DeleteExpiredLevels As Boolean, ByVal IsBatch As Boolean) As EncodeKeycardResponseView
   ''' <summary>
   ''' This reports only True or False, with no ValidationView detail.
   ''' </summary>
   Function CancelKeycard(ByVal BLLDevice As GKDLibCS.BLLDevice, ByVal dc As GKDLibCS.RFDataCarrier, ByVal Request As GDevice.GRequest) As Boolean
   Function CreateBarcodePermissions(ByVal request As GDevice.GRequest) As CreateBarcodePermissionsView
   Function AddBarcodePermissions(ByVal request As GDevice.GRequest, ByVal barcodeData As String) As CreateBarcodePermissionsStatusEnum
   ''' <summary>
   ''' Unlike most members, this takes no company code.
   ''' </summary>
   Function RevokePermission(PermissionId As String, Reason As String) As ValidationView
End Interface

Public Interface IRide
   ''' <summary>
   ''' RideFilters is a collection here, while GetRideHistory takes a single GRideFilter.
   ''' </summary>
   Function GetRideForInvoicing(ByVal CompanyCode As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal Mode As RideForInvoicingModeEnum, ByVal RideFilters As GCollectionGRideFilter) As GCollectionGRideView
   Function GetRideHistory(ByVal CompanyCode As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal RideFilter As GRideFilter, ByVal IncludeErroneous As Boolean) As GCollectionGRideView
   Function GetCounters(ByVal CompanyCode As String, ByVal flags As CounterTypeEnum) As CounterView()

   ''' <summary>
   ''' The enum is nested in IRide, so outside code names it IRide.RideForInvoicingModeEnum;
   ''' EFirstRideOfTheDay is 0 and is the default.
   ''' </summary>
   Enum RideForInvoicingModeEnum
      EFirstRideOfTheDay
      EFirstRide
   End Enum
End Interface
