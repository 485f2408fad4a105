Imports Xunit

''' <summary>
''' The control data of a sold ticket: the customer type, validity, ticket and domains found from
''' the cash desk's ticket code and request.
''' </summary>
Public Class ControlDataTests
    Inherits SiteTests
    ''' <summary>
    ''' Every test starts from one G7 ticket, SKI usage 1, sold as customer type ADULT, unit DAY and
    ''' product type SKIPASS, and from option SCDCompany given to company SKI. Validity 201 is
    ''' linked to unit DAY with no product type, so each Linked customer type sells with validity
    ''' 201.
    ''' </summary>
    Public Sub New()
        MyBase.New({Data.G7Ticket("SKI", 1, "ADULT", "DAY", "SKIPASS"), Data.CompanyOption("SCDCompany")})
        Data.Validity(201, 1, "1D", 30, "One day")
        Data.ValidityLink(201, "DAY", 1)
    End Sub

    ''' <summary>Customer type ref (right code ref - 90) sold with validity 201 as ticket ref + 200, linked to G7 customer type ADULT.</summary>
    Private Sub Linked(ref As Integer, Optional domain As Short = 1, Optional contract As String = "", Optional priceGroup As String = "",
                       Optional moreInfo As String = "", Optional moreInfoValue As String = "")
        ' The right code is ref - 90, so Linked(101) gives customer type 101 with code C101 and
        ' right code 11, and ticket 301 joining it to validity 201 with an emitter domain equal to
        ' its domain.
        Data.CustomerType(ref, domain, "C" & ref, ref - 90, "Type " & ref)
        Data.Ticket(ref + 200, ref, 201, domain)
        ' Every link names product type SKIPASS, as the G7 ticket does, so links differ only by
        ' contract, price group and more info.
        Data.CustomerTypeLink(ref, "ADULT", "SKIPASS", contract, priceGroup, moreInfo, moreInfoValue)
    End Sub

    ''' <summary>The customer type ref found for a sale of SKI1, or 0 when none is.</summary>
    Private Function Found(Optional contract As String = "", Optional priceGroup As String = "", Optional moreInfo As String = "", Optional moreInfoValue As String = "") As Integer
        Dim request As New GDevice.GRequest
        request.CompanyCode.Value = "SKI"
        request.ContractCustomerCode.Value = contract
        request.PriceGroupCode.Value = priceGroup
        ' The more info code and value are added only when a code is given; filters not asked stay
        ' empty strings.
        If moreInfo <> "" Then request.AddMoreInfo("SKI", moreInfo, moreInfoValue)
        Dim answer As GFindControlDataSki370Answer = Nothing
        ' A False result is reported as 0, a ref that no Linked call uses.
        If Not SD.GGSDC.FindControlData(request, "SKI1", answer) Then Return 0
        ' Linked always pairs customer type ref with ticket ref + 200, so this checks that the
        ' ticket found belongs to the customer type found.
        Assert.Equal(answer.ACSkiCustomerType.SDInternalRef + 200, answer.ACSkiTicket.SDInternalRef)
        Return answer.ACSkiCustomerType.SDInternalRef
    End Function

    <Fact>
    Public Sub FiltersNarrowTheLinksToOne()
        ' 101 has no filter and each of 102 to 105 sets one, so each lookup below shows which link
        ' a given filter picks.
        Linked(101)
        Linked(102, contract:="B2B")
        Linked(103, priceGroup:="KIDS")
        Linked(104, moreInfo:="AGE", moreInfoValue:="5")
        Linked(105, moreInfo:="AGE")
        Assert.Equal(102, Found(contract:="B2B"))
        ' Contract OTHER matches no link, so the lookup goes on to price group KIDS and finds 103.
        Assert.Equal(103, Found(contract:="OTHER", priceGroup:="KIDS"))
        Assert.Equal(104, Found(moreInfo:="AGE", moreInfoValue:="5"))
        ' 104 matches only AGE 5, so AGE 7 falls to 105, whose empty value takes any AGE.
        Assert.Equal(105, Found(moreInfo:="AGE", moreInfoValue:="7"))
        Assert.Equal(101, Found())
    End Sub

    <Fact>
    Public Sub NoGenericLinkLeftMeansNoControlData()
        ' Without a link free of the filter asked, an unmatched value finds nothing even though
        ' other links exist.
        Linked(102, contract:="B2B")
        Linked(103, contract:="B2C")
        Assert.Equal(0, Found(contract:="OTHER"))
        Linked(104, priceGroup:="KIDS")
        Linked(105, priceGroup:="SENIOR")
        Assert.Equal(0, Found(priceGroup:="ADULT"))
        Linked(106, moreInfo:="AGE", moreInfoValue:="5")
        Linked(107, moreInfo:="SIZE", moreInfoValue:="5")
        ' 106 needs AGE 5 and 107 has another code, so AGE 7 matches neither.
        Assert.Equal(0, Found(moreInfo:="AGE", moreInfoValue:="7"))
    End Sub

    <Fact>
    Public Sub ProductTypeOnBothLinksIsPreferred()
        Linked(101)
        Data.Validity(202, 1, "2D", 31, "Two days")
        Data.ValidityLink(202, "DAY", 1, "SKIPASS")
        Data.Ticket(302, 101, 202, 1)
        ' Found is not used here because ticket 302 breaks its ref + 200 rule (101 + 201).
        Dim request As New GDevice.GRequest
        request.CompanyCode.Value = "SKI"
        Dim answer As GFindControlDataSki370Answer = Nothing
        Assert.True(SD.GGSDC.FindControlData(request, "SKI1", answer))
        ' Both validities sell unit DAY, but only 202's link also names SKIPASS, and that one is
        ' chosen.
        Assert.Equal(202, answer.ACSkiValidity.SDInternalRef)
        Assert.Equal(SD.GGSDC.CommonConfig.SD370ApplicationId, answer.ApplicationId)
    End Sub

    <Fact>
    Public Sub DomainWithoutCompanyTakesItsEmitterFromThePool()
        ' Customer type 103 and its ticket 303 use domain 3, which no company row covers yet.
        Linked(103, domain:=3)
        Dim answer As GFindControlDataSki370Answer = Nothing
        Dim company As New GBasic.GBString("SKI")
        ' Before the pool row exists, the lookup fails.
        Assert.False(SD.GGSDC.FindControlDataFromG7(company, New GBasic.GBString("SKI1"), Nothing, Nothing, Nothing, Nothing, answer))
        Dim pool As New GACSkiPool With {.SDDomainOrg = 3, .SDDomainEmit = 1}
        pool.CompanyCode.Value = "SKI"
        Assert.True(GACSkiPool.SaveAll({pool}, True))
        Assert.True(SD.GGSDC.FindControlDataFromG7(company, New GBasic.GBString("SKI1"), New GBasic.GBString(""), New GBasic.GBString(""),
                                                   New GBasic.GBString(""), New GBasic.GBString(""), answer))
        ' The answer keeps domain 3 for the ticket but takes emitter domain 1 from the pool.
        Assert.Equal(3S, answer.ACSkiDomainTicket.SDDomainCode)
        Assert.Equal(1S, answer.ACSkiDomainEmit.SDDomainCode)
        Assert.Equal(10, answer.EmitCompanyId)
        ' Nothing filters and an unlinked fifth value still succeed, while no company fails.
        Assert.True(SD.GGSDC.FindControlDataFromG7(company, New GBasic.GBString("SKI1"), Nothing, Nothing, New GBasic.GBString("PHOTO"), Nothing, answer))
        Assert.False(SD.GGSDC.FindControlDataFromG7(Nothing, New GBasic.GBString("SKI1"), Nothing, Nothing, Nothing, Nothing, answer))
    End Sub

    <Fact>
    Public Sub UnknownTicketOrControlOffGivesNoControlData()
        ' SKI1 is a known ticket with no link yet: the lookup runs and finds no row.
        Assert.True(SD.GGSDC.TestErrorFindControlData("SKI", "SKI1"))
        Assert.Equal(0, Found())
        Assert.False(SD.GGSDC.TestErrorFindControlData("SKI", "SKI2"))
        Linked(101)
        Assert.Equal(101, Found())
        ' Without the option SCDCompany, a new start turns control off.
        Site.G7("DELETE FROM CompanyOption")
        ' Clearing InitOk lets Init run again and reread the options, now without SCDCompany.
        GGlobal.InitOk = False
        Assert.True(SD.GGSDC.Init())
        Assert.Equal(0, Found())
        Assert.False(SD.GGSDC.TestErrorFindControlData("SKI", "SKI1"))
    End Sub

    <Fact>
    Public Sub Entry10GivesTheCodesToEncode()
        ' Both rows have left code 30 and differ in their third value. With right code 13,
        ' FindDatas returns False although a 13/30 row exists, so the row with 0 there is refused.
        Site.Local("INSERT INTO Entry10 VALUES (12, 30, 1, 112, 130)", "INSERT INTO Entry10 VALUES (13, 30, 0, 113, 130)")
        Dim ct As New GACSkiCustomerType With {.SDRightCode = 12}
        Dim v As New GACSkiValidity With {.SDLeftCode = 30}
        Dim entry As New GEntry10
        Assert.True(entry.FindDatas(ct, v))
        Assert.Equal(112, entry.encodeRightNumber)
        Assert.Equal(130, entry.encodeLeftNumber)
        ct.SDRightCode = 13
        Assert.False(entry.FindDatas(ct, v))
    End Sub

End Class
