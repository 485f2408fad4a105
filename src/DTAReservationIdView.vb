''' <summary>
''' Plain holder for the client, order and ticket-item identifiers of a reservation.
''' </summary>
Public Class DTAReservationIdView
    Public ClientId As String
    Public OrderId As String
    Public TicketItemId As String
End Class
