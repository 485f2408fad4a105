''' <summary>
''' Plain record of a ticket code usage, a unit count and an amount.
''' </summary>
Public Class PaylaterView

    Public TicketCodeUsage As GBasic.GTicketCodeUsage
    Public PermissionNumberOfUnits As Integer
    Public Amount As Double 'Betrag in Cent

End Class
