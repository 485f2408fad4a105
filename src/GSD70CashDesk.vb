Imports GDevice.GDeclaration

''' <summary>
''' Plain data holder with public mutable fields and no validation, returned as an array by the
''' shared lookup below.
''' </summary>
Public Class GSD70CashDesk
    Public grnr As Integer
    Public WorkstationId As Integer
    Public CashDeskNumber As Integer
    Public Label As String
    Public SDDomain As Integer
    ''' <summary>
    ''' Kept alongside the numeric SDDomain, but nothing in this class keeps the two in step.
    ''' </summary>
    Public SDDomainLabel As String
    Public CashDeskType As SD370CashDeskTypeEnum

    ''' <summary>
    ''' Shared wrapper that passes both arguments unchanged to MSD370.GetAllGSD70CashDesks.
    ''' </summary>
    Public Shared Function GetAllGSD70CashDesks(ByVal regionId As Integer, ByVal withPublicKey As Boolean) As GSD70CashDesk()
        Return MSD370.GetAllGSD70CashDesks(regionId, withPublicKey)
    End Function
End Class
