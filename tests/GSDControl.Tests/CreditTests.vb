Imports Xunit

''' <summary>
''' The credit of each law control, kept per validity: stored, read back, updated and checked.
''' </summary>
Public Class CreditTests
    Inherits SiteTests
    Public Sub New()
        ' No master data is added, so each credit is saved against validity ref 201 alone; 202
        ' serves as a ref with no credit.
        MyBase.New({})
    End Sub

    <Fact>
    Public Sub TimeCredit()
        Dim credit As New GACSkiTimeCredit With {.SDRefUnit = GDeclaration.ESDRefUnit.ESDRUDay, .SDNumberOfUnit = 3}
        ' SDRefUnit and SDNumberOfUnit are set, but no validity ref is, so AddNew refuses and
        ' leaves the message in LastError.
        Assert.False(credit.AddNew(True))
        Assert.Equal("The validity of the time credit is mandatory", LastError)
        credit.ACSkiValidity_SDInternalRef = 201
        credit.GDailyInvoicingRate.Value = 0.25
        Assert.True(credit.AddNew(True))
        ' Update rewrites the row saved above, since the find below reads 4, not 3.
        credit.SDNumberOfUnit = 4
        Assert.True(credit.Update(True))
        Dim found As New GACSkiTimeCredit
        ' SD.GGSDC.FindTimeCredit and the credit's own Find both read by validity ref.
        Assert.True(SD.GGSDC.FindTimeCredit(201, found))
        Assert.Equal(GDeclaration.ESDRefUnit.ESDRUDay, found.SDRefUnit)
        Assert.Equal(4, found.SDNumberOfUnit)
        Assert.Equal(0.25, found.GDailyInvoicingRate.Value)
        ' A failed Find returns False and sets a message naming the credit kind; each credit test
        ' checks this.
        Assert.False(found.Find(202))
        Assert.Equal("Time credit not found", LastError)
    End Sub

    <Fact>
    Public Sub NoConsecutiveTimeCredit()
        Dim credit As New GACSkiNoConsTimeCredit With {.SDNumberOfUnit = 2, .SDTotalNumberOfUnit = 5, .SDHourByDay = 4,
            .SDEndValidity = GDeclaration.ESDEndValidity.ESDEVOneYear}
        ' Without a validity ref, AddNew also refuses this credit.
        Assert.False(credit.AddNew(True))
        credit.ACSkiValidity_SDInternalRef = 201
        Assert.True(credit.AddNew(True))
        credit.SDTotalNumberOfUnit = 6
        Assert.True(credit.Update(True))
        Dim found As New GACSkiNoConsTimeCredit
        Assert.True(found.Find(201))
        Assert.Equal(6, found.SDTotalNumberOfUnit)
        Assert.Equal(4S, found.SDHourByDay)
        Assert.Equal(GDeclaration.ESDEndValidity.ESDEVOneYear, found.SDEndValidity)
        ' The daily invoicing rate was never set, and it reads back as 1.0.
        Assert.Equal(1.0, found.GDailyInvoicingRate.Value)
        Assert.False(found.Find(202))
        Assert.Equal("Non-consecutive time credit not found", LastError)
    End Sub

    <Fact>
    Public Sub PointCredit()
        Dim credit As New GACSkiPointCredit With {.ACSkiValidity_SDInternalRef = 201, .SDNumberOfPoint = 100}
        Assert.True(credit.AddNew(True))
        credit.SDNumberOfPoint = 120
        Assert.True(credit.Update(True))
        Dim found As New GACSkiPointCredit
        Assert.True(found.Find(201))
        Assert.Equal(120, found.SDNumberOfPoint)
        ' A credit with no validity ref is refused, as with the other kinds.
        Assert.False(New GACSkiPointCredit().AddNew(True))
        Assert.False(found.Find(202))
        Assert.Equal("Point credit not found", LastError)
    End Sub

    <Fact>
    Public Sub HourCredit()
        Dim credit As New GACSkiHourCredit With {.SDNumberOfHour = 8}
        Assert.False(credit.AddNew(True))
        Assert.Equal("The validity of the hour credit is mandatory", LastError)
        credit.ACSkiValidity_SDInternalRef = 201
        Assert.True(credit.AddNew(True))
        credit.SDNumberOfHour = 10
        Assert.True(credit.Update(True))
        Dim found As New GACSkiHourCredit
        Assert.True(SD.GGSDC.FindHourCredit(201, found))
        Assert.Equal(10, found.SDNumberOfHour)
        Assert.False(found.Find(202))
        Assert.Equal("Hour credit not found", LastError)
    End Sub

    <Fact>
    Public Sub SectionCredit()
        Dim credit As New GACSkiSectionCredit With {.ACSkiValidity_SDInternalRef = 201, .SDUntilValidity = GDeclaration.ESDUntilValidity.ESDUVYearsSinceToday}
        ' Indexed setters and the numbered properties share slots: SDSection(1) reads back as
        ' SDSection1.
        credit.SDSection(1) = 11
        credit.SDNumSection(1) = 3
        credit.SDSection(7) = 17
        Assert.True(credit.AddNew(True))
        ' Only slot 7's count changes on Update; slot 1 keeps 3 and slot 7 keeps section 17.
        credit.SDNumSection(7) = 2
        Assert.True(credit.Update(True))
        Dim found As New GACSkiSectionCredit
        Assert.True(found.Find(201))
        Assert.Equal(11S, found.SDSection1)
        Assert.Equal(3, found.SDNumSection1)
        Assert.Equal(17S, found.SDSection(7))
        Assert.Equal(2, found.SDNumSection7)
        Assert.Equal(GDeclaration.ESDUntilValidity.ESDUVYearsSinceToday, found.SDUntilValidity)
        Assert.False(New GACSkiSectionCredit().AddNew(True))
        Assert.False(found.Find(202))
        Assert.Equal("Section credit not found", LastError)
    End Sub

    <Fact>
    Public Sub MultiCredit()
        Dim credit As New GACSkiMultiCredit With {.ACSkiValidity_SDInternalRef = 201, .SDNumZoneExtension = 2}
        ' SDLen(1) and SDPool(2) are read back below through SDLen1 and SDPool2.
        credit.SDLen(1) = 5
        credit.SDPool(2) = 3
        credit.SDDays(1) = 4
        credit.SDDays(5) = 6
        ' Only slot 5 gets an initial count; slot 1 is left unset.
        credit.SDInitDays(5) = 7
        credit.GDailyInvoicingRate.Value = 0.5
        Assert.True(credit.AddNew(True))
        ' Slot 1 drops from 4 to 2, so InitialDays(1) below gives 2, not the 4 saved first.
        credit.SDDays(1) = 2
        Assert.True(credit.Update(True))
        Dim found As New GACSkiMultiCredit
        Assert.True(SD.GGSDC.FindMultiCredit(201, found))
        Assert.Equal(5, found.SDLen1)
        Assert.Equal(3, found.SDPool2)
        Assert.Equal(2, found.SDDays(1))
        ' An unset initial count (negative) gives the current days; a stored one is used as it is.
        Assert.Equal(2, found.InitialDays(1))
        Assert.Equal(7, found.InitialDays(5))
        Assert.Equal(0.5, found.GDailyInvoicingRate.Value)
        ' A fresh multi credit with no validity ref is refused.
        Assert.False(New GACSkiMultiCredit().AddNew(True))
        Assert.False(found.Find(202))
        Assert.Equal("Multi credit not found", LastError)
    End Sub

    <Fact>
    Public Sub FreeTimeCredit()
        ' The insurance credit goes from 20 to 30 through Update, and the insurance choice is kept
        ' unchanged.
        Dim credit As New GACSkiFreetimeCredit With {.SDInsuranceCredit = 20, .SDWithInsurance = GDeclaration.ESDInsurance.ESDIWith}
        Assert.False(credit.AddNew(True))
        Assert.Equal("The validity of the free time credit is mandatory", LastError)
        credit.ACSkiValidity_SDInternalRef = 201
        Assert.True(credit.AddNew(True))
        credit.SDInsuranceCredit = 30
        Assert.True(credit.Update(True))
        Dim found As New GACSkiFreetimeCredit
        Assert.True(SD.GGSDC.FindFreeTimeCredit(201, found))
        Assert.Equal(30, found.SDInsuranceCredit)
        Assert.Equal(GDeclaration.ESDInsurance.ESDIWith, found.SDWithInsurance)
        Assert.False(found.Find(202))
        Assert.Equal("Free time credit not found", LastError)
    End Sub

End Class
