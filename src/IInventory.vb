' Defines the inventory queries an implementation must answer, mostly keyed by a GProductFilter or
' a company code. They cover product properties, locations, configuration checks and cash-desk
' lookups.
Imports gawv = GAccessControl.Wrapz.Views

Public Interface IInventory
    Function GetAccessControlProduct(ByVal Filter As GProductFilter) As GProductView
    Function IsProductDeposit(ByVal Filter As GProductFilter) As Boolean
    Function IsProductControlled(ByVal Filter As GProductFilter) As Boolean
    Function GetProductDTAProperties(ByVal Filter As GProductFilter) As GCollectionDTAProperty
    Function GetEncodingProductProperties(ByVal SupportedChipIds() As Integer, ByVal Filter As GProductFilter) As GCollectionDTAProperty
    Function GetDTALocations(ByVal CompanyCode As String) As GCollectionLocationView
    Function CheckDTAProductConfiguration(ByVal CompanyCode As String, ByVal ProductFilter As GProductFilter, ByVal ClientId As Integer) As ValidationView
    Function AllowOnCardCompatibility() As Boolean
    ''' <summary>
    ''' EmitterId and CashDeskId come back ByRef, while the returned ValidationView carries the
    ''' outcome.
    ''' </summary>
    Function GetDTACashDeskId(ByVal DTAClientId As String, ByRef EmitterId As String, ByRef CashDeskId As Integer) As ValidationView
    ''' <summary>
    ''' TicketSellerName is this method's only ByRef output.
    ''' </summary>
    Function GetWebCashDeskConfig(ByVal EmitterId As String, ByVal ClienId As String, ByVal TicketSellerId As String, ByRef TicketSellerName As String) As ValidationView
End Interface
