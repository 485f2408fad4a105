''' <summary>
''' Plain data record for one ride entry: company, date, ticket and price group codes, card and
''' permission identifiers, and status, location, debit/credit, remaining and operation text, with a
''' generic collection class holding such records.
''' </summary>
Public Class GRideView
    Public CompanyCode As String
    Public RideDate As Date
    Public TicketCompanyCode As String
    Public Usage As Short
    Public TicketCode As String
    Public PriceGroupCompanyCode As String
    Public PriceGroupCode As String
    Public CardSerialNumber As String
    Public PermissionId As String
    Public Voucher As String
    Public ErrorStatus As String
    Public Location As String
    Public DebitCredit As String
    Public Remaining As String
    Public Operation As String
End Class

Public Class GCollectionGRideView
    Inherits GBasic.GGenericCollection(Of GRideView)
End Class
