' Stand-in for the maker's GHandShake assembly: a request to the handshake HS2 server (blacklist and
' whitelist records, inquiries), sent as XML over TCP (stubs/HS2Server), and its answer.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml
Imports GBasic

Namespace GHandShake

    ''' <summary>A permission (UPID) on a card, with its usage and credit counters.</summary>
    Public Class GPermission
        Public UPId As String = ""
        Public G7TicketCode As String = ""
        Public EndValidity As New GBDate
        Public PermissionUsed As Boolean
        Public bKnownTicketUsage As Boolean
        Public LastDate As New GBDate
        Public ReadOnly Days As New GCredit
        Public ReadOnly Time As New GCredit
        Public ReadOnly Points As New GCredit
        ''' <summary>Whether the permission is blocked (a permissions inquiry tells).</summary>
        Public Blocked As Boolean

        Public Function GetG7TicketCode() As String
            Return G7TicketCode
        End Function

        ''' <summary>A permission of an answer; a credit inquiry fills the counter of its type.</summary>
        Friend Shared Function FromXml(ByVal Element As XElement, ByVal Type As GGlobal.EACHS2InquiryType) As GPermission
            Dim permission As New GPermission With {.UPId = Element.<UPID>.Value, .G7TicketCode = If(Element.<Ticket>.Value, ""),
                .PermissionUsed = Element.<Used>.Value = "true", .Blocked = Element.<Blocked>.Value = "true"}
            If Element.<LastDate>.Value <> "" Then permission.LastDate.Value = Date.Parse(Element.<LastDate>.Value, CultureInfo.InvariantCulture)
            If Element.<End>.Value <> "" Then permission.EndValidity.Value = Date.Parse(Element.<End>.Value, CultureInfo.InvariantCulture)
            Dim credit As GCredit = Nothing
            Select Case Type
                Case GGlobal.EACHS2InquiryType.Duration : credit = permission.Days
                Case GGlobal.EACHS2InquiryType.Time : credit = permission.Time
                Case GGlobal.EACHS2InquiryType.Point : credit = permission.Points
            End Select
            If credit IsNot Nothing Then
                credit.Purchased = CInt(Element.<CreditPurchased>.Value)
                credit.Used = CInt(Element.<CreditUsed>.Value)
            End If
            Return permission
        End Function
    End Class

    ''' <summary>A credit counter: how much was bought and how much is used.</summary>
    Public Class GCredit
        Public Purchased As Integer
        Public Used As Integer
    End Class

    ''' <summary>Which card (coding and UTID) and, optionally, which of its permissions.</summary>
    Public Class GWhiteListRecord
        Public Action As GGlobal.EACHS2Action
        Public Expire As New GBDate
        Private MyCoding As GGlobal.EACHS2Coding
        Private MyUTID As String = ""
        Friend ReadOnly Permissions As New List(Of GPermission)

        Public ReadOnly Property Coding As GGlobal.EACHS2Coding
            Get
                Return MyCoding
            End Get
        End Property

        Public ReadOnly Property UTID As String
            Get
                Return MyUTID
            End Get
        End Property

        Public Sub SetCodingAndUTID(ByVal Coding As GGlobal.EACHS2Coding, ByVal UTID As String)
            MyCoding = Coding
            MyUTID = UTID
        End Sub

        Public Sub SetCodingAndUTID(ByVal SerialNumberFull As String)
            SetCodingAndUTID(GGlobal.MakeCoding(SerialNumberFull), GGlobal.MakeUTID(SerialNumberFull))
        End Sub

        Public Sub AddPermission(ByVal Permission As GPermission)
            Permissions.Add(Permission)
        End Sub

        Friend Function ToXml() As XElement
            Return <Whitelist><Action><%= Action.ToString() %></Action><Expire><%= WireDate(Expire) %></Expire>
                       <Coding><%= CInt(MyCoding) %></Coding><UTID><%= MyUTID %></UTID>
                       <%= From p In Permissions Select <UPID><%= p.UPId %></UPID> %></Whitelist>
        End Function

        ''' <summary>A date on the wire: ISO 8601, empty when null.</summary>
        Friend Shared Function WireDate(ByVal Value As GBDate) As String
            If Value Is Nothing OrElse Value.IsNull Then Return ""
            Return Value.Value.ToString("s", CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>A block or unblock of a card, or of some of its permissions.</summary>
    Public Class GBlackListRecord
        Public Action As GGlobal.EACHS2Action
        Public Expire As New GBDate
        Public BlockingReason As GGlobal.EACHS2BlockingReason
        Public BlockingType As GGlobal.EACHS2BlockingType
        Public DisplayMessage As String = ""
        Public From As New GBDate
        Public TTo As New GBDate
        Public WhitelistRecord As GWhiteListRecord

        Friend Function ToXml() As XElement
            Return <Blacklist><Action><%= Action.ToString() %></Action><Type><%= BlockingType.ToString() %></Type>
                       <Reason><%= BlockingReason.ToString() %></Reason><Message><%= DisplayMessage %></Message>
                       <From><%= GWhiteListRecord.WireDate(From) %></From><To><%= GWhiteListRecord.WireDate(TTo) %></To>
                       <Expire><%= GWhiteListRecord.WireDate(Expire) %></Expire><%= WhitelistRecord.ToXml() %></Blacklist>
        End Function
    End Class

    ''' <summary>One inquiry of a request.</summary>
    Friend Class GInquiryRequest
        Public Type As GGlobal.EACHS2InquiryType
        Public Coding As GGlobal.EACHS2Coding
        Public UTID As String = ""
        Public UPID As String = ""
        Public Options As GGlobal.EACHS2InquiryOption
        Public Status As GGlobal.EACHS2InquiryPermissionStatus
        Public From As GBDate
        Public TTo As GBDate

        Friend Function ToXml() As XElement
            Return <Inquiry><Type><%= Type.ToString() %></Type><Coding><%= CInt(Coding) %></Coding><UTID><%= UTID %></UTID>
                       <UPID><%= UPID %></UPID><Options><%= Options.ToString() %></Options><Status><%= Status.ToString() %></Status>
                       <From><%= GWhiteListRecord.WireDate(From) %></From><To><%= GWhiteListRecord.WireDate(TTo) %></To></Inquiry>
        End Function
    End Class

    ''' <summary>The answer to an inquiry: the card (its ticket) and its permissions.</summary>
    Public Class GInquiry
        Public Type As GGlobal.EACHS2InquiryType
        Friend ReadOnly Tickets As New List(Of GTicket)

        Public Function GetFirstTicket() As GTicket
            If Tickets.Count = 0 Then Return Nothing
            Return Tickets(0)
        End Function

        Public Function GetFirstPermission() As GPermission
            Dim ticket As GTicket = GetFirstTicket()
            If ticket Is Nothing Then Return Nothing
            Return ticket.GetFirstPermission()
        End Function

        Public Function GetPermission(ByVal UPID As String) As GPermission
            Dim ticket As GTicket = GetFirstTicket()
            If ticket Is Nothing Then Return Nothing
            Return ticket.Permissions.Find(Function(p) p.UPId = UPID)
        End Function
    End Class

    ''' <summary>A card in an answer: its block status and its permissions, walked first/next.</summary>
    Public Class GTicket
        Public UTID As String = ""
        Public DataCarrierStatus As DataCarrierStatusEnum
        Friend ReadOnly Permissions As New List(Of GPermission)
        Private Cursor As Integer

        Public ReadOnly Property NumberOfUPID As Integer
            Get
                Return Permissions.Count
            End Get
        End Property

        Public Function GetNumberOfPermission() As Integer
            Return Permissions.Count
        End Function

        Public Function GetFirstPermission() As GPermission
            Cursor = 0
            Return GetNextPermission()
        End Function

        Public Function GetNextPermission() As GPermission
            If Cursor >= Permissions.Count Then Return Nothing
            Cursor += 1
            Return Permissions(Cursor - 1)
        End Function
    End Class

    ''' <summary>The parsed answer of a request: one inquiry answer per inquiry type.</summary>
    Public Class GHSHData
        Friend ReadOnly Inquiries As New List(Of GInquiry)
        Friend Xml As String = ""

        Public Function GetInquiry(ByVal Type As GGlobal.EACHS2InquiryType) As GInquiry
            Return Inquiries.Find(Function(i) i.Type = Type)
        End Function

        Public Function ConvertToXMLNode() As GBXMLNode
            Dim node As New GBXMLNode
            node.ConvertFromXMLString(Xml)
            Return node
        End Function

        ''' <summary>The answer of the server: one Inquiry element per inquiry, each with its Ticket.</summary>
        Friend Shared Function FromXml(ByVal Answer As XElement, ByVal Text As String) As GHSHData
            Dim data As New GHSHData With {.Xml = Text}
            For Each i As XElement In Answer.<Inquiry>
                Dim inquiry As New GInquiry With {.Type = CType([Enum].Parse(GetType(GGlobal.EACHS2InquiryType), i.<Type>.Value), GGlobal.EACHS2InquiryType)}
                For Each t As XElement In i.<Ticket>
                    Dim ticket As New GTicket With {.UTID = t.<UTID>.Value}
                    [Enum].TryParse(t.<Status>.Value, ticket.DataCarrierStatus)
                    ticket.Permissions.AddRange(t.<Permission>.Select(Function(p) GPermission.FromXml(p, inquiry.Type)))
                    inquiry.Tickets.Add(ticket)
                Next
                data.Inquiries.Add(inquiry)
            Next
            Return data
        End Function
    End Class

    ''' <summary>The outcome of a send.</summary>
    Public Class GResponseView
        Public Enum StatusEnum
            SendRecv_ok = 0
            Send_failed = 1
            Recv_failed = 2
            Refused = 3
        End Enum

        Public Status As StatusEnum = StatusEnum.Send_failed
        Public GBError As GError
        Public StrSend As String = ""
        Public StrResponse As String = ""
        Public ElapsedMilliSeconds As Long
    End Class

    ''' <summary>A request to the handshake server.</summary>
    Public Class GRequest
        Protected ReadOnly CompanyCode As String
        Friend ReadOnly BlackList As New List(Of GBlackListRecord)
        Friend ReadOnly WhiteList As New List(Of GWhiteListRecord)
        Friend ReadOnly Inquiries As New List(Of GInquiryRequest)

        Public Sub New(ByVal CompanyCode As String)
            Me.CompanyCode = CompanyCode
        End Sub

        ''' <summary>The request as it goes on the wire.</summary>
        Friend Function ToXml() As XElement
            Return <HS2Request><Company><%= CompanyCode %></Company>
                       <%= BlackList.Select(Function(b) b.ToXml()) %>
                       <%= WhiteList.Select(Function(w) w.ToXml()) %>
                       <%= Inquiries.Select(Function(i) i.ToXml()) %></HS2Request>
        End Function
    End Class

    Public Class GHS2Request
        Inherits GRequest

        Private Answer As GHSHData

        Public Sub New(ByVal CompanyCode As String)
            MyBase.New(CompanyCode)
        End Sub

        Public Sub AddBlacklistRecord(ByVal Record As GBlackListRecord)
            BlackList.Add(Record)
        End Sub

        Public Sub AddWhitelistRecord(ByVal Record As GWhiteListRecord)
            WhiteList.Add(Record)
        End Sub

        Public Sub AddInquiryPermissions(ByVal Coding As GGlobal.EACHS2Coding, ByVal UTID As String, ByVal Options As GGlobal.EACHS2InquiryOption,
                                         Optional ByVal Status As GGlobal.EACHS2InquiryPermissionStatus = GGlobal.EACHS2InquiryPermissionStatus.All_permissions_characteristic)
            Inquiries.Add(New GInquiryRequest With {.Type = GGlobal.EACHS2InquiryType.Permission, .Coding = Coding, .UTID = UTID, .Options = Options, .Status = Status})
        End Sub

        Public Sub AddInquiryTicketUsage(ByVal Coding As GGlobal.EACHS2Coding, ByVal UTID As String, ByVal Options As GGlobal.EACHS2InquiryOption)
            Inquiries.Add(New GInquiryRequest With {.Type = GGlobal.EACHS2InquiryType.TicketUsage, .Coding = Coding, .UTID = UTID, .Options = Options})
        End Sub

        ''' <summary>The usage of one permission; it is answered as a ticket usage inquiry.</summary>
        Public Sub AddInquiryPermissionUsage(ByVal Coding As GGlobal.EACHS2Coding, ByVal UTID As String, ByVal UPID As String, ByVal Options As GGlobal.EACHS2InquiryOption)
            Inquiries.Add(New GInquiryRequest With {.Type = GGlobal.EACHS2InquiryType.TicketUsage, .Coding = Coding, .UTID = UTID, .UPID = UPID, .Options = Options})
        End Sub

        ''' <summary>The transactions of a card between two dates (Nothing: no limit).</summary>
        Public Sub AddInquiryTransactions(ByVal Coding As GGlobal.EACHS2Coding, ByVal UTID As String, ByVal Options As GGlobal.EACHS2InquiryOption,
                                          ByVal From As GBDate, ByVal TTo As GBDate, ByVal UPID As String)
            Inquiries.Add(New GInquiryRequest With {.Type = GGlobal.EACHS2InquiryType.Transaction, .Coding = Coding, .UTID = UTID, .Options = Options,
                          .From = From, .TTo = TTo, .UPID = If(UPID, "")})
        End Sub

        Public Sub AddInquiryCredit(ByVal Type As GGlobal.EACHS2InquiryType, ByVal Coding As GGlobal.EACHS2Coding, ByVal UTID As String, ByVal UPID As String,
                                    ByVal Options As GGlobal.EACHS2InquiryOption)
            Inquiries.Add(New GInquiryRequest With {.Type = Type, .Coding = Coding, .UTID = UTID, .UPID = UPID, .Options = Options})
        End Sub

        Public Function Send() As Boolean
            Return Send(True).Status = GResponseView.StatusEnum.SendRecv_ok
        End Function

        ''' <summary>
        ''' Sends the request to the company's server (or drops it into its folder with the directory
        ''' transport) and parses the answer. Every send waits for its answer: there is no queue, so
        ''' Wait changes nothing. A refusal (the server's error text), an unreachable server or a
        ''' missing config come back as the status and GBError.
        ''' </summary>
        Public Function Send(ByVal Wait As Boolean) As GResponseView
            Dim response As New GResponseView
            Dim watch As Stopwatch = Stopwatch.StartNew()
            Dim config As GACHS2G7Config = GACHS2G7Config.Find(CompanyCode)
            Answer = Nothing
            response.StrSend = ToXml().ToString(SaveOptions.DisableFormatting)
            If config Is Nothing Then
                response.GBError = NewError("No handshake configuration for company " & CompanyCode, CompanyCode, "")
            ElseIf config.HS2TransmitType = GGlobal.EACHS2TransmitType.Directory Then
                Try
                    File.WriteAllText(Path.Combine(GGBasic.LocalPath(config.HS2Directory.Value), Guid.NewGuid().ToString("N") & ".xml"), response.StrSend)
                    response.Status = GResponseView.StatusEnum.SendRecv_ok
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    response.GBError = NewError("Handshake folder not reachable", config.HS2Directory.Value, ex.Message)
                End Try
            Else
                Dim server As String = config.HS2ServerName.Value & ":" & config.HS2ServerPort
                Try
                    Using client As New TcpClient()
                        client.ReceiveTimeout = 30000
                        client.Connect(config.HS2ServerName.Value, config.HS2ServerPort)
                        Dim bytes() As Byte = Encoding.UTF8.GetBytes(response.StrSend)
                        client.GetStream().Write(bytes, 0, bytes.Length)
                        client.Client.Shutdown(SocketShutdown.Send)
                        response.StrResponse = New StreamReader(client.GetStream(), Encoding.UTF8).ReadToEnd()
                    End Using
                    Dim xml As XElement = XElement.Parse(response.StrResponse)
                    If xml.<Error>.Any() Then
                        response.Status = GResponseView.StatusEnum.Refused
                        response.GBError = NewError(xml.<Error>.Value, server, "")
                    Else
                        Answer = GHSHData.FromXml(xml, response.StrResponse)
                        response.Status = GResponseView.StatusEnum.SendRecv_ok
                    End If
                Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is XmlException
                    response.Status = If(response.StrResponse = "", GResponseView.StatusEnum.Send_failed, GResponseView.StatusEnum.Recv_failed)
                    response.GBError = NewError("Handshake server not reachable", server, ex.Message)
                End Try
            End If
            response.ElapsedMilliSeconds = watch.ElapsedMilliseconds
            Return response
        End Function

        Friend Shared Function NewError(ByVal Text As String, ByVal Info As String, ByVal System As String) As GError
            Dim gerror As New GError
            gerror.InitWithString(Text, GDeclaration.EErrorLevel.ElError, "GHS2Request", "Send", Info, System)
            Return gerror
        End Function

        ''' <summary>
        ''' Sends and reports the outcome as the library's ValidationView (Value, ErrorCode,
        ''' ErrorMessage). That type belongs to the library that loads this one, so it is made by
        ''' name.
        ''' </summary>
        Public Function SendWithInfo() As Object
            Dim response As GResponseView = Send(True)
            Dim view As Object = Activator.CreateInstance(Type.GetType("GSDControl.ValidationView, GSDControl", True))
            view.Value = response.Status = GResponseView.StatusEnum.SendRecv_ok
            If response.GBError IsNot Nothing Then
                view.ErrorMessage = response.GBError.Message.Message
                view.ErrorCode = response.GBError.Info
            End If
            Return view
        End Function

        Public Function GetAnswer() As GHSHData
            Return Answer
        End Function

        ''' <summary>Whether the server can be reached.</summary>
        Public Function Test() As Boolean
            Dim config As GACHS2G7Config = GACHS2G7Config.Find(CompanyCode)
            If config Is Nothing Then Return False
            If config.HS2TransmitType = GGlobal.EACHS2TransmitType.Directory Then Return Directory.Exists(GGBasic.LocalPath(config.HS2Directory.Value))
            Return GGlobal.IsAlive(config.HS2ServerName.Value, config.HS2ServerPort).Status = GResponseView.StatusEnum.SendRecv_ok
        End Function

        Public Overrides Function ToString() As String
            Return "HS2Request " & CompanyCode
        End Function
    End Class

    ''' <summary>
    ''' The task side of the handshake client, which sends requests again after a failure.
    ''' </summary>
    Public Class GHS2TaskRequest
        Public Shared _RetryDelayFailedInSeconds As Integer = 30
        ''' <summary>The settings the task side sends with; Nothing when the company has none.</summary>
        Friend Shared Config As GACHS2G7Config

        ''' <summary>Starts the task side for the company: it reads the company's settings.</summary>
        Public Shared Sub Init(ByVal CompanyCode As String)
            Config = New GACHS2G7Config
            If Not Config.ReadConfig(New GBString(CompanyCode)) Then Config = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' The handshake settings of a company: how requests travel and to which server or folder.
    ''' </summary>
    Public Class GACHS2G7Config
        Public ReadOnly G7CompanyCode As New GBString
        Public HS2TransmitType As GGlobal.EACHS2TransmitType
        Public ReadOnly HS2ServerName As New GBString
        Public HS2ServerPort As Integer
        Public ReadOnly HS2Directory As New GBString

        ''' <summary>The company's settings from the G7 data (table HS2Config); False when it has none.</summary>
        Public Function ReadConfig(ByVal CompanyCode As GBString) As Boolean
            Dim rows As List(Of Object()) = GData.G7Database.Query("SELECT TransmitType, ServerName, ServerPort, Directory FROM HS2Config WHERE CompanyCode=@p0", CompanyCode.Value)
            If rows.Count = 0 Then Return False
            G7CompanyCode.Value = CompanyCode.Value
            HS2TransmitType = CType(CInt(rows(0)(0)), GGlobal.EACHS2TransmitType)
            HS2ServerName.Value = GData.G7Database.Text(rows(0)(1))
            HS2ServerPort = If(IsDBNull(rows(0)(2)), 0, CInt(rows(0)(2)))
            HS2Directory.Value = GData.G7Database.Text(rows(0)(3))
            Return True
        End Function

        ''' <summary>
        ''' The settings a request of the company uses: those the loading library hands out
        ''' (GSDControl.GGSDHS2.GetHandshakeConfig, which a forced config overrides), else the company's own.
        ''' </summary>
        Friend Shared Function Find(ByVal CompanyCode As String) As GACHS2G7Config
            Dim library As Type = Type.GetType("GSDControl.GGSDHS2, GSDControl")
            If library IsNot Nothing Then Return CType(library.GetMethod("GetHandshakeConfig").Invoke(Nothing, {CompanyCode}), GACHS2G7Config)
            Dim config As New GACHS2G7Config
            Return If(config.ReadConfig(New GBString(CompanyCode)), config, Nothing)
        End Function
    End Class

End Namespace
