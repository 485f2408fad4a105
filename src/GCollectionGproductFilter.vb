''' <summary>
''' Plain record pairing ticket, usage, price group and contract customer, with a collection of
''' them.
''' </summary>
Public Class GProductFilter
    Public Ticket As GData.GTicket
    Public TicketUsage As Short
    Public PriceGroup As GData.GPriceGroup
    Public ContractCustomer As GData.GContractCustomer
End Class

Public Class GCollectionGproductFilter
    Inherits GBasic.GGenericCollection(Of GProductFilter)
End Class
