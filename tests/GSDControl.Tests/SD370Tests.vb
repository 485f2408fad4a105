Imports System.IO
Imports GBasic
Imports Xunit

''' <summary>
''' The SD370 central database through GSDGlobal.GGSD370 and the entity classes: company SKI names the
''' DAZ server and database whose stand-in holds the site's domains, and the library is connected to it.
''' </summary>
Public Class SD370Tests
    Inherits SiteTests

    ''' <summary>The domains and links every site has locally (see Site).</summary>
    Private Shared ReadOnly SiteDomains() As String = {"DELETE FROM ACSkiDomain", "DELETE FROM ACSkiDomainLinks",
        "INSERT INTO ACSkiDomain VALUES (1, 10, 'Alpha', 7, NULL)", "INSERT INTO ACSkiDomain VALUES (2, 20, 'Beta', NULL, 1)",
        "INSERT INTO ACSkiDomain VALUES (3, 0, 'Pool', NULL, NULL)", "INSERT INTO ACSkiDomainLinks VALUES (1, 2)"}

    Public Sub New()
        MyBase.New({}, "INSERT INTO ACSkiCompany (SDCompanyCode, GCompanyCode, DAZServer, DAZDatabase) VALUES (10, 'SKI', 'srv', 'SD370')",
                   "INSERT INTO ACSkiCompany (SDCompanyCode, GCompanyCode) VALUES (20, 'OTHER')")
        Site.SD370(SiteDomains)
        Assert.True(SD.GGSD370.InitSD370("SKI"), LastError)
    End Sub

    Private Function SD370Value(query As String) As Object
        Return Site.Value(Path.Combine(Site.Folder, "SD370", "srv_SD370.db"), query)
    End Function

    <Fact>
    Public Sub ConnectNeedsTheDazSettingsAndASharedDomain()
        Dim sd370 As GGSD370 = SD.GGSD370
        Assert.True(sd370.IsConnected)
        Assert.NotNull(sd370.GetAllDAZAndCashDeskNames())

        ' A company without DAZ settings is refused before any connection is tried.
        Assert.False(sd370.InitSD370("OTHER"))
        Assert.Equal("DAZ connection is not configured yet", LastError)

        ' With only domain 9 in SD370, InitSD370 rejects the database as a different one and
        ' leaves the connection closed.
        Site.SD370("DELETE FROM ACSkiDomain", "INSERT INTO ACSkiDomain VALUES (9, 90, 'Elsewhere', NULL, NULL)")
        Assert.False(sd370.InitSD370("SKI"))
        Assert.StartsWith("Wrong SD350 database", LastError)
        Assert.False(sd370.IsConnected)

        ' ConnectSD370 connects again; a query on a closed connection flags it lost.
        Assert.True(sd370.ConnectSD370())
        ' ConnectSD370 succeeds although the domains still differ, so the domain check belongs to
        ' InitSD370 only.
        Assert.True(sd370.IsConnected)
        sd370.DisconnectSD370()
        Assert.Null(sd370.GetAllDAZAndCashDeskNames())
        Assert.False(sd370.IsConnected)
        Assert.True(sd370.ConnectSD370())
        Assert.NotNull(sd370.GetAllDAZAndCashDeskNames())
    End Sub

    <Fact>
    Public Sub MasterDataAreStoredWalkedAndNumberedOnSD370()
        Dim sd370 As GGSD370 = SD.GGSD370
        Dim adult As New GACSkiCustomerType With {.SDInternalRef = 5, .SDDomainCode = 1, .SDRightCode = 12}
        adult.SDLabel.Value = "Adult"
        Dim child As New GACSkiCustomerType With {.SDInternalRef = 6, .SDDomainCode = 2, .SDRightCode = 3, .UserType = 4}
        ' And, not AndAlso, so both types are added even if the first call fails.
        Assert.True(sd370.AddNewCustomerType(adult, True) And sd370.AddNewCustomerType(child, True))
        adult.SDLabel.Value = "Senior"
        Assert.True(sd370.UpdateCustomerType(adult, True))
        Dim ct As New GACSkiCustomerType
        ' With no domain, the walk returns both types, 5 and then 6. Adult's label shows the
        ' Update to Senior.
        Assert.True(sd370.FindFirstCustomerType(ct))
        Assert.Equal("Senior", ct.SDLabel.Value)
        Assert.True(sd370.FindNextCustomerType(ct))
        Assert.Equal(4, ct.UserType)
        Assert.False(sd370.FindNextCustomerType(ct))
        ' Limited to domain 2, the walk holds only child, so FindNext fails at once.
        Assert.True(sd370.FindFirstCustomerType(ct, 2))
        Assert.False(sd370.FindNextCustomerType(ct))

        Dim points As New GACSkiValidity With {.SDInternalRef = 7, .SDDomainCode = 1, .SDLeftCode = 30, .SDLawControl = GDeclaration.ELawControl.ELCPointCredit,
                                               .SDTempo = GDeclaration.ESDTempo.ESDTTempo}
        Assert.True(sd370.AddNewValidity(points, True))
        points.SDLeftCode = 31
        Assert.True(sd370.UpdateValidity(points, True))
        Dim credit As New GACSkiPointCredit With {.ACSkiValidity_SDInternalRef = 7, .SDNumberOfPoint = 40, .SDOverhaul = GDeclaration.ESDOverhaul.ESDOCan}
        ' The first call creates the point credit for validity 7 and the second overwrites it, so
        ' 50 is read back.
        Assert.True(sd370.UpdatePointCredit(credit, True))
        credit.SDNumberOfPoint = 50
        Assert.True(sd370.UpdatePointCredit(credit, True))
        Dim found As New GACSkiPointCredit
        Assert.True(sd370.FindPointCredit(7, found))
        Assert.Equal(50, found.SDNumberOfPoint)
        ' Tempo starts as NoTempo, so reading Tempo back proves FindTempo wrote it.
        Dim tempo As GDeclaration.ESDTempo = GDeclaration.ESDTempo.ESDTNoTempo, overhaul As GDeclaration.ESDOverhaul
        Assert.True(sd370.FindTempo(7, tempo) And sd370.FindOverhaul(7, overhaul))
        Assert.Equal(GDeclaration.ESDTempo.ESDTTempo, tempo)
        Assert.Equal(GDeclaration.ESDOverhaul.ESDOCan, overhaul)
        Dim v As New GACSkiValidity
        ' Validity 7 shows its updated left code, 31, when walked from a second argument of 1;
        ' with 2 the walk finds nothing.
        Assert.True(sd370.FindFirstValidity(v, 1))
        Assert.Equal(31, v.SDLeftCode)
        Assert.False(sd370.FindFirstValidity(v, 2))

        Assert.True(sd370.AddNewTicket(New GACSkiTicket With {.SDInternalRef = 9, .ACSkiCustomerType_SDInternalRef = 5, .ACSkiValidity_SDInternalRef = 7, .SDEmiterDomain = 1}, True))
        Site.SD370("INSERT INTO ACSkiTicketCodeFreetime VALUES (9, 15)")
        Dim ticket As New GACSkiTicket, freetime As New GACSkiTicketCodeFreetime
        Assert.True(sd370.FindTicket(9, ticket, freetime))
        Assert.Equal(15, freetime.SDPointCredit.Value)
        Assert.False(sd370.FindFirstTicket(ticket, freetime, 2))
        Assert.True(sd370.FindFirstTicket(ticket, freetime, 1))
        Assert.Equal(7, ticket.ACSkiValidity_SDInternalRef)
        Assert.False(sd370.FindNextTicket(ticket, freetime))

        ' FindLastSDInternalRef gives the highest reference of one kind in a domain. In domain 1:
        ' right gives 5, left gives 7, ticket gives 9. Domain 3 holds none, so the call succeeds
        ' with 0.
        Dim last As Integer, lastCode As Short
        Assert.True(sd370.FindLastSDInternalRef(1, GDeclaration.ESDCode.ESDCRight, last))
        Assert.Equal(5, last)
        Assert.True(sd370.FindLastSDInternalRef(1, GDeclaration.ESDCode.ESDCLeft, last))
        Assert.Equal(7, last)
        Assert.True(sd370.FindLastSDInternalRef(1, GDeclaration.ESDCode.ESDCTicket, last))
        Assert.Equal(9, last)
        Assert.True(sd370.FindLastSDInternalRef(3, GDeclaration.ESDCode.ESDCRight, last))
        Assert.Equal(0, last)
        ' The highest right code in domain 2 is child's 3, and the highest left code in domain 1
        ' is the updated 31.
        Assert.True(sd370.FindLastSDRightCode(2, lastCode))
        Assert.Equal(3S, lastCode)
        Assert.True(sd370.FindLastSDLeftCode(1, lastCode))
        Assert.Equal(31S, lastCode)

        ' After these deletes, the point credit of validity 7 is gone as well. DeleteAllDatabase
        ' then removes the remaining child type 6.
        Assert.True(sd370.DeleteTicket(9, True) And sd370.DeleteValidity(7, True) And sd370.DeleteCustomerType(5, True))
        Assert.False(sd370.FindTicket(9, ticket, freetime))
        Assert.False(sd370.FindPointCredit(7, found))
        Assert.False(sd370.FindFirstCustomerType(ct, 1))
        Assert.True(sd370.DeleteAllDatabase(True))
        Assert.False(sd370.FindFirstCustomerType(ct))
    End Sub

    <Fact>
    Public Sub ActuDomainTakesSD370sDomainsAndRefusesACircle()
        ' ActuDomain copies SD370's domains and links into the working database. The Finally block
        ' restores the site domains and syncs again, so later checks see the usual domains.
        Try
            Site.SD370("INSERT INTO ACSkiDomain VALUES (4, 40, 'Delta', NULL, NULL)", "INSERT INTO ACSkiDomainLinks VALUES (2, 4)")
            ' Domain 4 and link 2 to 4 now arrive locally, giving four domains.
            ' CheckDomainsLink(1, 4) holds through the chain 1 to 2 to 4, so links are followed
            ' transitively.
            Assert.True(GACSkiDomain.ActuDomain())
            Assert.Equal(4L, Site.LocalValue("SELECT COUNT(*) FROM ACSkiDomain"))
            Assert.Equal(4, GACSkiDomain.GetAllDomains().Length)
            Assert.True(GACSkiDomain.CheckDomainsLink(1, 4))
            ' Adding 3 to 1 lets 3 reach 4 through 1 and 2.
            Site.SD370("INSERT INTO ACSkiDomainLinks VALUES (3, 1)")
            Assert.True(GACSkiDomain.ActuDomain())
            Assert.True(GACSkiDomain.CheckDomainsLink(3, 4))

            ' A self-link 4 to 4 is refused as circular.
            Site.SD370("INSERT INTO ACSkiDomainLinks VALUES (4, 4)")
            Assert.False(GACSkiDomain.ActuDomain())
            Assert.Equal("Circular link between domains", LastError)
            ' 4 to 1 closes the loop 1 to 2 to 4 to 1 and is refused too.
            Site.SD370("DELETE FROM ACSkiDomainLinks WHERE SDDomainCodeParent = 4", "INSERT INTO ACSkiDomainLinks VALUES (4, 1)")
            Assert.False(GACSkiDomain.ActuDomain())
            Assert.Equal("Circular link between domains", LastError)
            ' After the refusals, the working database keeps the last accepted three links: 1 to
            ' 2, 2 to 4 and 3 to 1.
            Assert.Equal(3L, Site.LocalValue("SELECT COUNT(*) FROM ACSkiDomainLinks"))
        Finally
            Site.SD370(SiteDomains)
            Assert.True(GACSkiDomain.ActuDomain())
        End Try
        ' After the restore, 1 no longer reaches 4.
        Assert.False(GACSkiDomain.CheckDomainsLink(1, 4))
    End Sub

    <Fact>
    Public Sub KeycardsAreBlockedReplacedUnblockedAndDeleted()
        Dim card As New GACSkiBlockKeycard With {.SDChid = 5}
        card.SDSerialNumber.Value = "123456"
        ' Block needs SDInternalRef; chid and serial number alone are not enough.
        Assert.False(card.Block(True))
        Assert.Equal("The blocked keycard reference is mandatory", LastError)

        Dim ref, code As Integer
        ' It returns 0 while no block exists for this company, chid and serial number. ref and
        ' code come back ByRef and are copied onto the card before it blocks.
        Assert.Equal(0, SD.GGSD370.FindLastCodeBlockKeycard(New GBString("SKI"), 5, card.SDSerialNumber, ref, code))
        card.SDInternalRef = ref
        card.SDCurrentCode = code
        card.SDBlockLabel.Value = "Lost"
        Assert.True(card.Block(True))
        Assert.True(card.IsKeycardBlocked())
        Assert.False(New GACSkiBlockKeycard With {.SDChid = 5, .SDSerialNumber = New GBString("999")}.IsKeycardBlocked())
        ' After one block it returns 1, and both ref and code come back as 2.
        Assert.Equal(1, SD.GGSD370.FindLastCodeBlockKeycard(New GBString("SKI"), 5, card.SDSerialNumber, ref, code))
        Assert.Equal({2, 2}, {ref, code})

        card.SDBlockLabel.Value = "Replaced"
        ' Replace ends the block: the card no longer counts as blocked, but its record stays with
        ' the new label and an end date.
        Assert.True(card.Replace(True))
        Assert.False(card.IsKeycardBlocked())
        Dim found As New GACSkiBlockKeycard
        Assert.True(SD.GGSD370.FindBlockKeyCard(5, card.SDSerialNumber, found))
        Assert.Equal("Replaced", found.SDBlockLabel.Value)
        Assert.False(found.SDEndDate.IsNull)

        ' To block again, the card takes the ref and code from the last FindLastCodeBlockKeycard
        ' and has its end date cleared.
        card.SDInternalRef = ref
        card.SDCurrentCode = code
        card.SDEndDate.SetDateTimeNull()
        Assert.True(card.Block(True))
        Assert.True(card.IsKeycardBlocked())
        Assert.True(card.Unblock(True))
        Assert.False(card.IsKeycardBlocked())
        ' Delete removes the record, so FindBlockKeyCard no longer finds it.
        Assert.True(card.Delete(True))
        Assert.False(SD.GGSD370.FindBlockKeyCard(5, card.SDSerialNumber, found))
    End Sub

    <Fact>
    Public Sub OccKeysIdsAndPeriodGroups()
        Site.SD370("INSERT INTO OccKey VALUES (7, 3, 1, 'PUB3')", "INSERT INTO OccKey VALUES (7, 3, 2, 'PRIV3')", "INSERT INTO OccKey VALUES (7, 4, 1, 'PUB4')",
                   "INSERT INTO ACSkiPeriodGroup VALUES (1, 1, 'Weekend')", "INSERT INTO ACSkiPeriodGroup VALUES (2, 1, 'Week')")
        ' Rows whose third value is 1 answer GetPublicKey, and those with 2 answer GetPrivateKey.
        ' Key (7, 4) has no private row, so the result is Nothing.
        Assert.Equal("PUB3", GOccKeyFinder.MyInstance.GetPublicKey(7, 3))
        Assert.Equal("PRIV3", GOccKeyFinder.MyInstance.GetPrivateKey(7, 3))
        Assert.Null(GOccKeyFinder.MyInstance.GetPrivateKey(7, 4))

        Dim sd370 As GGSD370 = SD.GGSD370
        Assert.True(sd370.AddNewTicket(New GACSkiTicket With {.SDInternalRef = 1, .SDEmiterDomain = 1, .TicketId = 100}, True))
        Assert.True(sd370.AddNewTicket(New GACSkiTicket With {.SDInternalRef = 2, .SDEmiterDomain = 1, .DepotTicketId = 105}, True))
        ' The ticket whose reference is passed is left out of the check. OCC id 100 belongs to
        ' ticket 1, so it is free for ticket 1 but in use for ticket 2. The DepotTicketId 105
        ' counts as in use too.
        Assert.False(sd370.IsOccIdAlreadyInUse(100, 1))
        Assert.True(sd370.IsOccIdAlreadyInUse(100, 2))
        Assert.True(sd370.IsOccIdAlreadyInUse(105, 1))
        ' The highest OCC id counts DepotTicketId as well, so it is 105. Once UpdateOccIds sets
        ' ticket 1's TicketId to 110, it is 110.
        Assert.Equal(105, sd370.FindLastOccTicketId())
        Assert.True(sd370.UpdateOccIds(1, 110, 3, Nothing, True))
        Assert.Equal(110, sd370.FindLastOccTicketId())

        Dim group As New GBLong With {.Value = 2}
        Assert.True(sd370.UpdatePeriodGroup(1, group, True))
        Dim ticket As New GACSkiTicket
        Assert.True(sd370.FindTicket(1, ticket, New GACSkiTicketCodeFreetime))
        ' The ticket read back carries the ids from UpdateOccIds and the period group from
        ' UpdatePeriodGroup.
        Assert.Equal({110, 3}, {ticket.TicketId.Value, ticket.RestrictionId.Value})
        Assert.Equal(2, ticket.ACSkiPeriodGroup_SDInternalRef.Value)

        ' UpdateAllPeriodGroup replaces the local period groups with SD370's. The local 'Old' row
        ' is gone, leaving Weekend and Week in reference order.
        Site.Local("INSERT INTO ACSkiPeriodGroup VALUES (9, 1, 'Old')")
        Assert.True(sd370.UpdateAllPeriodGroup())
        Assert.Equal("Weekend,Week", Site.LocalValue("SELECT group_concat(SDLabel) FROM (SELECT SDLabel FROM ACSkiPeriodGroup ORDER BY SDInternalRef)"))
    End Sub

    <Fact>
    Public Sub CashDesksOfARegionAndTheirNames()
        Site.SD370("INSERT INTO GGR VALUES (1, 'Desk one')", "INSERT INTO GGR VALUES (2, 'Desk two')", "INSERT INTO GGR VALUES (3, 'Gate')",
                   "INSERT INTO GKI VALUES (1, 11, 3, 1, 0)", "INSERT INTO GKI VALUES (2, 12, 4, 1, 4)", "INSERT INTO GKI VALUES (3, 13, 5, 3, 0)",
                   "INSERT INTO OccKey VALUES (7, 3, 1, 'PUB3')", "INSERT INTO OccKey VALUES (7, 4, 2, 'PRIV4')")
        ' Region 7 yields desks 11 and 12 but not 13. Desk 12 reports domain label Alpha, the site
        ' domain whose RegionId is 7.
        Dim desks() As GSD70CashDesk = GSD70CashDesk.GetAllGSD70CashDesks(7, False)
        Assert.Equal({11, 12}, desks.Select(Function(d) d.CashDeskNumber))
        Assert.Equal("Desk two", desks(1).Label)
        Assert.Equal("Alpha", desks(1).SDDomainLabel)
        Assert.Equal(SD370CashDeskTypeEnum.MagicCube, desks(1).CashDeskType)
        ' Passing True leaves a single desk, the one with WorkstationId 3.
        desks = GSD70CashDesk.GetAllGSD70CashDesks(7, True)
        Assert.Equal(3, desks.Single().WorkstationId)

        Assert.True(SD.GGSD370.UpdateCashDeskNumber(2, 22))
        Assert.True(SD.GGSD370.UpdateCashDeskLabel(2, New String("x"c, 45)))
        ' The name list takes every desk, not one region, sorted 11, 13, 22. Each entry reads
        ' "number - label", with the label cut to 40 characters.
        Assert.Equal({"11 - Desk one", "13 - Gate", "22 - " & New String("x"c, 40)}, SD.GGSD370.GetAllDAZAndCashDeskNames())
    End Sub

    <Fact>
    Public Sub RideFilterTableOfACompany()
        Dim sd370 As GGSD370 = SD.GGSD370
        Dim table As String = sd370.GetNomTable("SKI")
        Assert.True(sd370.CreateTmp_Filter("SKI"))
        Assert.True(sd370.AddNewEntryInTmp_Filter(New GRideFilter With {.TicketCompanyCode = "SKI", .TicketCode = "DAY", .Usage = 1}, True, "SKI"))
        Assert.True(sd370.AddNewEntryInTmp_Filter(New GRideFilter With {.CardSerialNumber = "5-123456-5"}, True, "SKI"))
        ' Both entries land in the table even though the second sets only a card serial number.
        ' SQLite's COUNT is a 64-bit value, hence 2L.
        Assert.Equal(2L, SD370Value("SELECT COUNT(*) FROM " & table))
        Assert.Equal("DAY", SD370Value("SELECT TicketCode FROM " & table & " WHERE Usage = 1"))
        ' Truncate empties the table and keeps it; only Drop removes it from sqlite_master.
        Assert.True(sd370.TruncateTmp_Filter("SKI"))
        Assert.Equal(0L, SD370Value("SELECT COUNT(*) FROM " & table))
        Assert.True(sd370.DropTmp_Filter(True, "SKI"))
        Assert.Equal(0L, SD370Value("SELECT COUNT(*) FROM sqlite_master WHERE name = '" & table & "'"))
    End Sub

End Class
