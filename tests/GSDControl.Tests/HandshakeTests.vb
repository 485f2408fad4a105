Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GHandShake
Imports HS2Global = GHandShake.GGlobal
Imports Xunit

''' <summary>
''' The stand-in HS2 server (stubs/HS2Server) on a free loopback port, seeded from a file; Dispose stops it.
''' </summary>
Friend Class HS2ServerProcess
    Implements IDisposable
    ''' <summary>
    ''' Found by binding a listener to port 0 on loopback and reading back the port the system
    ''' chose; the listener is stopped at once so the server process can bind the same port.
    ''' </summary>
    Public ReadOnly Port As Integer
    Private ReadOnly Server As Process

    ''' <summary>
    ''' Writes the seed to a temporary file, starts HS2Server.exe under mono with the port and the
    ''' seed path as arguments, and blocks until the server's first output line says it is
    ''' listening.
    ''' </summary>
    Public Sub New(seed As String)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim seedFile As String = Path.GetTempFileName()
        File.WriteAllText(seedFile, seed)
        Server = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HS2Server.exe") & """ " & Port & " """ & seedFile & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading the first output line makes the constructor wait, so no test connects before the
        ' server is listening; any other first line fails construction.
        Assert.StartsWith("HS2 server listening", Server.StandardOutput.ReadLine())
        ' The seed file is deleted only after the server has reported it is listening.
        File.Delete(seedFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The HasExited check lets Dispose run twice. Several tests kill the server mid-test, and
        ' the class Dispose then calls it again.
        If Server.HasExited Then Return
        Server.Kill()
        Server.WaitForExit()
    End Sub
End Class

''' <summary>
''' Every GGSDHS2 job against the HS2 server: card 5-abc123 (UTID 05ABC123) with two permissions and two
''' transactions, card 5-empty without permissions. Company SKI allows SHS2Config: Init loads the HSH2 driver.
''' </summary>
Public Class HandshakeTests
    Implements IDisposable
    ''' <summary>
    ''' Seeds two cards. The first has a used permission with duration and point credits and a
    ''' last-use date, an unused permission with time credits, and two transactions of the first
    ''' permission at gates G1 and G2 on consecutive days. The second card has no children.
    ''' </summary>
    Private Const Seed As String = "<Cards><Card UTID='05ABC123'>" &
        "<Permission UPID='5_007_1' Ticket='SKI1' End='2026-04-30' Used='true' LastDate='2026-01-03' Duration='5 2' Point='100 30'/>" &
        "<Permission UPID='5_007_2' Ticket='SKI2' End='2099-12-31' Used='false' Time='600 45'/>" &
        "<Transaction Date='2026-01-03T09:15:00' UPID='5_007_1' Area='Alpha' Gate='G1' Checkpoint='CP1' Direction='Entry'/>" &
        "<Transaction Date='2026-01-04T10:20:00' UPID='5_007_1' Area='Alpha' Gate='G2' Checkpoint='CP2' Direction='Exit'/>" &
        "</Card><Card UTID='05EMPTY'/></Cards>"
    Private Const UTID As String = "05ABC123"
    Private Shared ReadOnly Chip As GDevice.GDeclaration.EChipType = CType(5, GDevice.GDeclaration.EChipType)
    ''' <summary>
    ''' The coding derived from the chip is passed, together with the UTID, to every HS2 call below.
    ''' </summary>
    Private Shared ReadOnly Coding As HS2Global.EACHS2Coding = HS2Global.MakeCoding(Chip)
    ''' <summary>
    ''' Field initializers run before the constructor body, so the server is already running when
    ''' the site is built. That is why the constructor's Catch must stop it.
    ''' </summary>
    Private ReadOnly Server As New HS2ServerProcess(Seed)
    Private ReadOnly Site As Site
    Private ReadOnly SD As GSDGlobal
    Private ReadOnly HS2 As GGSDHS2

    Public Sub New()
        Try
            ' The HS2Config row sends company SKI's handshake traffic to the loopback address and
            ' the port the server is using.
            Site = New Site(Data.CompanyOption("SHS2Config"), "INSERT INTO HS2Config VALUES ('SKI', 1, '127.0.0.1', " & Server.Port & ", NULL)")
            SD = Site.Started()
            HS2 = SD.GGSDHS2
        Catch
            Server.Dispose() ' xunit does not dispose a test that failed to start
            Throw
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
    End Sub

    ''' <summary>
    ''' Asks the server for the card's permissions, then walks HS2's cursor with GetFirstPermission
    ''' and GetNextPermission until one returns False. Each call fetches again, so the list reflects
    ''' blocking done earlier in the same test.
    ''' </summary>
    Private Function Permissions() As List(Of GPermission)
        Dim list As New List(Of GPermission)
        Dim p As GPermission = Nothing
        Assert.True(HS2.GetAllPermissions("SKI", Coding, UTID).Value)
        Dim more As Boolean = HS2.GetFirstPermission(p)
        While more
            list.Add(p)
            more = HS2.GetNextPermission(p)
        End While
        Return list
    End Function

    <Fact>
    Public Sub BlockAndUnblockTicket()
        ' This chip and serial name the same card as UTID; the barcode test shows the serial's
        ' handshake UTID equals it.
        Dim card As New DataCarrierIdView(Chip, "abc123")
        ' The reason, message and dates are sent with the block request; Date.MinValue is passed
        ' as the last date.
        Assert.True(HS2.BlockTicket("SKI", Coding, UTID, HS2Global.EACHS2BlockingReason.PermissionCanceled, "Card blocked by the office", Date.Today, Date.MinValue))
        Assert.Equal(DataCarrierStatusEnum.Blocked, HS2.IsDataCarrierBlocked("SKI", card))
        Assert.True(HS2.UnBlockTicket("SKI", Coding, UTID))
        Assert.Equal(DataCarrierStatusEnum.Unblocked, HS2.IsDataCarrierBlocked("SKI", card))
        ' The permission-less card reads as Unknown, not Unblocked.
        Assert.Equal(DataCarrierStatusEnum.Unknown, HS2.IsDataCarrierBlocked("SKI", New DataCarrierIdView(Chip, "empty")))
    End Sub

    <Fact>
    Public Sub BlockAndUnblockPermission()
        Assert.True(HS2.BlockPermission("SKI", Coding, UTID, "5_007_2", HS2Global.EACHS2BlockingReason.PermissionCanceled, "Blocked", Date.Today, Date.MinValue))
        ' Results follow the seed's permission order, so only the second permission, 5_007_2, is
        ' blocked.
        Assert.Equal({False, True}, Permissions().Select(Function(p) p.Blocked))
        Assert.True(HS2.UnBlockPermission("SKI", Coding, UTID, "5_007_2"))
        Assert.Equal({False, False}, Permissions().Select(Function(p) p.Blocked))
    End Sub

    <Fact>
    Public Sub AllPermissionsWithUsageAndOnePermission()
        Dim list As List(Of GPermission) = Permissions()
        ' The count refers to the list loaded by the last GetAllPermissions, here two.
        Assert.Equal(2, HS2.GetNumberOfPermissions())
        Assert.Equal({"5_007_1", "5_007_2"}, list.Select(Function(p) p.UPId))
        Assert.Equal({"SKI1", "SKI2"}, list.Select(Function(p) p.GetG7TicketCode))
        Assert.Equal({True, False}, list.Select(Function(p) p.PermissionUsed))
        Assert.True(list.All(Function(p) p.bKnownTicketUsage))
        ' LastDate is the seeded last-use date of the first permission; the unused one has none in
        ' the seed.
        Assert.Equal(#1/3/2026#, list(0).LastDate.Value)
        Dim found As GPermission = Nothing
        Assert.True(HS2.GetPermission("5_007_2", found))
        ' GetPermission hands back the very object in the loaded list, not an equal copy.
        Assert.Same(list(1), found)

        ' A permission holding only its UPId is enough; GetPermissionUsage fills in used,
        ' known-usage and last date from the server.
        Dim usage As New GPermission With {.UPId = "5_007_1"}
        Assert.True(HS2.GetPermissionUsage("SKI", Coding, UTID, usage))
        Assert.True(usage.PermissionUsed And usage.bKnownTicketUsage)
        Assert.Equal(#1/3/2026#, usage.LastDate.Value)
    End Sub

    <Fact>
    Public Sub CreditsByType()
        Dim purchased, used As Integer
        ' Purchased and used are read from the seed attribute of the requested type, where each
        ' pair is split on its space, so Duration '5 2' gives 5 and 2.
        Assert.True(HS2.GetCredit("SKI", Coding, UTID, "5_007_1", GData.GDeclaration.ETicketPermissionType.Duration_of_granted_tickets, purchased, used))
        Assert.Equal({5, 2}, {purchased, used})
        Assert.True(HS2.GetCredit("SKI", Coding, UTID, "5_007_2", GData.GDeclaration.ETicketPermissionType.Time_of_granted_tickets, purchased, used))
        Assert.Equal({600, 45}, {purchased, used})
        Assert.True(HS2.GetCredit("SKI", Coding, UTID, "5_007_1", GData.GDeclaration.ETicketPermissionType.Points_of_granted_tickets, purchased, used))
        Assert.Equal({100, 30}, {purchased, used})
        ' An unknown UPId fails, and so does the No_permission type even on a known permission.
        Assert.False(HS2.GetCredit("SKI", Coding, UTID, "9_9_9", GData.GDeclaration.ETicketPermissionType.Points_of_granted_tickets, purchased, used))
        Assert.False(HS2.GetCredit("SKI", Coding, UTID, "5_007_1", GData.GDeclaration.ETicketPermissionType.No_permission, purchased, used))
        ' No permission list was loaded in this test, and GetCredit leaves nothing that
        ' GetPermission can find.
        Assert.False(HS2.GetPermission("5_007_1", Nothing))
    End Sub

    <Fact>
    Public Sub CancelPermissions()
        Assert.True(HS2.CancelPermission("SKI", Coding, UTID, "5_007_1", #4/30/2026#))
        Assert.False(HS2.CancelPermission("SKI", Coding, UTID, "9_9_9", #4/30/2026#))
        ' A failed cancel stores the server's error text in the shared error object of SD.GGSDC.
        Assert.Equal("Unknown permission 9_9_9 on card 05ABC123", SD.GGSDC.Error.Message.Message)

        Dim byCode As New GDevice.GRTicketCode With {.TicketCode = "SKI2"}
        ' With only a ticket code, the permission on the card whose ticket matches is cancelled
        ' and its UPID is written back into the ticket.
        Assert.Equal(GDevice.GDeclaration.ERequestStatus.Permission_canceled_successfully, HS2.CancelHandshake2Control("SKI", "5-abc123", byCode))
        Assert.Equal("5_007_2", byCode.PermissionUPID)
        ' Cancelling blocks: the first permission fell to CancelPermission above, the second to
        ' CancelHandshake2Control.
        Assert.Equal({True, True}, Permissions().Select(Function(p) p.Blocked))
        ' A given PermissionUPID is used even though the ticket code SKI9 matches nothing on the
        ' card.
        Assert.Equal(GDevice.GDeclaration.ERequestStatus.Permission_canceled_successfully,
                     HS2.CancelHandshake2Control("SKI", "5-abc123", New GDevice.GRTicketCode With {.TicketCode = "SKI9", .PermissionUPID = "5_007_1"}))
        ' With neither a matching code nor a UPID, the result is a canceling problem.
        Assert.Equal(GDevice.GDeclaration.ERequestStatus.Permission_canceling_problem,
                     HS2.CancelHandshake2Control("SKI", "5-abc123", New GDevice.GRTicketCode With {.TicketCode = "SKI9"}))
    End Sub

    <Fact>
    Public Sub RecycleBlocksThenRecallsEachPermission()
        ' Recycle takes the chip and serial, not the coding and UTID, and blocks every permission
        ' on the card before recalling it.
        Assert.True(HS2.Recycle("SKI", Chip, "abc123"))
        Assert.Equal({True, True}, Permissions().Select(Function(p) p.Blocked))
        ' Recalled permissions are no longer on the card: no ticket code matches.
        Assert.Equal(GDevice.GDeclaration.ERequestStatus.Permission_canceling_problem,
                     HS2.CancelHandshake2Control("SKI", "5-abc123", New GDevice.GRTicketCode With {.TicketCode = "SKI1"}))
        ' A card without permissions recycles successfully, since there is nothing to block.
        Assert.True(HS2.Recycle("SKI", Chip, "empty"))
    End Sub

    <Fact>
    Public Sub CheckOnlineServer()
        Assert.True(HS2.NewCheckOnlineServer("SKI").Value)
        ' Stopping the server makes the same check fail. The error info then carries the address
        ' and port that were tried.
        Server.Dispose()
        Dim down As ValidationView = HS2.NewCheckOnlineServer("SKI")
        Assert.False(down.Value)
        Assert.Equal("Handshake server not accessible", down.ErrorMessage)
        Assert.Equal("127.0.0.1:" & Server.Port, SD.GGSDC.Error.Info)

        Dim folder As String = Path.Combine(Site.Folder, "missing")
        ' Switching company SKI to directory transmission with a folder that does not exist.
        Site.G7("UPDATE HS2Config SET TransmitType = 2, Directory = '" & folder & "'")
        ' Called after the database update, before the next check reads the configuration.
        GGSDHS2.ResetHandshakeConfig()
        ' With directory transmission, the error info holds the folder path instead of an address.
        Assert.False(HS2.NewCheckOnlineServer("SKI").Value)
        Assert.Equal(folder, SD.GGSDC.Error.Info)
    End Sub

    <Fact>
    Public Sub ReportOfTransactions()
        Dim report As String = ""
        ' Given the date of the second transaction, the report keeps the G2 transaction and leaves
        ' out the earlier G1 one. It returns the HTML path and writes its XML source beside it.
        Assert.True(HS2.MakeReportAllTransactions(report, "SKI", "5-abc123", New GBasic.GBDate(#1/4/2026#)))
        Assert.Equal(Path.Combine(Site.Folder, "G7", "designreport", "hsh2", "hs2.html"), report)
        Dim xml As String = File.ReadAllText(Path.Combine(Site.Folder, "G7", "designreport", "hsh2", "hs2.xml"))
        Assert.Contains("<Gate>G2</Gate>", xml)
        Assert.DoesNotContain("G1", xml)
        ' Line breaks and spaces are stripped first, so the check on the translation block ignores
        ' formatting.
        Assert.Contains("<Translation><TicketHistory>Ticket</TicketHistory><Date>Date</Date>", xml.Replace(vbCrLf, "").Replace(vbLf, "").Replace(" ", ""))
    End Sub

    <Fact>
    Public Sub TraceOfRequests()
        ' A listener writing to a StringWriter captures everything sent to Trace. It is removed in
        ' the Finally so later tests do not write into it.
        Dim text As New StringWriter
        Dim listener As New TextWriterTraceListener(text)
        Trace.Listeners.Add(listener)
        Try
            HS2.WriteTrace(GBasicCS.TraceLevel.Info, "card {0}", UTID)
            Dim request As New GHS2Request("SKI")
            request.AddInquiryTicketUsage(Coding, UTID, HS2Global.EACHS2InquiryOption.None)
            ' With the company's configuration, the saved trace gives the elapsed seconds plus the
            ' sent and received XML, as the regex below checks.
            HS2.SaveTraceRequest(GGSDHS2.GetHandshakeConfig("SKI"), request, request.Send(False))
            ' The second send goes to a stopped server, so SaveTraceRequest logs the
            ' missing-response warning.
            Server.Dispose()
            HS2.SaveTraceRequest(Nothing, request, request.Send(False))
            listener.Flush()
        Finally
            Trace.Listeners.Remove(listener)
        End Try
        Assert.Contains("Info: card 05ABC123", text.ToString())
        Assert.Matches(New Text.RegularExpressions.Regex("Info: HS2Request SKI in \d+\.\d s\r\nXML_Send:<HS2Request>.*\r\nXML_Recv:<HS2Answer><Inquiry><Type>TicketUsage"), text.ToString())
        Assert.Contains("Warning: Send <HS2Request SKI> : No Response from handshake server", text.ToString())
    End Sub

    <Fact>
    Public Sub ForcedConfigOverridesTheCompanys()
        ' A forced configuration replaces every company's settings. With directory transmission,
        ' requests are written as XML files into the site folder and count as successful.
        Dim forced As New GACHS2G7Config With {.HS2TransmitType = HS2Global.EACHS2TransmitType.Directory}
        forced.HS2Directory.Value = Site.Folder
        GGSDHS2.ForceConfighandshake(forced)
        Try
            ' The folder takes the request; the company's server refuses the unknown card.
            Assert.True(HS2.UnBlockTicket("SKI", Coding, "05UNKNOWN"))
            ' Exactly one XML file is expected, holding the unknown UTID.
            Assert.Contains("<UTID>05UNKNOWN</UTID>", File.ReadAllText(Directory.GetFiles(Site.Folder, "*.xml").Single()))
        Finally
            ' ForceConfighandshake is reached through the class itself, so the forced setting is
            ' cleared in the Finally; otherwise it would stay in force for later tests.
            GGSDHS2.ForceConfighandshake(Nothing)
        End Try
        ' Back on the company's server, the unknown card is refused.
        Assert.False(HS2.UnBlockTicket("SKI", Coding, "05UNKNOWN"))
    End Sub

    <Fact>
    Public Sub TheHandshakeDriverReadsABarcodesPermissions()
        ' Company SKI allows SHS2Config, so Init loaded the HSH2 driver.
        Assert.Equal(GAccessControl.AccessControlTypeEnum.HSH2, GAccessControl.CurrentAccessControlType)
        Dim serial As DataCarrierIdView = Nothing
        Dim response As PermissionResponseView = GAccessControl.ReadPermissionsBarCode("SKI", "5-abc123", serial)
        Assert.True(response.RequestStatus.Value)
        Assert.Equal(UTID, serial.ToHandshakeUTID())
        ' Round-tripping through Serialize and Deserialize checks that ids, codes and end dates
        ' survive serialization.
        response = PermissionResponseView.Deserialize(response.Serialize())
        Assert.Equal({"5_007_1", "5_007_2"}, response.Permissions.Select(Function(p) p.Id))
        ' The ticket code and the ticket usage together give back the seeded ticket text, here
        ' SKI1 and SKI2.
        Assert.Equal({"SKI1", "SKI2"}, response.Permissions.Select(Function(p) p.TicketCode & p.TicketUsage))
        Assert.Equal({#4/30/2026#, #12/31/2099#}, response.Permissions.Select(Function(p) p.EndValidityDate))
        ' A card the server does not know yields a failed status.
        Assert.False(GAccessControl.ReadPermissionsBarCode("SKI", "5-unknown", serial).RequestStatus.Value)
    End Sub

    <Fact>
    Public Sub PermissionRulesOnTheServersPermissions()
        Dim serial As DataCarrierIdView = Nothing
        ' Two reads of the same barcode give the permissions in seed order: the first is the used
        ' one, the second the unused one.
        Dim used As PermissionView = GAccessControl.ReadPermissionsBarCode("SKI", "5-abc123", serial).Permissions(0)
        Dim unused As PermissionView = GAccessControl.ReadPermissionsBarCode("SKI", "5-abc123", serial).Permissions(1)
        ' Valid up to the end of its last day.
        Assert.True(used.IsValid(#4/30/2026 11:00:00 PM#))
        Assert.False(used.IsValid(#5/1/2026#))
        Assert.False(used.IsValidNow(Now))
        Assert.True(unused.IsValidNow(Now))
        ' IsUsedThisDay compares only the calendar day of the last use, so any hour of that day
        ' matches while the next day does not.
        Assert.True(used.IsUsedThisDay(#1/3/2026 5:00:00 PM#))
        Assert.False(used.IsUsedThisDay(#1/4/2026#))
        ' The unused permission has no last date, so no day matches.
        Assert.False(unused.IsUsedThisDay(#1/3/2026#))
        Dim ticket As New GDevice.GRTicketCode
        ' UpdateRTicket copies the permission's id into the request ticket's PermissionUPID.
        unused.UpdateRTicket(ticket)
        Assert.Equal("5_007_2", ticket.PermissionUPID)
    End Sub

    <Fact>
    Public Sub ARequestsPermissionsAreCancelledOnTheServer()
        Dim request As New GDevice.GRequest
        request.CompanyCode.Value = "SKI"
        request.SerialNumberToCheck.Value = "5-abc123"
        request.RTicketsCodes.Add(New GDevice.GRTicketCode With {.PermissionUPID = "5_007_1"})
        request.RTicketsCodes.Add(New GDevice.GRTicketCode With {.PermissionUPID = "5_007_2"})
        ' On success, each listed permission is cancelled on the server and the request's
        ' SerialNumber takes the checked serial.
        Assert.True(GAccessControl.CancelAllPermissionsInRequest(request))
        Assert.Equal("5-abc123", request.SerialNumber.Value)
        Assert.Equal({True, True}, Permissions().Select(Function(p) p.Blocked))

        request.RTicketsCodes.Add(New GDevice.GRTicketCode With {.PermissionUPID = "9_9_9"})
        ' One unknown UPId makes the whole call fail. The request is marked Rejected, and the
        ' server's error text becomes its status text.
        Assert.False(GAccessControl.CancelAllPermissionsInRequest(request))
        Assert.Equal(GDevice.GDeclaration.ERequestStatus.Rejected, request.Status)
        Assert.Equal("Unknown permission 9_9_9 on card 05ABC123", request.StatusText)
    End Sub
End Class
