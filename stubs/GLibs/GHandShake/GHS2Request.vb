' Stand-in for the maker's GHandShake assembly: a request to the handshake HS2 server (blacklist and
' whitelist records, inquiries) and its answer.
Imports GBasic

Namespace GHandShake

    ''' <summary>A permission (UPID) on a card, with its usage and credit counters.</summary>
    Public Class GPermission
        Public UPId As String = ""
        Public G7TicketCode As String = ""
        Public EndValidity As New GBDate
        Public Blocked As Boolean  ' a block of this permission alone
        Public PermissionUsed As Boolean
        Public bKnownTicketUsage As Boolean
        Public LastDate As New GBDate
        Public ReadOnly Days As New GCredit
        Public ReadOnly Time As New GCredit
        Public ReadOnly Points As New GCredit

        Public Function GetG7TicketCode() As String
            Return G7TicketCode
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

        Public Function Send(ByVal Wait As Boolean) As GResponseView
            Throw New NotImplementedException()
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
            Throw New NotImplementedException()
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

        Public Shared Sub Init(ByVal CompanyCode As String)
            Throw New NotImplementedException()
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

        Public Function ReadConfig(ByVal CompanyCode As GBString) As Boolean
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
