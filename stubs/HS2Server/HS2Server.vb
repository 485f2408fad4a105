' Stand-in for the HS2 handshake server: it listens on 127.0.0.1 at the port given, holds its cards in
' memory, seeded from the XML file given, and answers one request (XML) per connection from that state.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml

''' <summary>
''' The seed file: &lt;Cards&gt;&lt;Card UTID=""&gt; with &lt;Permission UPID="" Ticket="" End="" Used="true|false"
''' LastDate="" Duration|Time|Point="purchased used"/&gt; and &lt;Transaction Date="" UPID="" Area="" Gate=""
''' Checkpoint="" Direction="Entry|Exit"/&gt;. Blocks and recalls are kept as attributes of the card and of
''' its permissions.
''' </summary>
Module HS2Server
    Private Cards As XElement

    ''' <summary>A request the server refuses; its text goes back as the answer's Error.</summary>
    Private Class RefusedException
        Inherits Exception

        Public Sub New(ByVal Text As String)
            MyBase.New(Text)
        End Sub
    End Class

    Sub Main(ByVal args() As String)
        Cards = XElement.Load(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("HS2 server listening on 127.0.0.1:" & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Dim stream As NetworkStream = client.GetStream()
                    Dim request As String = New StreamReader(stream, Encoding.UTF8).ReadToEnd()
                    If request = "" Then Continue Do
                    Dim answer As XElement
                    Try
                        answer = Process(XElement.Parse(request))
                    Catch ex As Exception When TypeOf ex Is RefusedException OrElse TypeOf ex Is XmlException
                        answer = <HS2Answer><Error><%= ex.Message %></Error></HS2Answer>
                    End Try
                    Dim bytes() As Byte = Encoding.UTF8.GetBytes(answer.ToString(SaveOptions.DisableFormatting))
                    stream.Write(bytes, 0, bytes.Length)
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException
                    ' The client went away: nothing to answer.
                End Try
            End Using
        Loop
    End Sub

    ''' <summary>Applies the blacklist and whitelist records, then answers each inquiry.</summary>
    Private Function Process(ByVal Request As XElement) As XElement
        For Each record As XElement In Request.<Blacklist>
            Dim card As XElement = FindCard(record.<Whitelist>.<UTID>.Value)
            Dim targets As IEnumerable(Of XElement) = If(record.<Type>.Value = "DatacarrierBlocking", {card}, ListedPermissions(card, record.<Whitelist>(0)))
            For Each target As XElement In targets
                target.SetAttributeValue("Blocked", record.<Action>.Value = "Block")
                For Each name As String In {"Reason", "Message", "From", "To", "Expire"}
                    target.SetAttributeValue(name, record.Element(name)?.Value)
                Next
            Next
        Next
        For Each record As XElement In Request.<Whitelist>
            If record.<Action>.Value = "Recalled" Then
                For Each permission As XElement In ListedPermissions(FindCard(record.<UTID>.Value), record)
                    permission.SetAttributeValue("Recalled", True)
                Next
            End If
        Next
        Dim answer As XElement = <HS2Answer/>
        For Each inquiry As XElement In Request.<Inquiry>
            answer.Add(<Inquiry><Type><%= inquiry.<Type>.Value %></Type><%= Ticket(inquiry) %></Inquiry>)
        Next
        Return answer
    End Function

    Private Function FindCard(ByVal UTID As String) As XElement
        Dim card As XElement = Cards.<Card>.FirstOrDefault(Function(c) c.@UTID = UTID)
        If card Is Nothing Then Throw New RefusedException("Unknown card " & UTID)
        Return card
    End Function

    Private Function FindPermission(ByVal Card As XElement, ByVal UPID As String) As XElement
        Dim permission As XElement = Card.<Permission>.FirstOrDefault(Function(p) p.@UPID = UPID)
        If permission Is Nothing Then Throw New RefusedException("Unknown permission " & UPID & " on card " & Card.@UTID)
        Return permission
    End Function

    Private Function ListedPermissions(ByVal Card As XElement, ByVal Record As XElement) As List(Of XElement)
        Return Record.<UPID>.Select(Function(u) FindPermission(Card, u.Value)).ToList()
    End Function

    Private Function ParseDate(ByVal Text As String) As Date
        Return Date.Parse(Text, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The card as one inquiry asks for it.</summary>
    Private Function Ticket(ByVal Inquiry As XElement) As XElement
        Dim card As XElement = FindCard(Inquiry.<UTID>.Value)
        Dim type As String = Inquiry.<Type>.Value
        Dim upid As String = Inquiry.<UPID>.Value
        Dim answer As XElement = <Ticket><UTID><%= card.@UTID %></UTID></Ticket>
        Select Case type
            Case "Permission"
                answer.Add(<Status><%= If(card.@Blocked = "true", "Blocked", "Unblocked") %></Status>)
                For Each p As XElement In card.<Permission>
                    If p.@Recalled = "true" AndAlso Inquiry.<Status>.Value = "All_permission_on_datacarrier" Then Continue For
                    answer.Add(<Permission><UPID><%= p.@UPID %></UPID><Ticket><%= p.@Ticket %></Ticket><End><%= p.@End %></End>
                                   <Blocked><%= p.@Blocked = "true" %></Blocked></Permission>)
                Next
            Case "TicketUsage"
                For Each p As XElement In If(upid = "", card.<Permission>, {FindPermission(card, upid)})
                    answer.Add(<Permission><UPID><%= p.@UPID %></UPID><Used><%= p.@Used = "true" %></Used><LastDate><%= p.@LastDate %></LastDate></Permission>)
                Next
            Case "Transaction"
                For Each t As XElement In card.<Transaction>
                    Dim at As Date = ParseDate(t.@Date)
                    If Inquiry.<From>.Value <> "" AndAlso at.Date < ParseDate(Inquiry.<From>.Value).Date Then Continue For
                    If Inquiry.<To>.Value <> "" AndAlso at.Date > ParseDate(Inquiry.<To>.Value).Date Then Continue For
                    answer.Add(<Transaction><Date><%= at.ToString("yyyy-MM-dd") %></Date><Time><%= at.ToString("HH:mm:ss") %></Time>
                                   <UPID><%= t.@UPID %></UPID><Area><%= t.@Area %></Area><Gate><%= t.@Gate %></Gate>
                                   <Checkpoint><%= t.@Checkpoint %></Checkpoint><Direction><%= t.@Direction %></Direction></Transaction>)
                Next
            Case "Duration", "Time", "Point"
                Dim p As XElement = FindPermission(card, upid)
                Dim credit() As String = If(p.Attribute(type)?.Value, "0 0").Split(" "c)
                answer.Add(<Permission><UPID><%= upid %></UPID><CreditPurchased><%= credit(0) %></CreditPurchased><CreditUsed><%= credit(1) %></CreditUsed></Permission>)
            Case Else
                Throw New RefusedException("Unknown inquiry " & type)
        End Select
        Return answer
    End Function
End Module
