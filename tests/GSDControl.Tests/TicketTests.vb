Imports GDevice.GDeclaration
Imports Xunit

''' <summary>
''' Tickets with their code parameters, sections, period groups, barcode layouts and the chip types
''' supported per company.
''' </summary>
Public Class TicketTests
    Inherits SiteTests
    Public Sub New()
        MyBase.New({})
    End Sub

    <Fact>
    Public Sub StandardTicketKeepsItsCodeRow()
        ' Data.Ticket also creates the matching standard code row for ticket 301, which is why
        ' Find(301) succeeds without an explicit insert.
        Dim ticket As GACSkiTicket = Data.Ticket(301, 101, 201, 1, GDeclaration.EGCodeType.EGCTStandard)
        Dim code As New GACSkiTicketCodeStandard
        Assert.True(code.Find(301))
        ' A new standard code starts with CheckValidity False.
        Assert.False(code.CheckValidity.Value)
        code.CodeType = GACSkiTicketCodeStandard.EStandardCodeType.ESCTExpand
        code.CheckValidity.Value = True
        code.EndValidity = GACSkiTicketCodeStandard.EStandardEndValidity.ESEVIncrease
        code.CreditRatio.Value = 1.5
        Assert.True(code.Update(True))
        Dim found As New GACSkiTicketCodeStandard
        Assert.True(found.Find(301))
        Assert.True(found.IsCodeTypeExpand)
        Assert.True(found.CheckValidity.Value)
        ' Setting the code type to Expand leaves NoExpandable False; IsCodeTypeExpand is read back
        ' from the stored CodeType.
        Assert.False(found.NoExpandable.Value)
        Assert.Equal(GACSkiTicketCodeStandard.EStandardEndValidity.ESEVIncrease, found.EndValidity)
        Assert.Equal(1.5, found.CreditRatio.Value)

        ticket.ACSkiPeriodGroup_SDInternalRef.Value = 7
        ticket.TicketId = 55
        Assert.True(ticket.Update(True))
        Dim read As New GACSkiTicket
        Assert.True(SD.GGSDC.FindTicket(301, read))
        Assert.Equal(GDeclaration.EGCodeType.EGCTStandard, read.GCodeType)
        Assert.Equal(55, read.TicketId)
        ' VBtoSQL renders the stored period group ref as the SQL literal 7.
        Assert.Equal("7", read.ACSkiPeriodGroup_SDInternalRef.VBtoSQL())
        ' GGSDC.FindTicket looks the ticket up by SDInternalRef, while read.FindTicket(101, 201)
        ' uses the other two keys given to Data.Ticket and lands on the same ref, 301.
        Assert.True(read.FindTicket(101, 201))
        Assert.Equal(301, read.SDInternalRef)

        Assert.True(ticket.Delete(True))
        ' Deleting the ticket also removes its standard code row, and each failed Find leaves its
        ' own message in LastError.
        Assert.False(found.Find(301))
        Assert.Equal("Standard code not found", LastError)
        Assert.False(SD.GGSDC.FindTicket(301, read))
        Assert.Equal("Ticket not found", LastError)
    End Sub

    <Fact>
    Public Sub TempoAndFreeTimeTicketsKeepTheirCodeRows()
        Dim tempo As GACSkiTicket = Data.Ticket(302, 101, 201, 1, GDeclaration.EGCodeType.EGCTHourNonConsumed)
        Dim tempoCode As New GACSkiTicketCodeTemposki
        Assert.True(tempoCode.Find(302))
        ' A null stored value reads back as 0.
        Assert.Equal("0", tempoCode.GHourValue.VBtoSQL())
        tempoCode.GHourValue.Value = 12.5
        Assert.True(tempoCode.Update(True))
        Dim tempoRead As New GACSkiTicketCodeTemposki
        Assert.True(tempoRead.Find(302))
        Assert.Equal(12.5, tempoRead.GHourValue.Value)
        ' GMinAmount was never set and also reads back as 0.
        Assert.Equal(0.0, tempoRead.GMinAmount.Value)

        Dim free As GACSkiTicket = Data.Ticket(303, 102, 202, 1, GDeclaration.EGCodeType.EGCTFreetimeCreation)
        Dim freeCode As New GACSkiTicketCodeFreetime
        Assert.True(freeCode.Find(303))
        ' Unlike the tempo hour value, a null SDPointCredit renders as the SQL literal NULL.
        Assert.Equal("NULL", freeCode.SDPointCredit.VBtoSQL())
        freeCode.SDPointCredit.Value = 40
        Assert.True(freeCode.Update(True))
        Assert.True(freeCode.Find(303))
        Assert.Equal("40", freeCode.SDPointCredit.VBtoSQL())

        ' DeleteAllCodeParameters removes the code rows but keeps ticket 303 itself, which the
        ' walk below still finds.
        Assert.True(free.DeleteAllCodeParameters(True))
        Assert.False(freeCode.Find(303))
        Assert.True(tempo.Delete(True))
        Assert.False(tempoRead.Find(302))

        Dim walk As New GACSkiTicket
        ' Ticket 302 was deleted, so 303 is the only ticket left: FindFirstTicket lands on it and
        ' FindNextTicket finds nothing after it.
        Assert.True(SD.GGSDC.FindFirstTicket(walk))
        Assert.Equal(303, walk.SDInternalRef)
        Assert.False(SD.GGSDC.FindNextTicket(walk))
    End Sub

    <Fact>
    Public Sub TicketAndCodeRowsNeedTheirKey()
        ' Each AddNew fails when its key is left unset and leaves a message naming that record
        ' type in LastError.
        Assert.False(New GACSkiTicket().AddNew(True))
        Assert.Equal("The ticket reference is mandatory", LastError)
        Assert.False(New GACSkiTicketCodeStandard().AddNew(True))
        Assert.Equal("The ticket of the standard code is mandatory", LastError)
        Assert.False(New GACSkiTicketCodeTemposki().AddNew(True))
        Assert.Equal("The ticket of the tempo code is mandatory", LastError)
        Assert.False(New GACSkiTicketCodeFreetime().AddNew(True))
        Assert.Equal("The ticket of the free time code is mandatory", LastError)
    End Sub

    <Fact>
    Public Sub SectionsAndPeriodGroups()
        Dim section As New GACSkiSection
        ' This AddNew fails because SDCode is not set yet.
        Assert.False(section.AddNew(True))
        section.SDCode = 4
        section.SDLabel.Value = "Glacier"
        Assert.True(section.AddNew(True))
        Dim found As New GACSkiSection
        Assert.True(found.Find(4))
        Assert.Equal("Glacier", found.SDLabel.Value)
        Assert.True(SD.GGSDC.DeleteAllSection(True))
        Assert.False(found.Find(4))
        Assert.Equal("Section not found", LastError)

        Dim group As New GACSkiPeriodGroup With {.SDInternalRef = 9, .SDDomainCode = 1}
        group.SDLabel.Value = "Holidays"
        Assert.True(group.AddNew(True))
        ' The label is read straight from the local table to show that AddNew wrote it.
        Assert.Equal("Holidays", Site.LocalValue("SELECT SDLabel FROM ACSkiPeriodGroup WHERE SDInternalRef = 9"))
    End Sub

    <Fact>
    Public Sub BarcodeLayouts()
        Dim layout As New GACSkiBarCode With {.GPaperSource = 2}
        Assert.False(layout.AddNew(True))
        ' The printer type is checked before the paper source: a paper source is set, yet the
        ' error names the printer type.
        Assert.Equal("The printer type of the barcode is mandatory", LastError)
        layout.GPrinterType = CType(3, EPrinterType)
        layout.GPaperSource = 0
        Assert.False(layout.AddNew(True))
        ' A paper source of 0 counts as missing.
        Assert.Equal("The paper source of the barcode is mandatory", LastError)
        layout.GPaperSource = 2
        layout.GXPos = 10
        Assert.True(layout.AddNew(True))
        layout.GXPos = 12
        Assert.True(layout.Update(True))
        ' The Any members are accepted as both printer type and paper source.
        Dim other As New GACSkiBarCode With {.GPrinterType = EPrinterType.EPTAny, .GPaperSource = EPaperSource.EPSAny}
        Assert.True(other.AddNew(True))

        Dim walk As New GACSkiBarCode
        Assert.True(SD.GGSDC.FindFirstBarCode(walk))
        Dim positions As New List(Of Short) From {walk.GXPos}
        ' The walk collects the GXPos of each layout; the updated 12, not the first 10, must be
        ' among them.
        While SD.GGSDC.FindNextBarCode(walk)
            positions.Add(walk.GXPos)
        End While
        Assert.Equal(2, positions.Count)
        Assert.Contains(12S, positions)
        Assert.True(other.Delete(True))
        ' With other already deleted, DeleteAllBarCode clears the remaining layout, leaving
        ' nothing for FindFirstBarCode.
        Assert.True(SD.GGSDC.DeleteAllBarCode(True))
        Assert.False(SD.GGSDC.FindFirstBarCode(walk))
    End Sub

    <Fact>
    Public Sub SupportedChipTypesPerCompany()
        Site.G7("INSERT INTO DefaultChipType VALUES (1)", "INSERT INTO DefaultChipType VALUES (8)")
        ' SKI has no rows of its own yet, so GetAll returns the DefaultChipType codes from G7, in
        ' the order 1 then 8.
        Assert.Equal(New EChipType() {CType(1, EChipType), CType(8, EChipType)}, GSupportedChipType.GetAll("SKI"))
        Assert.True(GSupportedChipType.SaveAll("SKI", {CType(5, EChipType), CType(6, EChipType)}, True))
        Assert.True(GSupportedChipType.SaveAll("BIKE", {CType(6, EChipType), CType(9, EChipType)}, True))
        ' Once SaveAll has stored a list for SKI, the Proxy reads back the saved codes, 5 and 6,
        ' instead of the defaults.
        Assert.Equal(New EChipType() {CType(5, EChipType), CType(6, EChipType)}, GSupportedChipType.Proxy.GetAll("SKI"))
        ' Codes are merged across companies without duplicates: 6 is saved for both SKI and BIKE
        ' but appears once, and the defaults 1 and 8 are absent; the result is sorted so that only
        ' the contents are compared.
        Assert.Equal(New Byte() {5, 6, 9}, GSupportedChipType.Proxy.GetAllForAllCompanies().OrderBy(Function(b) b).ToArray())
    End Sub

    <Fact>
    Public Sub ChipTypesOfTheDomainsACompanySells()
        Data.CustomerType(101, 1, "AD", 12, "Adult")
        Data.CustomerTypeLink(101, "ADULT")
        ' Only one of the two chip rows must come back for SKI, matching the domain of the
        ' customer type set up above.
        Site.Local("INSERT INTO ACSkiSupportedChipType VALUES (5, 'Mifare', 1)", "INSERT INTO ACSkiSupportedChipType VALUES (6, 'Legic', 2)")
        Dim chips As New GCollectionGChipTypes
        Assert.True(SD.GGSDC.FindChipTypeByCompany("SKI", chips))
        Assert.Equal("Mifare", chips.Single().ChipTypeLabel)
        ' The collection is 1-based: chips(1) is its only element.
        Assert.Equal(5, chips(1).ChipTypeCode)
        Site.G7("INSERT INTO Company VALUES ('BIKE', NULL)")
        ' BIKE exists in G7 but has no chip type linked to it, so the lookup fails with its own
        ' message.
        Assert.False(SD.GGSDC.FindChipTypeByCompany("BIKE", chips))
        Assert.Equal("No chip type found for the company", LastError)
    End Sub

End Class
