' Abstract base for the pluggable access-control back end and the shared entry point the rest of
' the program uses to reach it. CreateAccessControl turns an AccessControlTypeEnum value into a
' name, loads the matching assembly and class by reflection, and keeps the object as the single
' current instance before calling Init. Shared helpers such as ReadPermissionsBarCode,
' IsTicketControlled, GetBllReadFlags and CancelAllPermissionsInRequest route through that
' instance. While no instance exists, they return neutral answers. Subclasses supply the ride,
' inventory, permission and connection operations declared MustOverride here, and report optional
' capabilities as a bit mask read by IsAccessControlFeatureSupported.
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports GBasic
Imports GData
Imports GDevice
Imports GKDLibCS

Public MustInherit Class GAccessControl
    Implements IRide, IInventory, IPermission, IConnection

#Region " Section variables "
    ''' <summary>
    ''' Nothing until CreateAccessControl runs. Every shared helper below checks it before
    ''' delegating.
    ''' </summary>
    Private Shared m_CurrentAccessControl As GAccessControl
    ''' <summary>
    ''' Assigned by the subclasses; the base class only reads it.
    ''' </summary>
    Protected m_AccessControlType As AccessControlTypeEnum
#End Region

#Region "Access control types"
    ''' <summary>
    ''' None means no back end; CreateAccessControl refuses it and leaves the current instance as it
    ''' was.
    ''' </summary>
    Public Enum AccessControlTypeEnum
        None = 0
        Ski370 = 1
        HSH2 = 2
        DTA = 3
    End Enum
#End Region

#Region " Public methods and properties "
    Public MustOverride Function Init() As Boolean
    Public MustOverride Function ConnectDB() As Boolean
    Public MustOverride Sub DisconnectDB()

    Public Shared ReadOnly Property CurrentAccessControl As GAccessControl
        Get
            Return m_CurrentAccessControl
        End Get
    End Property

    Public Shared ReadOnly Property CurrentAccessControlType() As AccessControlTypeEnum
        Get
            If CurrentAccessControl IsNot Nothing Then
                Return CurrentAccessControl.AccessControlType
            Else
                Return AccessControlTypeEnum.None
            End If
        End Get
    End Property

    ''' <summary>
    ''' An unknown or None type returns False without touching the current instance. A load failure
    ''' sets the instance to Nothing. If Init returns False, the created instance still stays
    ''' current.
    ''' </summary>
    Friend Shared Function CreateAccessControl(ACType As AccessControlTypeEnum) As Boolean
        Dim AccessControlTypeName As String

        Select Case ACType
            Case AccessControlTypeEnum.HSH2
                AccessControlTypeName = "HSH2"
            Case AccessControlTypeEnum.Ski370
                AccessControlTypeName = "Ski370"
            Case AccessControlTypeEnum.DTA
                AccessControlTypeName = "DTA"
            Case Else
                Return False
        End Select

        m_CurrentAccessControl = CreateAccessControl_(AccessControlTypeName)
        If m_CurrentAccessControl Is Nothing Then Return False
        Return m_CurrentAccessControl.Init()
    End Function


    Private Shared Function CreateAccessControl_(Name As String) As GAccessControl
        Try
            ' Example: "HSH2" loads assembly "GACHSH2" and creates "GACHSH2.GAccessControlHSH2",
            ' matching the type name without case. A type that is not found gives Nothing. A load
            ' error, or an object that is not a GAccessControl, is caught, shown in a message box
            ' and also gives Nothing.
            Return CType(Reflection.Assembly.Load("GAC" & Name).CreateInstance("GAC" & Name & ".GAccessControl" & Name, True), GAccessControl)
        Catch ex As Exception
            MessageBox.Show("Error CreateAccessControl" & vbCrLf & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' With no back end or an empty barcode, returns a response whose status Value is False and
    ''' leaves SerialNumber untouched. Otherwise the back end decides both the result and any serial
    ''' number it writes back.
    ''' </summary>
    Public Shared Function ReadPermissionsBarCode(CompanyCode As String, barcodeData As String, ByRef SerialNumber As DataCarrierIdView) As PermissionResponseView
        If CurrentAccessControl Is Nothing OrElse barcodeData = String.Empty Then
            Return New PermissionResponseView With {.RequestStatus = New ValidationView(False)}
        End If
        Return CurrentAccessControl.GetBarCodePermissions(CompanyCode, barcodeData, SerialNumber)
    End Function

    Public Shared Function IsTicketControlled(Ticket As GTicketCodeUsage) As Boolean
        ' A Static local, so the cache lives for the whole process and is shared by all callers.
        ' It is not cleared when a different back end is created later.
        Static TicketControlledCache As New Dictionary(Of GTicketCodeUsage, Boolean)
        Dim controlled As Boolean
        ' Nothing is cached while no back end exists.
        If CurrentAccessControl Is Nothing Then Return False
        If TicketControlledCache.TryGetValue(Ticket, controlled) Then Return controlled

        ' The product filter carries only the ticket's code, company code and usage.
        Dim filter As New GProductFilter With {.Ticket = New GData.GTicket}
        With filter
            .Ticket.Code.Value = Ticket.Code
            .Ticket.CompanyCode.Value = Ticket.CompanyCode
            .TicketUsage = Ticket.Usage
        End With
        controlled = CurrentAccessControl.IsProductControlled(filter)
        ' The cache is emptied as a whole rather than trimmed. Example: with 501 entries, the next
        ' miss replaces the dictionary, and the new answer becomes its only entry.
        If TicketControlledCache.Count > 500 Then
            TicketControlledCache = New Dictionary(Of GTicketCodeUsage, Boolean)
        End If
        TicketControlledCache.Add(Ticket, controlled)
        Return controlled
    End Function

    ''' <summary>
    ''' Each flag is added on its own test, so any combination can result. Example:
    ''' ReadOnlyModeForCoder set and HandshakeFlags holding only ReverseUidISO14443A give
    ''' ReadOnlyMode Or ReverseUidISO14443A. OnCardCompatibility additionally needs a current back
    ''' end.
    ''' </summary>
    Public Shared Function GetBllReadFlags() As ReadFlags
        Dim flags As ReadFlags = ReadFlags.None
        If GGlobal.GSDControlI.CommonConfig.ReadOnlyModeForCoder Then
            flags = flags Or ReadFlags.ReadOnlyMode
        End If
        If CurrentAccessControl IsNot Nothing AndAlso CurrentAccessControl.AllowOnCardCompatibility() Then
            flags = flags Or ReadFlags.OnCardCompatibility
        End If
        If (GGlobal.GSDControlI.CommonConfig.HandshakeFlags And GDeclaration.HandshakeFlagEnum.CompatibilityChipIdISO14443) <> 0 Then
            flags = flags Or ReadFlags.CompatibilityChipIdISO14443
        End If
        If (GGlobal.GSDControlI.CommonConfig.HandshakeFlags And GDeclaration.HandshakeFlagEnum.ReverseUidISO14443A) <> 0 Then
            flags = flags Or ReadFlags.ReverseUidISO14443A
        End If
        Return flags
    End Function

    Public ReadOnly Property AccessControlType() As AccessControlTypeEnum
        Get
            Return m_AccessControlType
        End Get
    End Property

    ''' <summary>
    ''' Of the operations declared from here on, the shared helpers in this class call only
    ''' GetBarCodePermissions, IsProductControlled, AllowOnCardCompatibility and
    ''' CancelPermissionById. The rest are reached through the interfaces or CurrentAccessControl.
    ''' </summary>
    Public MustOverride Function GetRideForInvoicing(CompanyCode As String, StartDate As Date, EndDate As Date, Mode As IRide.RideForInvoicingModeEnum, RideFilters As GCollectionGRideFilter) As GCollectionGRideView Implements IRide.GetRideForInvoicing

    Public MustOverride Function GetRideHistory(CompanyCode As String, StartDate As Date, EndDate As Date, RideFilter As GRideFilter, IncludeErroneous As Boolean) As GCollectionGRideView Implements IRide.GetRideHistory
    Public MustOverride Function GetCounters(CompanyCode As String, flags As CounterTypeEnum) As Global.GAccessControl.Wrapz.Views.CounterView() Implements IRide.GetCounters
    Public MustOverride Function GetKeycardPermissions(companyCode As String, datacarrier As RFDataCarrier) As PermissionResponseView Implements IPermission.GetKeycardPermissions
    Public MustOverride Function GetBarCodePermissions(companyCode As String, BarCodeData As String, ByRef SerialNumber As DataCarrierIdView) As PermissionResponseView Implements IPermission.GetBarCodePermissions
    Public MustOverride Function BlockDataCarrier(companyCode As String, SerialNumber As DataCarrierIdView, StartDate As DateTime, EndDate As DateTime, message As String) As ValidationView Implements IPermission.BlockDataCarrier
    Public MustOverride Function BlockPermissions(CompanyCode As String, Permissions As GPermissionCollection, StartDate As Date, EndDate As Date, message As String) As ValidationView Implements IPermission.BlockPermissions
    Public MustOverride Function IsDataCarrierBlocked(CompanyCode As String, DatacarrierId As DataCarrierIdView) As DataCarrierStatusEnum Implements IPermission.IsDataCarrierBlocked
    Public MustOverride Function GetBlockingMessage(CompanyCode As String, DatacarrierId As DataCarrierIdView) As String Implements IPermission.GetBlockingMessage
    Public MustOverride Function UnblockDataCarrier(CompanyCode As String, DatacarrierId As DataCarrierIdView) As ValidationView Implements IPermission.UnblockDataCarrier
    Public MustOverride Function UnblockPermission(CompanyCode As String, DatacarrierId As DataCarrierIdView, PermissionId As String) As ValidationView Implements IPermission.UnblockPermission
    Public MustOverride Function GetG7PermissionId(DTAReservationId As DTAReservationIdView, AccessControlReservationId As String) As G7PermissionIdView Implements IPermission.GetG7PermissionId
    Public MustOverride Function GetPermissions(companyCode As String, datacarrierId As String) As PermissionResponseView Implements IPermission.GetPermissions
    Public MustOverride Function CancelPermission(companyCode As String, permission As PermissionView) As ValidationView Implements IPermission.CancelPermission
    Public MustOverride Function CancelPermissionById(companyCode As String, DataCarrier As DataCarrierIdView, permissionId As String, EndDate As Date) As ValidationView Implements IPermission.CancelPermissionById
    Public MustOverride Sub DecodePermissionId(PermissionId As String, ByRef CashDeskCode As Integer, ByRef TicketNumber As Integer) Implements IPermission.DecodePermissionId
    Public MustOverride Function CancelKeycard(BLLDevice As BLLDevice, dc As RFDataCarrier, Request As GDevice.GRequest) As Boolean Implements IPermission.CancelKeycard
    Public MustOverride Function EncodeKeycard(BLLDevice As IDataCarrierUpdater, dc As RFDataCarrier, Request As GDevice.GRequest, AutoRecycle As Boolean, DeleteExpiredLevels As Boolean, IsBatch As Boolean) As EncodeKeycardResponseView Implements IPermission.EncodeKeycard
    Public MustOverride Function CreateBarcodePermissions(request As GDevice.GRequest) As CreateBarcodePermissionsView Implements IPermission.CreateBarcodePermissions
    Public MustOverride Function AddBarcodePermissions(request As GDevice.GRequest, barcodeData As String) As CreateBarcodePermissionsStatusEnum Implements IPermission.AddBarcodePermissions
    Public MustOverride Function DeletePermissionOnDataCarrier(companyCode As String, bllDevice As BLLDevice, directory As Directory, Permission As PermissionView) As ValidationView Implements IPermission.DeletePermissionOnDataCarrier
    Public MustOverride Function RecycleDataCarrier(companyCode As String, bllDevice As BLLDevice, directory As Directory) As ValidationView Implements IPermission.RecycleDataCarrier
    Public MustOverride Function RevokePermission(PermissionId As String, Reason As String) As ValidationView Implements IPermission.RevokePermission

    Public MustOverride Function GetAccessControlProduct(Filter As GProductFilter) As GProductView Implements IInventory.GetAccessControlProduct
    Public MustOverride Function IsProductDeposit(Filter As GProductFilter) As Boolean Implements IInventory.IsProductDeposit
    Public MustOverride Function IsProductControlled(Filter As GProductFilter) As Boolean Implements IInventory.IsProductControlled
    Public MustOverride Function GetProductDTAProperties(Filter As GProductFilter) As GCollectionDTAProperty Implements IInventory.GetProductDTAProperties
    Public MustOverride Function GetEncodingProductProperties(SupportedChipIds As Integer(), Filter As GProductFilter) As GCollectionDTAProperty Implements IInventory.GetEncodingProductProperties
    Public MustOverride Function GetDTALocations(CompanyCode As String) As GCollectionLocationView Implements IInventory.GetDTALocations
    Public MustOverride Function CheckDTAProductConfiguration(companyCode As String, ProductFilter As GProductFilter, clientId As Integer) As ValidationView Implements IInventory.CheckDTAProductConfiguration

    ''' <summary>
    ''' These two have no Implements clause, so they are reachable only through a GAccessControl
    ''' reference, not through the interfaces.
    ''' </summary>
    Public MustOverride Function GetDTAContractorId(CompanyCode As String) As String
    Public MustOverride Function GetDTACatalogId(DefaultValue As String) As String
    Public MustOverride Function AllowOnCardCompatibility() As Boolean Implements IInventory.AllowOnCardCompatibility
    Public MustOverride Function GetDTACashDeskId(DTAClientId As String, ByRef EmitterId As String, ByRef CashDeskId As Integer) As ValidationView Implements IInventory.GetDTACashDeskId

    Public MustOverride Function GetWebCashDeskConfig(EmitterId As String, ClienId As String, TicketSellerId As String, ByRef TicketSellerName As String) As ValidationView Implements IInventory.GetWebCashDeskConfig

    Public MustOverride Function Connect(CompanyCode As String) As ValidationView Implements IConnection.Connect
    Public MustOverride Function Disconnect(CompanyCode As String) As ValidationView Implements IConnection.Disconnect
    Public MustOverride Function CheckOnlineServer(CompanyCode As String) As ValidationView Implements IConnection.CheckOnlineServer
    Public MustOverride Function CountPendingPermission(companyCode As String) As Integer Implements IConnection.CountPendingPermission
#End Region

#Region "Access control features support"
    ''' <summary>
    ''' Each value is a distinct power of two, so a back end's capabilities combine into one integer
    ''' mask.
    ''' </summary>
    Public Enum AccessControlFeaturesEnum
        OnlineServer = 1
        PermissionBlocking = 2
        ''' <summary>
        ''' The DepositTickets specify that both the PG ticket and the "Valid for Products" tickets are really deposit tickets.
        ''' </summary>
        DepositTicket = 4
        ''' <summary>
        ''' OposCompatible specifies that Deposit Tickets have only one section.
        ''' </summary>
        Opos = 8
        AutoRetryWhenOffLine = 16
        ''' <summary>
        ''' ManageAttributOnTicket specifies that Product attributes are managed on tickets.
        ''' </summary>
        ManageAttributeOnTicket = 32
        ''' <summary>
        ''' AdditionalProductVariableQty specifies that additional products can have variable quantity.
        ''' </summary>
        AdditionalProductVariableQty = 64
        ''' <summary>
        ''' Implements a recycle action that unblocks personalized ticket in OC
        ''' </summary>
        Unblocking = 128
        ''' <summary>
        ''' In Unblocking mode, a product attached to a ticket can be canceld only out of the three cases :
        ''' - Product in other ticket
        ''' - Additional product
        ''' - New product sold within a reload
        ''' </summary>
        HandleAdditionalProductsOnReloading = 256
    End Enum

    ''' <summary>
    ''' tell if the actual access control component supports the given featrue, based on a mathematic "and"
    ''' </summary>
    Public Function IsAccessControlFeatureSupported(Feature As AccessControlFeaturesEnum) As Boolean Implements IConnection.IsAccessControlFeatureSupported
        ' Example: a mask of 3 (OnlineServer and PermissionBlocking) tested with DepositTicket (4)
        ' gives 4 And 3 = 0, so False. A combined argument returns True if any one of its bits is
        ' present.
        Return (Feature And GetAccessControlFeatures()) <> 0
    End Function

    Protected MustOverride Function GetAccessControlFeatures() As Integer

#End Region

    ''' <summary>
    ''' No-op for AC types other than DTA with G7 AC
    ''' </summary>
    Public Shared Function CancelAllPermissionsInRequest(r As GDevice.GRequest) As Boolean
        ' Does nothing and reports success unless the current back end supports both OnlineServer
        ' and PermissionBlocking.
        If CurrentAccessControl Is Nothing _
        OrElse Not CurrentAccessControl.IsAccessControlFeatureSupported(AccessControlFeaturesEnum.OnlineServer) _
        OrElse Not CurrentAccessControl.IsAccessControlFeatureSupported(AccessControlFeaturesEnum.PermissionBlocking) Then
            Return True
        End If
        ' A request with no serial to check has nothing to cancel and counts as success.
        If String.IsNullOrEmpty(r.SerialNumberToCheck.Value) Then Return True
        ' The checked serial is copied into the request before any cancellation, and it stays
        ' there even if a cancellation then fails.
        r.SerialNumber.Value = r.SerialNumberToCheck.Value
        ' Parsed with the string constructor, so text that cannot be split gives an id with an
        ' empty serial rather than an exception.
        Dim dci As New DataCarrierIdView(r.SerialNumberToCheck.Value)
        ' Only tickets carrying a PermissionUPID are cancelled. Each uses the EndOfDay value
        ' derived from the configured end date.
        For Each t As GDevice.GRTicketCode In r.RTicketsCodes
            If Not String.IsNullOrEmpty(t.PermissionUPID) Then
                Dim CancelResult As ValidationView = CurrentAccessControl.CancelPermissionById(r.CompanyCode.Value, dci, t.PermissionUPID, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.EndOfDay())
                ' The first failure stops the loop and marks the request Rejected with the back
                ' end's message. Cancellations already made in this loop are not reversed.
                If Not CancelResult.Value Then
                    r.Status = GDevice.GDeclaration.ERequestStatus.Rejected
                    r.StatusText = CancelResult.ErrorMessage
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Public Enum EncodingModeEnum
        EncodeAtDesk = 1
        EncodeAtReader = 2
        EncodeAtReaderPrinted = 3
    End Enum
    Public MustOverride Function EncodingMode() As EncodingModeEnum Implements IConnection.EncodingMode

End Class
