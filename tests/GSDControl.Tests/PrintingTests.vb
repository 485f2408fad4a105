Imports GDevice
Imports GDevice.GDeclaration
Imports Xunit

''' <summary>
''' Data printed on tickets: barcode positions, the NL300/NL500 barcodes, the SD550 activation code,
''' the web ride history request and the permission serial number.
''' </summary>
Public Class PrintingTests
    Inherits SiteTests
    ''' <summary>
    ''' G7 gets printer P1 of type 3 and the company option that UseOcc reads. The working database
    ''' gets company SKI with the web server name that the ride history request is built from.
    ''' </summary>
    Public Sub New()
        MyBase.New({"INSERT INTO Printer VALUES ('P1', 3)", Data.CompanyOption("SCDOcc")},
                   "INSERT INTO ACSkiCompany (SDCompanyCode, GCompanyCode, WebServerName) VALUES (10, 'SKI', 'web.example')")
    End Sub

    ''' <summary>
    ''' Stores one barcode layout for a printer type and paper source, with only an X position; the
    ''' AddNew must succeed.
    ''' </summary>
    Private Shared Sub AddLayout(printerType As Integer, paperSource As Integer, x As Short)
        Dim layout As New GSDControl.GACSkiBarCode With {.GPrinterType = CType(printerType, EPrinterType), .GPaperSource = paperSource, .GXPos = x}
        Assert.True(layout.AddNew(True))
    End Sub

    ''' <summary>
    ''' SDBCPosition takes the most specific layout. With only the any-printer, any-paper layout it
    ''' gives 30. Adding one for type 3 with any paper gives 20. Adding type 3 with paper 2 gives
    ''' 10.
    ''' </summary>
    <Fact>
    Public Sub BarcodePositionFallsBackToAnyPaperThenAnyPrinter()
        ' P1 is resolved to printer type 3 through the Printer row, so the type-3 layouts apply to
        ' it.
        Dim request As New GRequest With {.LocalPrinterCode = "P1", .PaperSource = CType(2, EPaperSource)}
        Dim field As New GRField
        Assert.False(GGSDControl.SDBCPosition(request, field))
        AddLayout(EPrinterType.EPTAny, EPaperSource.EPSAny, 30)
        Assert.True(GGSDControl.SDBCPosition(request, field))
        Assert.Equal(30S, field.XPos)
        AddLayout(3, EPaperSource.EPSAny, 20)
        Assert.True(GGSDControl.SDBCPosition(request, field))
        Assert.Equal(20S, field.XPos)
        AddLayout(3, 2, 10)
        Assert.True(GGSDControl.SDBCPosition(request, field))
        Assert.Equal(10S, field.XPos)
        Assert.Equal(2S, field.YDim)
        request.LocalPrinterCode = "P2"
        ' P2 has no Printer row, so even the any-printer layout is not used and the call fails.
        Assert.False(GGSDControl.SDBCPosition(request, field))
    End Sub

    <Fact>
    Public Sub TechnoTourBarcodes()
        ' Reference rows for the cash desk, the season, ticket AB1D under company '*', and
        ' validity 1D. FindData depends on them.
        Site.Local("INSERT INTO TechnoCompanyCashDesk VALUES ('SKI', 'CD1', 315, 3)",
                   "INSERT INTO TechnoSeason VALUES ('SKI', '2025-12-01', '2025-12-01')",
                   "INSERT INTO TechnoTicket VALUES ('*', 'AB1D', 2, 120, 4)",
                   "INSERT INTO TechnoValidity VALUES ('1D', 7)")
        Dim request As New GRequest With {.GetControlNumber = 123456}
        request.CompanyCode.Value = "SKI"
        request.CashDeskCode.Value = "CD1"
        ' Only AB1D of this comma list has a TechnoTicket row.
        request.TicketCode.Value = "AB1D,XY"
        request.StartValidityDate.Value = #12/10/2025#
        Dim nl300 As New GRField, nl500 As New GRField
        ' Without a TechnoPosition row each barcode takes its default place.
        Dim technoTour As New GTechnoTourData
        Assert.True(technoTour.FindData(request, nl300, nl500))
        ' The expected strings are compared exactly, as whole values.
        Assert.Equal("15342456@0760107", nl300.Info)
        Assert.Equal(8, nl300.Format)
        Assert.Equal(95S, nl300.XPos)
        Assert.Equal("155362345621204104", nl500.Info)
        Assert.Equal(10, nl500.Format)
        Assert.Equal(1S, nl500.WritingDirection)

        ' Once TechnoPosition rows exist they replace the default places, for example NL300 at X
        ' 11 and NL500 written in direction 4.
        Site.Local("INSERT INTO TechnoPosition VALUES ('NL300', 11, 12, 2, 3, 1)", "INSERT INTO TechnoPosition VALUES ('NL500', 21, 22, 2, 3, 4)")
        nl300 = New GRField : nl500 = New GRField
        Assert.True(technoTour.FindData(request, nl300, nl500))
        Assert.Equal(11S, nl300.XPos)
        Assert.Equal(4S, nl500.WritingDirection)
        ' With TechnoHHH set to 0, FindData still succeeds but leaves the NL500 text empty.
        Site.Local("UPDATE TechnoTicket SET TechnoHHH = 0")
        nl500 = New GRField
        Assert.True(technoTour.FindData(request, nl300, nl500))
        Assert.Equal("", nl500.Info)
        ' CD2 has no TechnoCompanyCashDesk row, so FindData fails.
        request.CashDeskCode.Value = "CD2"
        Assert.False(technoTour.FindData(request, nl300, nl500))
    End Sub

    <Fact>
    Public Sub SD550ActivationCode()
        Site.Local("INSERT INTO SD550_Company VALUES ('SKI', 'KEY-1')")
        Dim code As String = ""
        Assert.True(SD.GGSDC.FindSD550CompanyCode(New GBasic.GBString("*"), code))
        Assert.Equal("KEY-1", code)
        Site.Local("INSERT INTO SD550_Company VALUES ('BIKE', 'KEY-2')")
        Assert.False(SD.GGSDC.FindSD550CompanyCode(New GBasic.GBString("*"), code))
        Assert.True(SD.GGSDC.FindSD550CompanyCode(New GBasic.GBString("BIKE"), code))
        Assert.Equal("KEY-2", code)
    End Sub

    <Fact>
    Public Sub WebRideHistoryRequest()
        ' The host comes from SKI's WebServerName in the working database. StartDate is not given,
        ' so no startdate parameter appears. StartsWith lets the URL carry anything after the
        ' token.
        Dim url As String = SD.GGSDC.MakeReqWebRideHistory("5-ABC", CashdeskNum:="4", EndDate:="2026-01-31")
        Assert.StartsWith("http://web.example/OnlineFX/kartenverfolgung.asp?DS=5-ABC&lsnr=*&kanr=4&enddate=2026-01-31&token=0", url)
        Assert.DoesNotContain("startdate", url)
    End Sub

    <Fact>
    Public Sub PermissionSerialNumber()
        Assert.True(SD.GGSDC.UseOcc)
        ' The first part of the serial becomes the second argument's text before its dash,
        ' followed by the three underscore-separated parts with leading zeros dropped (007 becomes
        ' 7).
        Assert.Equal("12-5-7-123", SD.GGSDC.MakePSNR("5_007_123", "12-9"))
        ' Once RegionId is set to 5, the same input loses the leading "12".
        SD.GGSDC.CommonConfig.RegionId = 5
        Assert.Equal("5-7-123", SD.GGSDC.MakePSNR("5_007_123", "12-9"))
        ' Fewer than three underscore parts, or a second argument with no dash, gives an empty
        ' string.
        Assert.Equal("", SD.GGSDC.MakePSNR("5_007", "12-9"))
        Assert.Equal("", SD.GGSDC.MakePSNR("5_007_123", "12"))
        ' Deleting the company option turns UseOcc off without a restart, and the result reverts
        ' to "12-5-7-123" although RegionId is still 5.
        Site.G7("DELETE FROM CompanyOption")
        Assert.False(SD.GGSDC.UseOcc)
        Assert.Equal("12-5-7-123", SD.GGSDC.MakePSNR("5_007_123", "12-9"))
    End Sub

End Class
