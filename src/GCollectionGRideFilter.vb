''' <summary>
''' Plain data record of ticket, usage, price group, permission, card serial and voucher fields,
''' with a generic collection class that holds such records.
''' </summary>
Public Class GRideFilter
    Public TicketCompanyCode As String
    Public TicketCode As String
    Public Usage As Short
    Public PriceGroupCompanyCode As String
    Public PriceGroupCode As String
    Public PermissionId As String
    Public PermissionSerialNumber As String
    Public CardSerialNumber As String
    Public Voucher As String
End Class

Public Class GCollectionGRideFilter
    Inherits GBasic.GGenericCollection(Of GRideFilter)
End Class
