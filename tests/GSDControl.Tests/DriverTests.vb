Imports GDevice.GDeclaration
Imports GKDLibCS
Imports Xunit
Imports AC = GSDControl.GAccessControl

''' <summary>
''' The gate-system driver Init loads from the company options, and the shared helpers of
''' GAccessControl that go through it.
''' </summary>
Public Class DriverTests

    ''' <summary>A started site of company SKI allowed these options.</summary>
    Private Shared Function Started(ParamArray options() As String) As GSDGlobal
        ' Started builds a site whose company SKI allows each given option name, starts it, and
        ' returns the started global object; calling it again replaces the earlier site, so one
        ' test can switch drivers.
        Return New Site(options.Select(AddressOf Data.CompanyOption).ToArray()).Started()
    End Function

    ''' <summary>
    ''' Init picks one driver from the company options. The last case lists all three options and
    ''' still expects DTA, so DTA wins over HSH2 and Ski370 whatever the order in the text.
    ''' </summary>
    <Theory>
    <InlineData("", AC.AccessControlTypeEnum.None)>
    <InlineData("SCDCompany", AC.AccessControlTypeEnum.Ski370)>
    <InlineData("SHS2Config", AC.AccessControlTypeEnum.HSH2)>
    <InlineData("SDTAControl", AC.AccessControlTypeEnum.DTA)>
    <InlineData("SDTAControl SHS2Config SCDCompany", AC.AccessControlTypeEnum.DTA)>
    Public Sub InitLoadsTheDriverOfTheCompanyOptions(options As String, expected As AC.AccessControlTypeEnum)
        ' RemoveEmptyEntries turns the empty InlineData text into no options at all rather than
        ' one empty option, which is what gives the None driver.
        Started(options.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Equal(expected, AC.CurrentAccessControlType)
    End Sub

    <Fact>
    Public Sub UnderDTATheDefaultChipsAreSupported()
        ' The DefaultChipType row is the chip list the DTA driver reports, independent of anything
        ' saved.
        Dim site As New Site(Data.CompanyOption("SDTAControl"), "INSERT INTO DefaultChipType VALUES (1)")
        site.Started()
        ' SaveAll still reports success for another chip, yet the list read back holds only the
        ' default chip, so under DTA the saved choice does not change the supported chips.
        Assert.True(GSupportedChipType.SaveAll("SKI", {CType(5, EChipType)}, True))
        Assert.Equal({CType(1, EChipType)}, GSupportedChipType.GetAllForAllCompanies())
    End Sub

    <Fact>
    Public Sub ATicketIsControlledWhenLinked()
        ' Two cash-desk tickets share customer type and product type and differ only in usage; the
        ' validity link below names usage 1, so only the first is reached.
        Dim site As New Site(Data.CompanyOption("SCDCompany"), Data.G7Ticket("SKI", 1, "ADULT", "DAY", "SKIPASS"),
                             Data.G7Ticket("SKI", 2, "ADULT", "DAY", "SKIPASS"))
        site.Started()
        Data.CustomerType(101, 1, "AD", 12, "Adult")
        Data.Validity(201, 1, "1D", 30, "One day")
        Data.Ticket(301, 101, 201, 1)
        Data.CustomerTypeLink(101, "ADULT", "SKIPASS")
        Data.ValidityLink(201, "DAY", 1)
        ' The usage object pairs the company with a ticket code; SKI1 is controlled through the
        ' links, while SKI2 has no link to an access-control ticket.
        Assert.True(AC.IsTicketControlled(New GBasic.GTicketCodeUsage("SKI", "SKI1")))
        Assert.False(AC.IsTicketControlled(New GBasic.GTicketCodeUsage("SKI", "SKI2")))
    End Sub

    <Fact>
    Public Sub ReadFlagsComeFromTheConfigAndTheDriver()
        Dim sd As GSDGlobal = Started("SCDCompany")
        ' The config's read-only flag and each handshake flag are mapped to BLL read flags, and
        ' the results are combined with Or.
        sd.GGSDC.CommonConfig.ReadOnlyModeForCoder = True
        sd.GGSDC.CommonConfig.HandshakeFlags = GDeclaration.HandshakeFlagEnum.CompatibilityChipIdISO14443
        Assert.Equal(ReadFlags.ReadOnlyMode Or ReadFlags.CompatibilityChipIdISO14443, AC.GetBllReadFlags())
        sd = Started("SHS2Config")
        ' Under the HSH2 driver GenericCdf shows up as OnCardCompatibility. The new site started
        ' by the line above carries no read-only setting, so ReadOnlyMode is absent from the
        ' expected value.
        sd.GGSDC.CommonConfig.HandshakeFlags = GDeclaration.HandshakeFlagEnum.ReverseUidISO14443A Or GDeclaration.HandshakeFlagEnum.GenericCdf
        Assert.Equal(ReadFlags.OnCardCompatibility Or ReadFlags.ReverseUidISO14443A, AC.GetBllReadFlags())
    End Sub

    <Fact>
    Public Sub BarCodePermissionsNeedTheHandshakeDriver()
        Dim serial As DataCarrierIdView = Nothing
        Started()
        ' With no driver loaded, no barcode yields permissions.
        Assert.False(AC.ReadPermissionsBarCode("SKI", "5-123", serial).RequestStatus.Value)
        Started("SCDCompany")
        ' An empty barcode fails before anything is read, and the serial out parameter stays
        ' Nothing.
        Assert.False(AC.ReadPermissionsBarCode("SKI", "", serial).RequestStatus.Value)
        Assert.Null(serial)
        Dim response As PermissionResponseView = AC.ReadPermissionsBarCode("SKI", "5-123", serial)
        Assert.False(response.RequestStatus.Value)
        ' The Ski370 driver refuses barcode permission reads outright and puts the reason in the
        ' status's error message.
        Assert.Equal("Ski370 reads no permissions from a barcode", response.RequestStatus.ErrorMessage)
    End Sub

    <Fact>
    Public Sub WithoutAnOnlineServerNoPermissionIsCancelled()
        Started("SCDCompany")
        Dim request As New GDevice.GRequest
        request.CompanyCode.Value = "SKI"
        request.SerialNumberToCheck.Value = "5-123"
        request.RTicketsCodes.Add(New GDevice.GRTicketCode With {.PermissionUPID = "5_007_123"})
        ' With no online server configured, cancelling reports success but leaves the request's
        ' serial number empty instead of copying SerialNumberToCheck.
        Assert.True(AC.CancelAllPermissionsInRequest(request))
        Assert.Equal("", request.SerialNumber.Value)
    End Sub

    <Fact>
    Public Sub ConnectDBAllConnectsTheSki370Database()
        Dim site As New Site(Data.CompanyOption("SCDCompany"))
        ' The local company row gives the SD370 server and database, and its SDCompanyCode of 10
        ' ties it to the domain row below.
        site.Local("INSERT INTO ACSkiCompany (SDCompanyCode, GCompanyCode, DAZServer, DAZDatabase) VALUES (10, 'SKI', 'srv', 'SD370')")
        site.SD370("INSERT INTO ACSkiDomain VALUES (1, 10, 'Alpha', 7, NULL)")
        Dim sd As GSDGlobal = site.Started()
        Assert.True(sd.GGSDC.ConnectDBAll())
        Assert.True(sd.GGSD370.IsConnected)
        sd.GGSDC.DisconnectDBAll()
        ' DisconnectDBAll drops the SD370 connection that ConnectDBAll opened.
        Assert.False(sd.GGSD370.IsConnected)
        ' An SD370 sharing no domain with the local data is refused.
        site.SD370("DELETE FROM ACSkiDomain")
        ' Once the SD370 domain table is empty, ConnectDBAll fails and leaves the SD370 connection
        ' closed.
        Assert.False(sd.GGSDC.ConnectDBAll())
        Assert.False(sd.GGSD370.IsConnected)
    End Sub

End Class
