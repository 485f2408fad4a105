Imports Xunit

''' <summary>
''' The library's own master data: companies, domains, pools, customer types and validities, and their
''' deletion with their links.
''' </summary>
Public Class MasterDataTests
    Inherits SiteTests
    Public Sub New()
        MyBase.New({})
    End Sub

    ''' <summary>
    ''' Checks the company record's full cycle. AddNew refuses a company whose G7 code is missing
    ''' and leaves the reason in the error that LastError reads. Update writes changed fields back.
    ''' Find looks the company up by its G7 code string. After Delete, that lookup fails.
    ''' </summary>
    <Fact>
    Public Sub CompanyRoundTrip()
        Dim company As New GACSkiCompany With {.SDCompanyCode = 10}
        ' SDCompanyCode 10 is set but GCompanyCode is still empty, so AddNew must fail before
        ' anything is stored.
        Assert.False(company.AddNew(True))
        Assert.Equal("The G7 company code is mandatory", LastError)
        company.GCompanyCode.Value = "SKI"
        ' DAZServer is not needed for AddNew to pass; it is set here so the read-back further down
        ' can prove the field is stored.
        company.DAZServer.Value = "daz"
        Assert.True(company.AddNew(True))
        company.WebServerName.Value = "web"
        ' The company code changes from 10 to 11 in the Update, yet Find by "SKI" still returns
        ' the row with 11, so the record stays keyed by the G7 code.
        company.SDCompanyCode = 11
        Assert.True(company.Update(True))
        ' A fresh instance is used, so the asserted values can only come from storage and not from
        ' the object that was saved.
        Dim found As New GACSkiCompany
        Assert.True(found.Find(New GBasic.GBString("SKI")))
        Assert.Equal(11, found.SDCompanyCode)
        Assert.Equal("web", found.WebServerName.Value)
        Assert.Equal("daz", found.DAZServer.Value)
        Assert.True(found.Delete(True))
        Assert.False(found.Find(New GBasic.GBString("SKI")))
    End Sub

    ''' <summary>
    ''' Works on the three domains and the one link that every Site writes to the working database.
    ''' </summary>
    <Fact>
    Public Sub DomainsAreFoundByCodeAndCompany()
        Dim domain As New GACSkiDomain
        ' Find keys on the domain code: code 2 is the row (2, 20, 'Beta', NULL, 1), so the label
        ' is Beta and the usage domain is 1.
        Assert.True(domain.Find(2))
        Assert.Equal("Beta", domain.SDLabel)
        Assert.Equal(1, domain.UsageDomain)
        ' FindByCompanyID matches the second column: company 10 gives domain 1, whose RegionId is
        ' 7.
        Assert.True(domain.FindByCompanyID(10))
        Assert.Equal(1, domain.SDDomainCode)
        Assert.Equal(7, domain.RegionId)
        ' For an unknown code, GetDomainByCode returns Nothing instead of a record, and it puts
        ' the requested code, as text, in Error.Info.
        Assert.Null(GACSkiDomain.GetDomainByCode(9))
        Assert.Equal("Domain not found", LastError)
        Assert.Equal("9", SD.GGSDC.Error.Info)
        Assert.False(domain.FindByCompanyID(99))
        ' The site link row (1, 2) works in one direction only: 1 reaches 2, but 2 does not reach
        ' 1.
        Assert.True(GACSkiDomain.CheckDomainsLink(1, 2))
        Assert.False(GACSkiDomain.CheckDomainsLink(2, 1))
    End Sub

    <Fact>
    Public Sub PoolsMapOriginToEmittingDomains()
        ' SKI's pools: origins 1 and 2 both emit on domain 3, and origin 3 emits on domain 1.
        Dim pools() As GACSkiPool = {Pool("SKI", 1, 3), Pool("SKI", 2, 3), Pool("SKI", 3, 1)}
        Assert.True(GACSkiPool.SaveAll(pools, True))
        ' GetEmitDomain(origin, company) returns the emitter of the matching pool; a company with
        ' no pools gets -1.
        Assert.Equal(3S, GACSkiPool.GetEmitDomain(2, "SKI"))
        Assert.Equal(-1S, GACSkiPool.GetEmitDomain(2, "OTHER"))
        ' Domain 3 is the emitter of two pools but is listed only once, and it comes before 1.
        Assert.Equal(New Short() {3, 1}, GACSkiPool.GetAllEmitDomain("SKI"))
        ' GetallOrgDomain is the reverse lookup: it collects every origin whose pool emits on
        ' domain 3, here 1 and 2.
        Assert.Equal(New Short() {1, 2}, GACSkiPool.GetallOrgDomain(3, "SKI"))
        ' MultiActivity is true for these three pools, and it turns false once SKI is left with
        ' the single pool 1 to 3.
        Assert.True(GACSkiPool.MultiActivity("SKI"))
        Assert.Equal("SKI", GACSkiPool.GetFlexibleCompanyCode(1).Value)
        Dim companies() As Short = Nothing
        ' FindCompanySD fills the ByRef array with the same emitting domains, in the same order,
        ' as GetAllEmitDomain.
        Assert.True(SD.GGSDC.FindCompanySD(New GBasic.GBString("SKI"), companies))
        Assert.Equal(New Short() {3, 1}, companies)

        Dim found As New GACSkiPool
        ' The pool is found by company and origin domain: origin 3 gives emitter 1.
        Assert.True(found.Find(New GBasic.GBString("SKI"), 3))
        Assert.Equal(1S, found.SDDomainEmit)
        Assert.True(found.Delete(True))
        Assert.True(GACSkiPool.SaveAll({Pool("SKI", 1, 3)}, True))
        Assert.False(GACSkiPool.MultiActivity("SKI"))
        ' Saving a pool of another company does not bring MultiActivity back for SKI.
        Assert.True(GACSkiPool.SaveAll({Pool("BIKE", 1, 2)}, True))
        Assert.False(GACSkiPool.MultiActivity("SKI"))
        Assert.False(SD.GGSDC.FindCompanySD(New GBasic.GBString("OTHER"), companies))
    End Sub

    ''' <summary>
    ''' Builds an unsaved pool; the company code is set through its GBString Value, because
    ''' CompanyCode is not a plain field.
    ''' </summary>
    Private Shared Function Pool(company As String, origin As Short, emitter As Short) As GACSkiPool
        Dim p As New GACSkiPool With {.SDDomainOrg = origin, .SDDomainEmit = emitter}
        p.CompanyCode.Value = company
        Return p
    End Function

    <Fact>
    Public Sub CustomerTypeRoundTripAndChecks()
        ' The returned object is later found by reference 101, by domain 1 with right code 12, and
        ' by the label "Adult", which shows what these arguments fill.
        Dim ct As GACSkiCustomerType = Data.CustomerType(101, 1, "AD", 12, "Adult")
        ct.UserType = 4
        ct.SDLabel.Value = "Adults"
        ' Update stores the changed UserType and label on the existing reference 101.
        Assert.True(ct.Update(True))
        Dim found As New GACSkiCustomerType
        Assert.True(found.Find(101))
        Assert.Equal("Adults", found.SDLabel.Value)
        Assert.Equal(4, found.UserType)
        ' FindByRightCode takes a domain and a right code. On a miss, Error.Info holds "domain -
        ' right code", for example "2 - 12".
        Assert.True(found.FindByRightCode(1, 12))
        Assert.False(found.FindByRightCode(2, 12))
        Assert.Equal("2 - 12", SD.GGSDC.Error.Info)
        Assert.True(found.FindByRightCodeWithoutDomain(12))
        ' A second type in domain 2 now shares right code 12, and the lookup without a domain no
        ' longer succeeds.
        Data.CustomerType(102, 2, "AD", 12, "Adult")
        Assert.False(found.FindByRightCodeWithoutDomain(12))

        Dim walk As New GACSkiCustomerType
        ' The walk is limited to one domain. Domain 2 holds only type 102, so FindNext fails at
        ' once. Domain 3 holds none, so FindFirst fails and sets "No customer type found".
        Assert.True(SD.GGSDC.FindFirstCustomerType(2, walk))
        Assert.Equal(102, walk.SDInternalRef)
        Assert.False(SD.GGSDC.FindNextCustomerType(walk))
        Assert.False(SD.GGSDC.FindFirstCustomerType(3, walk))
        Assert.Equal("No customer type found", LastError)

        ' The original object deletes the record; a later Find fails and sets "Customer type not
        ' found".
        Assert.True(ct.Delete(True))
        Assert.False(found.Find(101))
        Assert.Equal("Customer type not found", LastError)

        ' The checks run in this order: reference first, then domain (0 counts as missing), then
        ' right code. Update also rejects a right code of 256, so the right code must fit in 0 to
        ' 255.
        Dim bad As New GACSkiCustomerType With {.SDDomainCode = 1}
        Assert.False(bad.AddNew(True))
        Assert.Equal("The customer type reference is mandatory", LastError)
        bad.SDInternalRef = 103
        bad.SDDomainCode = 0
        Assert.False(bad.AddNew(True))
        Assert.Equal("The customer type domain is mandatory", LastError)
        bad.SDDomainCode = 1
        bad.SDRightCode = 256
        Assert.False(bad.Update(True))
        Assert.Equal("Customer type right code above 255", LastError)
    End Sub

    <Fact>
    Public Sub ValidityRoundTripAndChecks()
        ' The arguments line up with what the test reads back: reference 201, domain 3, left code
        ' 30.
        Dim v As GACSkiValidity = Data.Validity(201, 3, "1D", 30, "One day")
        v.SDDeposit = GDeclaration.ESDDeposit.ESDDPermit
        ' The two hour-period flags are combined with Or and read back as the integer 6.
        v.SDHourPeriod = GDeclaration.ESDHourPeriod.ESDHPMorning Or GDeclaration.ESDHourPeriod.ESDHPAfternoon
        Assert.True(v.Update(True))
        Dim found As New GACSkiValidity
        Assert.True(found.Find(201))
        Assert.True(found.IsDeposit)
        Assert.Equal(6, CInt(found.SDHourPeriod))
        ' FindByLeftCode mirrors FindByRightCode: it takes a domain and a left code, and on a miss
        ' it writes "domain - code" into Error.Info.
        Assert.True(found.FindByLeftCode(3, 30))
        Assert.False(found.FindByLeftCode(1, 30))
        Assert.Equal("1 - 30", SD.GGSDC.Error.Info)
        ' Without a domain, only the domains of no company (SDCompanyID 0) are searched.
        Assert.True(found.FindByLeftCodeWithoutDomain(30))
        ' This validity sits in domain 1, which belongs to company 10, so the search without a
        ' domain misses left code 31.
        Data.Validity(202, 1, "1D", 31, "One day", GDeclaration.ELawControl.ELCPointCredit)
        Assert.False(found.FindByLeftCodeWithoutDomain(31))

        Dim walk As New GACSkiValidity
        ' Filtering by law control yields only 202. The unfiltered walk finds both validities, and
        ' a first walk with 2 as its second argument finds none.
        Assert.True(SD.GGSDC.FindFirstValidity(walk, SDLawControl:=GDeclaration.ELawControl.ELCPointCredit))
        Assert.Equal(202, walk.SDInternalRef)
        Assert.False(SD.GGSDC.FindNextValidity(walk))
        Assert.True(SD.GGSDC.FindFirstValidity(walk))
        Assert.True(SD.GGSDC.FindNextValidity(walk))
        Assert.False(SD.GGSDC.FindFirstValidity(walk, 2))

        Dim bad As New GACSkiValidity With {.SDDomainCode = 1}
        ' The checks run in the same order as for customer types, but here the left-code limit of
        ' 255 is checked by AddNew.
        Assert.False(bad.AddNew(True))
        Assert.Equal("The validity reference is mandatory", LastError)
        bad.SDInternalRef = 203
        bad.SDDomainCode = 0
        Assert.False(bad.AddNew(True))
        Assert.Equal("The validity domain is mandatory", LastError)
        bad.SDDomainCode = 1
        bad.SDLeftCode = 256
        Assert.False(bad.AddNew(True))
        Assert.Equal("Validity left code above 255", LastError)
    End Sub

    ''' <summary>
    ''' Each DeleteWithLink removes a record together with its dependent rows: the customer type
    ''' link, the validity link, and the time credit that names validity 201.
    ''' </summary>
    <Fact>
    Public Sub DeleteWithLinkRemovesTheLinks()
        Dim ct As GACSkiCustomerType = Data.CustomerType(101, 1, "AD", 12, "Adult")
        Dim v As GACSkiValidity = Data.Validity(201, 1, "1D", 30, "One day")
        Data.CustomerTypeLink(101, "ADULT")
        Data.ValidityLink(201, "DAY", 1)
        ' The time credit points only at validity 201, so only the validity's DeleteWithLink can
        ' account for its removal.
        Dim timeCredit As New GACSkiTimeCredit With {.ACSkiValidity_SDInternalRef = 201}
        Assert.True(timeCredit.AddNew(True))
        Dim ctLinks As New GCollectionGACSkiCustomerTypeLink
        Assert.True(ct.GetAllCustomerTypeLink(ctLinks))
        Assert.Equal(1, ctLinks.Count)
        Assert.True(ct.DeleteWithLink(True))
        Assert.True(v.DeleteWithLink(True))
        ' The count is read straight from the working database, not through the library. SQLite's
        ' COUNT gives a 64-bit value, hence 0L.
        Assert.Equal(0L, CLng(Site.LocalValue("SELECT COUNT(*) FROM ACSkiCustomerTypeLink")))
        Assert.Equal(0L, CLng(Site.LocalValue("SELECT COUNT(*) FROM ACSkiValidityLink")))
        Assert.Equal(0L, CLng(Site.LocalValue("SELECT COUNT(*) FROM ACSkiTimeCredit")))
        Assert.False(New GACSkiValidity().Find(201))
    End Sub

End Class
