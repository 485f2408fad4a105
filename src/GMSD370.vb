Option Strict Off
Option Explicit On
Imports GBasic
''' <summary>
''' The library's access to the SD370 central database, through the connection GGSD370 holds
''' (GSD370I). GCommit True: the member runs in its own transaction.
''' </summary>
Public Class GMSD370

    Public Function AddNewCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function DeleteCustomerType(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function AddNewValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function DeleteValidity(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateTimeCredit(ByRef ACSkiTimeCredit As GACSkiTimeCredit, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateNoConsTimeCredit(ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdatePointCredit(ByRef ACSkiPointCredit As GACSkiPointCredit, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateHourCredit(ByRef ACSkiHourCredit As GACSkiHourCredit, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateSectionCredit(ByRef ACSkiSectionCredit As GACSkiSectionCredit, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateMultiCredit(ByRef ACSkiMultiCredit As GACSkiMultiCredit, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateFreeTimeCredit(ByRef ACSkiFreeTimeCredit As GACSkiFreetimeCredit, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindFirstSection(ByRef ACSkiSection As GACSkiSection) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindNextSection(ByRef ACSkiSection As GACSkiSection) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindLastSDInternalRef(ByRef DomainCode As Short, ByRef Code As GDeclaration.ESDCode, ByRef LastSDInternalRef As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindLastSDRightCode(ByVal DomainCode As Short, ByRef LastSDRightCode As Short) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindLastSDLeftCode(ByVal DomainCode As Short, ByRef LastSDLeftCode As Short) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindLastCodeBlockKeycard(ByVal GCompanyCode As GBString, ByVal ChipID As Short, ByVal SerialNumber As GBString, ByRef NewInternalRef As Integer, ByRef NewCurrentCode As Integer) As Integer
        Throw New NotImplementedException()
    End Function

    Public Function AddNewTicket(ByRef ASCkiTicket As GACSkiTicket, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function DeleteTicket(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindFirstCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, Optional ByRef SDDomainCode As Short = 0) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindNextCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindFirstValidity(ByRef ACSkiValidity As GACSkiValidity, Optional ByRef SDDomainCode As Short = 0) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindNextValidity(ByRef ACSkiValidity As GACSkiValidity) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiTimeCredit As GACSkiTimeCredit) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindNoConsTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindPointCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiPointCredit As GACSkiPointCredit) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindHourCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiHourCredit As GACSkiHourCredit) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindSectionCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiSectionCredit As GACSkiSectionCredit) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindMultiCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiMultiCredit As GACSkiMultiCredit) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindFreeTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiFreeTimeCredit As GACSkiFreetimeCredit) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindTicket(ByVal SDInternalRef As Integer, ByVal ACSkiTicket As GACSkiTicket, ByVal ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindFirstTicket(ByRef ACSkiTicket As GACSkiTicket, ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime, Optional ByVal SDDomainCode As Short = 0) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindNextTicket(ByRef ACSkiTicket As GACSkiTicket, ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindAllSection(ByRef Sections As GBasic.GCollectionString) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindTempo(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef Tempo As GDeclaration.ESDTempo) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindOverhaul(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef Overhaul As GDeclaration.ESDOverhaul) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindBlockKeyCard(ByRef ChipID As Short, ByRef SerialNumber As GBString, ByRef BlockKeycard As GACSkiBlockKeycard) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function DeleteAllDatabase(ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function GetNomTable(ByVal CompanyCode As String) As String
        Throw New NotImplementedException()
    End Function

    Public Function DropTmp_Filter(ByRef GCommit As Boolean, ByVal CompanyCode As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function CreateTmp_Filter(ByVal CompanyCode As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function TruncateTmp_Filter(ByVal CompanyCode As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function AddNewEntryInTmp_Filter(ByRef Filter As GRideFilter, ByRef GCommit As Boolean, ByVal CompanyCode As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateAllPeriodGroup() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdatePeriodGroup(ByVal SDInternalRef As Integer, ByVal PeriodGroup As GBLong, ByVal GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateOccIds(ByVal SDInternalRef As Integer, ByVal ticketId As Integer?, ByVal restrictionId As Integer?, ByVal depotTicketId As Integer?, ByVal GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function IsOccIdAlreadyInUse(ByVal ticketId As Integer, ByVal excludedInternalref As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FindLastOccTicketId() As Integer
        Throw New NotImplementedException()
    End Function

    Public Function GetAllDazAndCashDesk() As GBasic.GItemList
        Throw New NotImplementedException()
    End Function

    Public Function BlockKeycard(ByVal Keycard As GACSkiBlockKeycard, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function IsKeycardBlocked(ByVal Keycard As GACSkiBlockKeycard) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UnblockKeycard(ByVal Keycard As GACSkiBlockKeycard, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function DeleteBlockKeycard(ByVal SDChid As Short, ByVal SDSerialNumber As GBString, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function UpdateBlockKeycard(ByVal Keycard As GACSkiBlockKeycard, ByRef GCommit As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function GetAllDomains() As GACSkiDomain()
        Throw New NotImplementedException()
    End Function

    Public Function GetAllDomainLinks() As GACSkiDomainLinks()
        Throw New NotImplementedException()
    End Function

    Public Function GetAllGSD70CashDesks(ByVal regionId As Integer, ByVal withPublicKey As Boolean) As GSD70CashDesk()
        Throw New NotImplementedException()
    End Function
End Class
