Imports Xunit

''' <summary>
''' The links between the library's customer types and validities and the cash desk's tickets, the
''' decoding of a keycard's left and right codes and the reload rules.
''' </summary>
Public Class LinkTests
    Inherits SiteTests
    ''' <summary>
    ''' Every test in this class starts with cash-desk ticket SKI1, usage 1, for customer type
    ''' ADULT, validity DAY and product type SKIPASS.
    ''' </summary>
    Public Sub New()
        MyBase.New({Data.G7Ticket("SKI", 1, "ADULT", "DAY", "SKIPASS")})
    End Sub

    ''' <summary>Customer type 101 (right 12) and validity 201 (left 30) of domain 1, sold as ticket 301 and linked to G7 ticket SKI1.</summary>
    Private Sub LinkedTicket(Optional codeType As GDeclaration.EGCodeType = GDeclaration.EGCodeType.EGCTNone)
        Data.CustomerType(101, 1, "AD", 12, "Adult")
        Data.Validity(201, 1, "1D", 30, "One day")
        Data.Ticket(301, 101, 201, 1, codeType)
        Data.CustomerTypeLink(101, "ADULT", "SKIPASS")
        Data.ValidityLink(201, "DAY", 1)
    End Sub

    <Fact>
    Public Sub AddedLinksAreFoundUpdatedAndDeletedThroughTheSameObject()
        ' The link returned by the data helper is already stored, so it can be updated, found
        ' again by InternalRef and deleted through the same object.
        Dim ctLink As GACSkiCustomerTypeLink = Data.CustomerTypeLink(101, "ADULT", "SKIPASS")
        ctLink.GPriceGroup_Code.Value = "PG"
        Assert.True(ctLink.Update(True))
        Dim ctFound As New GACSkiCustomerTypeLink
        Assert.True(ctFound.Find(ctLink.InternalRef))
        Assert.Equal("PG", ctFound.GPriceGroup_Code.Value)
        Assert.Equal("SKIPASS", ctFound.GProductType_Code.Value)
        Dim walk As New GACSkiCustomerTypeLink
        ' Walking the links of domain 1 finds nothing while customer type 101 does not exist. It
        ' succeeds once that customer type is added to domain 1.
        Assert.False(SD.GGSDC.FindFirstCustomerTypeLink(1, walk))
        Data.CustomerType(101, 1, "AD", 12, "Adult")
        Assert.True(SD.GGSDC.FindFirstCustomerTypeLink(1, walk))
        Assert.Equal(ctLink.InternalRef, walk.InternalRef)
        Assert.False(SD.GGSDC.FindNextCustomerTypeLink(walk))
        Assert.True(ctLink.Delete(True))
        Assert.False(ctFound.Find(ctLink.InternalRef))
        ' A failed Find sets LastError.
        Assert.Equal("Customer type link not found", LastError)

        Dim vLink As GACSkiValidityLink = Data.ValidityLink(201, "DAY", 1)
        vLink.GUsage = 2
        Assert.True(vLink.Update(True))
        Dim vFound As New GACSkiValidityLink
        Assert.True(SD.GGSDC.FindValidityLink(vLink.InternalRef, vFound))
        Assert.Equal(2S, vFound.GUsage)
        Data.Validity(201, 1, "1D", 30, "One day")
        ' Validity 201 lies in domain 1, so its link exists for domain 1 but not for domain 2.
        Assert.True(SD.GGSDC.IsExistValidityLink(1, vFound))
        Assert.False(SD.GGSDC.IsExistValidityLink(2, vFound))
        Assert.True(vLink.Delete(True))
        Assert.False(vFound.Find(vLink.InternalRef))

        ' AddNew refuses a link with no customer type, or no validity, and sets the matching
        ' message.
        Assert.False(New GACSkiCustomerTypeLink().AddNew(True))
        Assert.Equal("The customer type of the link is mandatory", LastError)
        Assert.False(New GACSkiValidityLink().AddNew(True))
        Assert.Equal("The validity of the link is mandatory", LastError)
    End Sub

    <Fact>
    Public Sub G7LinkGivesTheCashDeskTicket()
        LinkedTicket()
        ' Customer type comes first, then validity; swapping them fails.
        Dim answer As GDeclaration.FindG7LinkAnswer = SD.GGSDC.FindG7Link(101, 201)
        Assert.True(answer.Success)
        Assert.Equal("SKI", answer.Tickets(0).Code)
        Assert.Equal(1S, answer.Tickets(0).Usage)
        Assert.False(SD.GGSDC.FindG7Link(201, 101).Success)

        Dim ticket As GData.GTicket = Nothing
        Dim usage As Short
        ' Access-control ticket 301 leads through its customer type and validity links to
        ' cash-desk ticket SKI and usage 1.
        Assert.True(SD.GGSDC.GetG7TicketFromACSkiTicket(New GBasic.GBString("SKI"), 301, ticket, usage))
        Assert.Equal("SKI", ticket.Code.Value)
        Assert.Equal("ADULT", ticket.CustomerType_Code.Value)
        Assert.Equal(1S, usage)

        Dim code As New GBasic.GBString
        ' Takes the validity first, then the customer type.
        Assert.True(SD.GGSDC.FindTicketFromSDRef(201, 101, code, usage))
        Assert.Equal("SKI", code.Value)
    End Sub

    <Fact>
    Public Sub G7LinkNeedsAProductTypeOnOneSideAndAnExistingTicket()
        ' Neither link names a product type, so no cash-desk ticket can be chosen.
        Data.CustomerTypeLink(101, "ADULT")
        Data.ValidityLink(201, "DAY", 1)
        Assert.False(SD.GGSDC.FindG7Link(101, 201).Success)
        ' The second validity link has a product type and usage 2, but no cash-desk ticket with
        ' usage 2 exists yet.
        Data.ValidityLink(201, "DAY", 2, "SKIPASS")
        Assert.False(SD.GGSDC.FindG7Link(101, 201).Success)
        ' After adding that ticket, only the usage-2 ticket is returned; the usage-1 link still
        ' has no product type on either side.
        Site.G7(Data.G7Ticket("SKI", 2, "ADULT", "DAY", "SKIPASS"))
        Dim answer As GDeclaration.FindG7LinkAnswer = SD.GGSDC.FindG7Link(101, 201)
        Assert.True(answer.Success)
        Assert.Equal(2S, answer.Tickets.Single().Usage)
    End Sub

    <Fact>
    Public Sub DecodeTicketNamesTheLinkedTicket()
        LinkedTicket()
        Dim code As String = Nothing, label As String = Nothing, company As String = Nothing, domain As String = Nothing
        ' Decodes company 10, left code 30 (the validity) and right code 12 (the customer type)
        ' into the linked cash-desk code and labels, each label followed by its number.
        Assert.True(SD.GGSDC.DecodeTicket(10, 30, 12, code, label, company, domain))
        Assert.Equal("SKI1", code)
        Assert.Equal("SKI1 (Adult One day)", label)
        Assert.Equal("Alpha (10)", company)
        Assert.Equal("Alpha (1)", domain)
        ' An unknown company or a left code matching no validity fails.
        Assert.False(SD.GGSDC.DecodeTicket(99, 30, 12, code))
        Assert.False(SD.GGSDC.DecodeTicket(10, 31, 12, code))
    End Sub

    <Fact>
    Public Sub DecodeTicketWithoutLinkUsesTheCodesAndSearchesParentDomains()
        Data.CustomerType(101, 1, "AD", 12, "Adult")
        Data.Validity(201, 1, "1D", 30, "One day")
        Data.Ticket(301, 101, 201, 1)
        Dim code As String = Nothing, label As String = Nothing, company As String = Nothing, domain As String = Nothing
        ' Domain 2 (company 20) has no such ticket; its parent domain 1 has.
        Assert.True(SD.GGSDC.DecodeTicket(20, 30, 12, code, label, company, domain))
        Assert.Equal("AD-1D", code)
        Assert.Equal("Adult One day", label)
        Assert.Equal("Beta (20)", company)
        Assert.Equal("Alpha (1)", domain)
        Assert.Equal("Adult One day", SD.GGSDC.FindLabelTicket(101, 201))
        ' An unknown validity gives an empty label, not Nothing.
        Assert.Equal("", SD.GGSDC.FindLabelTicket(101, 202))
    End Sub

    <Fact>
    Public Sub OccTicketsAreFoundByTheirIds()
        LinkedTicket()
        Dim ticket As New GACSkiTicket
        ' The ticket is found by customer type and validity, then given both OCC ids.
        Assert.True(ticket.FindTicket(101, 201))
        ticket.TicketId = 700
        ticket.DepotTicketId = 701
        Assert.True(ticket.Update(True))
        Dim ct As GACSkiCustomerType = Nothing, v As GACSkiValidity = Nothing, t As GACSkiTicket = Nothing, d As GACSkiDomain = Nothing
        ' The True flag looks up the depot id; with False, 701 is not matched, so the flag selects
        ' which id is compared.
        Assert.True(SD.GGSDC.FindOccTicket(701, True, ct, v, t, d))
        Assert.Equal(301, t.SDInternalRef)
        Assert.Equal("Adult", ct.SDLabel.Value)
        Assert.Equal("One day", v.SDLabel.Value)
        Assert.Equal("Alpha", d.SDLabel)
        Assert.False(SD.GGSDC.FindOccTicket(701, False, ct, v, t, d))
        ' 701 is in use. 700 belongs to ticket 301 itself, so it does not count when 301 is
        ' excluded. 702 is unused.
        Assert.True(SD.GGSDC.IsOccIdAlreadyInUse(701, 0))
        Assert.False(SD.GGSDC.IsOccIdAlreadyInUse(700, 301))
        Assert.False(SD.GGSDC.IsOccIdAlreadyInUse(702, 0))
    End Sub

    <Fact>
    Public Sub ReloadRulesOfStandardAndFreeTimeCodes()
        LinkedTicket(GDeclaration.EGCodeType.EGCTStandard)
        Dim ticket As New GACSkiTicket, ct As New GACSkiCustomerType, v As New GACSkiValidity
        Assert.True(ticket.FindTicket(101, 201))
        Assert.True(ct.Find(101))
        Assert.True(v.Find(201))
        Dim code As New GACSkiTicketCodeStandard
        Assert.True(code.Find(301))
        ' A standard code must be expandable.
        Assert.False(SD.GGSDC.IsReloadCompatible(ticket, v, ct, 1, 30, 12, False))
        Assert.True(SD.GGSDC.IsTicketReloadable(ticket))
        code.CodeType = GACSkiTicketCodeStandard.EStandardCodeType.ESCTExpand
        code.CheckCustomerCategory.Value = True
        code.NoExpandable.Value = True
        Assert.True(code.Update(True))
        Assert.True(SD.GGSDC.IsReloadCompatible(ticket, v, ct, 1, 30, 12, False))
        ' With CheckCustomerCategory set, a right code that differs from the customer type's code
        ' is refused.
        Assert.False(SD.GGSDC.IsReloadCompatible(ticket, v, ct, 1, 30, 13, False))
        Assert.False(SD.GGSDC.IsReloadCompatible(ticket, v, ct, 1, 30, 12, True))
        ' A different emitter is refused for this validity.
        Assert.False(SD.GGSDC.IsReloadCompatible(ticket, v, ct, 2, 30, 12, False))
        ' Setting NoExpandable makes the ticket non-reloadable, even though it stays
        ' reload-compatible with matching codes.
        Assert.False(SD.GGSDC.IsTicketReloadable(ticket))
        ' Another emitter is accepted for a multi-credit validity.
        v.SDLawControl = GDeclaration.ELawControl.ELCMultiCredit
        ' Under multi-credit, a different emitter and a different left code are both accepted.
        Assert.True(SD.GGSDC.IsReloadCompatible(ticket, v, ct, 2, 31, 12, False))

        ticket.GCodeType = GDeclaration.EGCodeType.EGCTFreeTime
        ' A free-time code is compatible even with zero codes and the final flag set, yet the
        ' ticket is not reloadable.
        Assert.True(SD.GGSDC.IsReloadCompatible(ticket, v, ct, 1, 0, 0, True))
        Assert.False(SD.GGSDC.IsTicketReloadable(ticket))
        ticket.GCodeType = GDeclaration.EGCodeType.EGCTFreetimeCreation
        ' Free-time creation is the reverse: reloadable, but not compatible with these codes.
        Assert.False(SD.GGSDC.IsReloadCompatible(ticket, v, ct, 1, 30, 12, False))
        Assert.True(SD.GGSDC.IsTicketReloadable(ticket))
    End Sub

End Class
