' Sends requests to a handshake server and reads its answers. The requests block, unblock, cancel
' or recall tickets and permissions, and inquire about permissions, usage, credit and
' transactions. Each operation builds a GHS2Request for a company code, adds blacklist, whitelist
' or inquiry records, sends it and, when an answer is needed, reads it through GetAnswer. Inquiry
' methods store the last answer, its permission and ticket-usage inquiries and the current ticket
' in instance fields. GetFirstPermission, GetNextPermission, GetPermission, GetNumberOfPermissions
' and SaveAllTransactions then read those fields, so an inquiry must run before them. The
' handshake configuration is cached in shared fields per company code, and Init must run before
' the trace methods.
Imports GHandShake.GHS2Request
Imports GBasicCS
Imports GHandShake
Imports GBasic
Imports GData

Public Class GGSDHS2

#Region "Declarations"

    ''' <summary>
    ''' Message domain passed to MMessage.FindMessage together with an ELabel value to fetch the
    ''' localized texts used for display messages, errors and report column titles.
    ''' </summary>
    Private Const MyDomain As Integer = 23

    ''' <summary>
    ''' Label identifiers inside MyDomain; each value is only used as a key for MMessage lookups.
    ''' </summary>
    Private Enum ELabel
        ERecycling = 1
        EHS2ServerNotAccessible = 2
        MsgPermissionCanceled = 3
        ColTicket = 4
        ColDate = 5
        ColTime = 6
        ColArea = 7
        ColGate = 8
        ColCheckpoint = 9
        ColEntry = 10
        ColExit = 11
        ColNotUsed = 12
    End Enum

    ''' <summary>
    ''' Answer of the most recent request that returned data; every inquiry method overwrites it,
    ''' and SaveAllTransactions serializes whatever it holds at that moment.
    ''' </summary>
    Private AnswerHSHData As GHSHData
    ''' <summary>
    ''' Permission inquiry from the last answer that contained one; GetNumberOfPermissions returns 0
    ''' while it is Nothing.
    ''' </summary>
    Private CurrentInquiryPermissions As GInquiry
    ''' <summary>
    ''' Ticket whose permissions GetFirstPermission, GetNextPermission and GetPermission walk; set
    ''' from the first ticket of the permission inquiry.
    ''' </summary>
    Private CurrentTicket As GHandShake.GTicket
    ''' <summary>
    ''' Ticket-usage inquiry filled only by GetAllPermissions; GetTicketUsage reads it to attach
    ''' usage data to each permission enumerated.
    ''' </summary>
    Private CurrentInquiryTicketUsage As GInquiry
    Private CurrentInquiryTransactions As GInquiry
    ''' <summary>
    ''' Trace writer created in Init; SaveTraceRequest, LogGError and WriteTrace dereference it, so
    ''' Init has to be called first.
    ''' </summary>
    Private _trace As GTrace

#End Region

#Region "Load ACHS2Config"

    ''' <summary>
    ''' Configuration forced through ForceConfighandshake; once set it is returned for every company
    ''' code and bypasses the cache below.
    ''' </summary>
    Private Shared _SpecialConfigHandshake As GACHS2G7Config
    ''' <summary>
    ''' Cached configuration for the company code last asked for; Nothing means it is not loaded yet
    ''' or the last read failed.
    ''' </summary>
    Private Shared _HandshakeConfig As GACHS2G7Config = Nothing

    ''' <summary>
    ''' Fixed far expiry used by ticket-level blocking and unblocking, so a datacarrier block has no
    ''' practical end.
    ''' </summary>
    Private Const _DateEndOfBlock As Date = #1/1/2030#

    ''' <summary>
    ''' Setting this makes GetHandshakeConfig ignore the company code and never read configuration
    ''' again until the field is replaced.
    ''' </summary>
    Public Shared Sub ForceConfighandshake(ByVal cfg As GACHS2G7Config)
        _SpecialConfigHandshake = cfg
    End Sub


    ''' <summary>
    ''' Returns the forced configuration if present. Otherwise it returns the cached one when its
    ''' company code matches, and else reads a fresh one. A failed ReadConfig leaves the cache at
    ''' Nothing, so the next call retries the read instead of reusing a broken object. Switching
    ''' between two company codes rereads the configuration on every switch because only one is
    ''' cached.
    ''' </summary>
    Public Shared Function GetHandshakeConfig(ByVal CompanyCode As String) As GACHS2G7Config
        If _SpecialConfigHandshake IsNot Nothing Then
            Return _SpecialConfigHandshake
        End If

        If _HandshakeConfig Is Nothing OrElse _HandshakeConfig.G7CompanyCode.Value <> CompanyCode Then
            _HandshakeConfig = New GACHS2G7Config
            If Not _HandshakeConfig.ReadConfig(New GBasic.GBString(CompanyCode)) Then
                _HandshakeConfig = Nothing
            End If
        End If

        Return _HandshakeConfig
    End Function


    ''' <summary>
    ''' Clears only the cached configuration; a configuration set by ForceConfighandshake stays in
    ''' effect.
    ''' </summary>
    Friend Shared Sub ResetHandshakeConfig()
        _HandshakeConfig = Nothing
    End Sub

#End Region

#Region "API individual blocking/unblocking"

    ''' <summary>
    ''' Block a ticket
    ''' </summary>
    ''' <param name="CompanyCode">Company Code</param>
    ''' <param name="coding">Chipcard type : Legic, Mifare...</param>
    ''' <param name="UTID">Universal Type Identifier</param>
    ''' <param name="BlockingReason">Blocking reason</param>
    ''' <param name="BlockingMessage">Blocking message</param>
    ''' <param name="From">Date when blocking</param>
    ''' <param name="TTo">Not used, the blocking lasts until the end date of block</param>
    ''' <returns>True if datacarrier is blocked</returns>
    Public Function BlockTicket(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String, ByVal BlockingReason As GHandShake.GGlobal.EACHS2BlockingReason, ByVal BlockingMessage As String, ByVal From As Date, ByVal TTo As Date) As Boolean
        ' Each call builds and sends its own request, so blocking several tickets means several
        ' round trips.
        Dim HS2request As New GHS2Request(CompanyCode)
        Dim HS2BlackRecord As New GHandShake.GBlackListRecord
        Dim HS2WhiteRecord As New GHandShake.GWhiteListRecord

        With HS2BlackRecord
            .Action = GHandShake.GGlobal.EACHS2Action.Block
            ' Both Expire and TTo get the fixed end-of-block date, which is why the TTo argument
            ' has no effect.
            .Expire.Value = _DateEndOfBlock
            .BlockingReason = BlockingReason
            .DisplayMessage = FormatBlockingmessage(BlockingMessage)
            ' A From of Date.MinValue becomes a null date instead of being sent as a real date.
            .From = DateOrMinValueToGBDate(From)
            .TTo.Value = _DateEndOfBlock
            .BlockingType = GHandShake.GGlobal.EACHS2BlockingType.DatacarrierBlocking
        End With

        With HS2WhiteRecord
            .SetCodingAndUTID(coding, UTID)
        End With

        ' The blacklist record refers to the datacarrier only through the attached whitelist
        ' record carrying coding and UTID; a ticket block adds no permission to it.
        HS2BlackRecord.WhitelistRecord = HS2WhiteRecord
        HS2request.AddBlacklistRecord(HS2BlackRecord)
        ' True only when Send reports success; no answer data is read or stored, so the instance
        ' fields stay untouched.
        Return HS2request.Send()
    End Function


    ''' <summary>
    ''' UnBlock a ticket
    ''' </summary>
    ''' <param name="CompanyCode">Company Code</param>
    ''' <param name="coding">Chipcard type : Legic, Mifare...</param>
    ''' <param name="UTID">Universal Type Identifier</param>
    ''' <returns>True if datacarrier is unblocked</returns>
    Public Function UnBlockTicket(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String) As Boolean
        ' Mirrors BlockTicket with the UnBlock action and EndOfBlocking reason; it sends no
        ' display message and no From date.
        Dim HS2request As New GHS2Request(CompanyCode)
        Dim HS2BlackRecord As New GHandShake.GBlackListRecord
        Dim HS2WhiteRecord As New GHandShake.GWhiteListRecord

        With HS2BlackRecord
            .Action = GHandShake.GGlobal.EACHS2Action.UnBlock
            .Expire.Value = _DateEndOfBlock
            .BlockingType = GHandShake.GGlobal.EACHS2BlockingType.DatacarrierBlocking
            .BlockingReason = GHandShake.GGlobal.EACHS2BlockingReason.EndOfBlocking
        End With

        With HS2WhiteRecord
            .SetCodingAndUTID(coding, UTID)
        End With

        With HS2BlackRecord
            ' TTo is set to the same fixed end-of-block date as the expiry, as in BlockTicket.
            .TTo.Value = _DateEndOfBlock
            .WhitelistRecord = HS2WhiteRecord
            HS2request.AddBlacklistRecord(HS2BlackRecord)
        End With

        Return HS2request.Send()
    End Function

    ''' <summary>
    ''' Add newline(\n) if there is no space in the first 17 characters within the message and
    ''' the char-length of each line does not exceed 35.
    ''' </summary>
    ''' <param name="msg">message to be add newline into</param>
    ''' <returns>message after adding newline</returns>
    Private Function FormatBlockingmessage(msg As String) As String
        ' Splits a blocking message into two display lines by inserting the two-character marker
        ' \n (VB does not treat it as an escape). A message already holding that marker is
        ' returned unchanged.
        Dim posNewline As Integer
        ' Trailing spaces are removed first, so they count neither toward the length test nor as a
        ' break point.
        msg = msg.TrimEnd(" "c)
        ' Up to 16 characters fit on one line and need no split.
        If msg.Length <= 16 OrElse msg.Contains("\n") Then
            Return msg
        End If
        ' Finds the last space among the first 17 characters (indices 0 to 16), the candidate
        ' position for the line break.
        posNewline = msg.Substring(0, 17).LastIndexOf(" "c)

        ' A hard cut at 16 is taken when there is no space, or when breaking at the space would
        ' leave more than 16 characters on the second line (length - pos - 1 > 16). Example
        ' "Blocked card please see office" (length 30): space at 12, and 30-12-1 = 17 > 16, so it
        ' becomes "Blocked card ple\nase see office".
        If (posNewline < 0) Or ((posNewline < 16) And (16 - posNewline - 1 > 32 - msg.Length)) Then
            Return msg.Substring(0, 16) + "\n" + msg.Substring(16)
        End If

        Return msg.Substring(0, posNewline) + "\n" + msg.Substring(posNewline + 1)
    End Function

    ''' <summary>
    ''' Block a permission
    ''' </summary>
    ''' <param name="CompanyCode">Company Code</param>
    ''' <param name="coding">Chipcard type : Legic, Mifare...</param>
    ''' <param name="UTID">Universal Type Identifier</param>
    ''' <param name="Upid">Permission Identifier</param>
    ''' <param name="BlockingReason">Blocking reason</param>
    ''' <param name="BlockingMessage">Blocking message</param>
    ''' <param name="From">Date when blocking</param>
    ''' <param name="TTo">Date for unblocking, use Date.MinValue for definitive blocking</param>
    ''' <returns>True if the permission of the ticket is blocked</returns>
    ''' <remarks>Typically used when credit product are sold to a customer who uses a pre-exisiting card</remarks>
    Public Function BlockPermission(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String, ByVal Upid As String, ByVal BlockingReason As GHandShake.GGlobal.EACHS2BlockingReason, ByVal BlockingMessage As String, ByVal From As Date, ByVal TTo As Date) As Boolean
        ' Same shape as BlockTicket, but the whitelist record carries the single permission to
        ' block, and the block type is PermissionBlocking.
        Dim HS2request As New GHS2Request(CompanyCode)

        Dim HS2blackRecord As New GHandShake.GBlackListRecord
        Dim HS2whiteRecord As New GHandShake.GWhiteListRecord
        With HS2blackRecord
            .Action = GHandShake.GGlobal.EACHS2Action.Block
            ' The expiry comes from the configured end date pushed to the end of that day, not
            ' from the fixed ticket constant.
            .Expire.Value = GDataGDGlobal_definst.GD.GDConfig.EndDate.EndOfDay()
            .BlockingReason = BlockingReason
            .DisplayMessage = FormatBlockingmessage(BlockingMessage)
            .From = DateOrMinValueToGBDate(From)
            ' Unlike BlockTicket, TTo is honoured; Date.MinValue turns into a null date.
            .TTo = DateOrMinValueToGBDate(TTo)
            .BlockingType = GHandShake.GGlobal.EACHS2BlockingType.PermissionBlocking
        End With

        With HS2whiteRecord
            .SetCodingAndUTID(coding, UTID)
            ' Only the UPId is filled on the permission; it identifies which permission of the
            ' datacarrier the block applies to.
            Dim Permission As New GHandShake.GPermission
            With Permission
                .UPId = Upid
            End With

            .AddPermission(Permission)
        End With

        HS2blackRecord.WhitelistRecord = HS2whiteRecord

        HS2request.AddBlacklistRecord(HS2blackRecord)
        Return HS2request.Send()
    End Function

    ''' <summary>
    ''' UnBlock a permission
    ''' </summary>
    ''' <param name="CompanyCode">Company Code</param>
    ''' <param name="coding">Chipcard type : Legic, Mifare...</param>
    ''' <param name="UTID">Universal Type Identifier</param>
    ''' <param name="UPID">Permission Identifier</param>
    ''' <returns>True if the permission of the ticket is unblocked</returns>
    Public Function UnBlockPermission(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String, ByVal UPID As String) As Boolean
        ' Counterpart of BlockPermission: UnBlock action, EndOfBlocking reason and no From, TTo or
        ' display message.
        Dim HS2request As New GHS2Request(CompanyCode)

        Dim HS2blackRecord As New GHandShake.GBlackListRecord
        Dim HS2whiteRecord As New GHandShake.GWhiteListRecord
        With HS2blackRecord
            .Action = GHandShake.GGlobal.EACHS2Action.UnBlock
            .Expire.Value = GDataGDGlobal_definst.GD.GDConfig.EndDate.EndOfDay()
            .BlockingReason = GHandShake.GGlobal.EACHS2BlockingReason.EndOfBlocking
            .BlockingType = GHandShake.GGlobal.EACHS2BlockingType.PermissionBlocking
        End With

        With HS2whiteRecord
            .SetCodingAndUTID(coding, UTID)
            Dim Permission As New GHandShake.GPermission
            With Permission
                .UPId = UPID
            End With

            .AddPermission(Permission)
        End With
        HS2blackRecord.WhitelistRecord = HS2whiteRecord

        HS2request.AddBlacklistRecord(HS2blackRecord)
        Return HS2request.Send()
    End Function

#End Region

#Region "Other API"

    ''' <summary>
    ''' Converts Date.MinValue into a null GBDate and any other value into a dated GBDate, so
    ''' callers can pass MinValue to mean that no date is given.
    ''' </summary>
    Private Function DateOrMinValueToGBDate(value As Date) As GBDate
        Dim x As New GBDate

        If value = Date.MinValue Then
            x.SetDateTimeNull()
        Else
            x.Value = value
        End If

        Return x
    End Function

    ''' <summary>
    ''' Get number of permission after Inquiry
    ''' </summary>
    ''' <returns>Number of permission</returns>
    ''' <remarks>Process after call method <seealso cref="GetAllPermissions">GetAllPermissions</seealso>.</remarks>
    Public Function GetNumberOfPermissions() As Integer
        ' Counts permissions only after a permission inquiry has produced a ticket; before any
        ' inquiry, or when the answer had no ticket, the result is 0.
        If CurrentInquiryPermissions IsNot Nothing Then
            If CurrentTicket IsNot Nothing Then
                Return CurrentTicket.GetNumberOfPermission
            Else
                Return 0
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Runs its own permission inquiry and maps the ticket's datacarrier status to the local enum.
    ''' Any send failure, missing answer, missing inquiry, missing ticket or ticket with zero UPIDs
    ''' gives Unknown rather than an error. It also replaces AnswerHSHData,
    ''' CurrentInquiryPermissions and CurrentTicket, so a later GetFirstPermission walks this
    ''' ticket.
    ''' </summary>
    Public Function IsDataCarrierBlocked(ByVal CompanyCode As String, DatacarrierId As DataCarrierIdView) As DataCarrierStatusEnum
        ' UTID and coding are both derived from the chip type; the UTID also uses the serial
        ' number.
        Dim utid As String = GHandShake.GGlobal.MakeUTID(DatacarrierId.ChipType, DatacarrierId.SerialNumber)
        Dim coding As GHandShake.GGlobal.EACHS2Coding = GHandShake.GGlobal.MakeCoding(DatacarrierId.ChipType)
        Dim request = New GHS2Request(CompanyCode)

        ' First inquiry to get ALL permission attached to the lead
        request.AddInquiryPermissions(coding, utid, GHandShake.GGlobal.EACHS2InquiryOption.Specific_permission Or GHandShake.GGlobal.EACHS2InquiryOption.Specific_blocked_status Or GHandShake.GGlobal.EACHS2InquiryOption.Specific_group_id, GHandShake.GGlobal.EACHS2InquiryPermissionStatus.All_permissions_characteristic)

        ' SendWithInfo returns a ValidationView; only its Value is checked here, and its error
        ' text is dropped.
        Dim vw As ValidationView = request.SendWithInfo()

        If vw.Value = False Then
            Return DataCarrierStatusEnum.Unknown
        End If

        AnswerHSHData = request.GetAnswer

        If AnswerHSHData Is Nothing Then
            Return DataCarrierStatusEnum.Unknown
        End If

        CurrentInquiryPermissions = AnswerHSHData.GetInquiry(GHandShake.GGlobal.EACHS2InquiryType.Permission)
        If CurrentInquiryPermissions Is Nothing Then
            Return DataCarrierStatusEnum.Unknown
        End If

        CurrentTicket = CurrentInquiryPermissions.GetFirstTicket
        If CurrentTicket Is Nothing OrElse CurrentTicket.NumberOfUPID = 0 Then
            Return DataCarrierStatusEnum.Unknown
        End If

        ' Any library status other than Blocked or Unblocked is reported as Unknown.
        Select Case CurrentTicket.DataCarrierStatus
            Case GHandShake.DataCarrierStatusEnum.Blocked
                Return DataCarrierStatusEnum.Blocked

            Case GHandShake.DataCarrierStatusEnum.Unblocked
                Return DataCarrierStatusEnum.Unblocked

            Case Else
                Return DataCarrierStatusEnum.Unknown
        End Select
    End Function

    '---------------------------------------------------------------------
    '---------------------------------------------------------------------
    ' Usage : Get a permission inside the HS2 Permission list
    ' Return true if the permission is furnished in the inquiry HS2
    ''' <summary>
    ''' Get a permission after Inquiry
    ''' </summary>
    ''' <param name="UPId">Universal Permission Identifier</param>
    ''' <param name="Permission">Output Permission information</param>
    ''' <returns>True if get permission correctly else False</returns>
    ''' <remarks>Process after call method <seealso cref="GetAllPermissions">GetAllPermissions</seealso>.</remarks>
    Public Function GetPermission(ByRef UPId As String, ByRef Permission As GHandShake.GPermission) As Boolean
        ' Needs a stored answer and current ticket from an earlier inquiry; without them it
        ' returns False at once.
        GetPermission = AnswerHSHData IsNot Nothing AndAlso CurrentTicket IsNot Nothing
        If GetPermission Then
            ' Linear scan through the ticket with the same GetFirstPermission/GetNextPermission
            ' calls the public enumerators use, stopping at the first UPId match.
            Dim HS2Permission As GHandShake.GPermission = CurrentTicket.GetFirstPermission
            While HS2Permission IsNot Nothing
                If HS2Permission.UPId = UPId Then
                    Permission = HS2Permission
                    Exit While
                End If
                HS2Permission = CurrentTicket.GetNextPermission
            End While

            ' The result depends on Permission after the scan, so callers should pass Nothing in
            ' to learn whether a match was found.
            GetPermission = Permission IsNot Nothing
        End If
    End Function

    ''' <summary>
    ''' Inquiry all permissions inside the block.
    ''' </summary>
    ''' <param name="CompanyCode">company Code</param>
    ''' <param name="coding">defined in GHandShake.GGlobal.EACHS2Coding</param>
    ''' <param name="UTID">universal Type Identifier of the Chipcard</param>
    ''' <returns>ValidationView with all permission on the datacarrier if valid UTID and ValidationView.value = true, else ValidationView.value = false</returns>
    ''' <remarks>This method is mean to be called before the list of permission is get through <seealso cref="GetFirstPermission">GetFirstPermission</seealso> or <seealso cref="GetNextPermission">GetNextPermission</seealso></remarks>
    Public Function GetAllPermissions(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String) As ValidationView
        Dim request = New GHS2Request(CompanyCode)

        ' Permission and ticket-usage inquiries travel in one request, so one round trip supplies
        ' both the permission list and the usage data GetTicketUsage later merges in.
        request.AddInquiryPermissions(coding, UTID, GHandShake.GGlobal.EACHS2InquiryOption.Specific_permission)
        request.AddInquiryTicketUsage(coding, UTID, GHandShake.GGlobal.EACHS2InquiryOption.Specific_permission)

        Dim vw As ValidationView = request.SendWithInfo()
        If vw.Value = False Then
            ' On a send failure the ValidationView from SendWithInfo is returned as is, keeping
            ' its error details, and no field is changed.
            Return vw
        End If

        AnswerHSHData = request.GetAnswer

        ' A successful send with no answer is still turned into Value = False for the caller.
        vw.Value = vw.Value AndAlso AnswerHSHData IsNot Nothing
        If vw.Value = True Then
            CurrentInquiryPermissions = AnswerHSHData.GetInquiry(GHandShake.GGlobal.EACHS2InquiryType.Permission)
            If CurrentInquiryPermissions IsNot Nothing Then
                CurrentTicket = CurrentInquiryPermissions.GetFirstTicket
            End If

            ' Stored so GetFirstPermission and GetNextPermission can attach PermissionUsed and
            ' LastDate to each permission they return.
            CurrentInquiryTicketUsage = AnswerHSHData.GetInquiry(GHandShake.GGlobal.EACHS2InquiryType.TicketUsage)
        End If

        Return vw

    End Function


    ''' <summary>
    ''' Get list the permissions of a Datacarrier with a defined status
    ''' </summary>
    ''' <param name="CompanyCode">company Code</param>
    ''' <param name="Coding">defined in GHandShake.GGlobal.EACHS2Coding</param>
    ''' <param name="UTID">universal Type Identifier of the Chipcard</param>
    ''' <param name="status">Status of permission (on DataCarrier or BackendAreaID)</param>
    ''' <returns>List of permission present on the datacarrier and suitable with status-filter</returns>
    Private Function GetPermissionList(ByVal CompanyCode As String, ByVal Coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String, ByVal status As GHandShake.GGlobal.EACHS2InquiryPermissionStatus) As GHandShake.GPermission()
        ' Returns Nothing on send failure, missing answer or missing permission inquiry, and an
        ' empty array when the ticket has no permissions; Recycle and CancelHandshake2Control
        ' treat these two results differently.
        Dim HS2Request = New GHS2Request(CompanyCode)
        Dim listPermissions As List(Of GHandShake.GPermission) = New List(Of GHandShake.GPermission)

        ' The status argument decides which permissions the server includes, for example only
        ' those on the datacarrier.
        HS2Request.AddInquiryPermissions(Coding, UTID, GHandShake.GGlobal.EACHS2InquiryOption.Specific_permission Or GHandShake.GGlobal.EACHS2InquiryOption.Specific_group_id, status)

        Dim Vw As ValidationView = HS2Request.SendWithInfo()
        If Vw.Value = False Then
            ' A send failure is recorded in GSDControlI.Error with the view's message and code
            ' before Nothing is returned.
            GSDControlI.Error.InitWithString(Vw.ErrorMessage, GBasic.GDeclaration.EErrorLevel.ElError, Me.GetType().ToString(), System.Reflection.MethodBase.GetCurrentMethod().Name, Vw.ErrorCode, "", 0, "")
            Return Nothing
        End If

        AnswerHSHData = HS2Request.GetAnswer()
        If AnswerHSHData Is Nothing Then
            Return Nothing
        End If

        CurrentInquiryPermissions = AnswerHSHData.GetInquiry(GHandShake.GGlobal.EACHS2InquiryType.Permission)
        If CurrentInquiryPermissions Is Nothing Then
            Return Nothing
        End If

        ' CurrentTicket may be Nothing here; GetFirstPermission then yields False and the method
        ' returns an empty array.
        CurrentTicket = CurrentInquiryPermissions.GetFirstTicket

        Dim permission As GHandShake.GPermission = Nothing
        ' Collects permissions through the public enumerators, so each element also gets the usage
        ' data available in CurrentInquiryTicketUsage.
        Dim bresult As Boolean = Me.GetFirstPermission(permission)
        While bresult
            listPermissions.Add(permission)

            bresult = Me.GetNextPermission(permission)
        End While

        Return listPermissions.ToArray
    End Function

    ''' <summary>
    ''' Get all transactions of a ticket
    ''' </summary>
    ''' <param name="CompanyCode">Company Code</param>
    ''' <param name="coding">chipcard coding (e.g. Legic, Mifare...)</param>
    ''' <param name="UTID">Universal Type Identifier</param>
    ''' <param name="From">Filter only the Transaction from this date</param>
    ''' <param name="TTo">Filter only the Transaction to this date</param>
    ''' <returns>True if sucessful</returns>
    Private Function GetAllTransactions(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String, Optional From As GBasic.GBDate = Nothing, Optional TTo As GBasic.GBDate = Nothing) As Boolean
        ' Fills CurrentInquiryTransactions and AnswerHSHData. MakeReportAllTransactions relies on
        ' that, because SaveAllTransactions serializes AnswerHSHData right after.
        Dim HS2Request = New GHS2Request(CompanyCode)
        ' From and TTo are optional; when omitted they are passed on as Nothing.
        HS2Request.AddInquiryTransactions(coding, UTID, GHandShake.GGlobal.EACHS2InquiryOption.Specific_CPA_ID Or GHandShake.GGlobal.EACHS2InquiryOption.Specific_Force_Status Or GHandShake.GGlobal.EACHS2InquiryOption.Specific_asset_Sorted, From, TTo, Nothing)

        GetAllTransactions = HS2Request.Send()
        AnswerHSHData = HS2Request.GetAnswer

        ' True requires all three: a successful send, an answer, and a transaction inquiry in that
        ' answer.
        GetAllTransactions = GetAllTransactions AndAlso (AnswerHSHData IsNot Nothing)
        If GetAllTransactions Then
            CurrentInquiryTransactions = AnswerHSHData.GetInquiry(GHandShake.GGlobal.EACHS2InquiryType.Transaction)

            GetAllTransactions = CurrentInquiryTransactions IsNot Nothing
        End If

    End Function


    ''' <summary>
    ''' Starts the walk over CurrentTicket's permissions and attaches usage data; an inquiry such as
    ''' GetAllPermissions must have set CurrentTicket first.
    ''' </summary>
    Public Function GetFirstPermission(ByRef HS2Permission As GHandShake.GPermission) As Boolean
        If CurrentTicket IsNot Nothing Then
            HS2Permission = CurrentTicket.GetFirstPermission()

            GetTicketUsage(HS2Permission)
        End If
        Return HS2Permission IsNot Nothing

    End Function

    ''' <summary>
    ''' Advances the same walk started by GetFirstPermission; once the ticket returns Nothing the
    ''' loop in callers ends.
    ''' </summary>
    Public Function GetNextPermission(ByRef HS2Permission As GHandShake.GPermission) As Boolean
        If CurrentTicket IsNot Nothing Then
            HS2Permission = CurrentTicket.GetNextPermission()

            GetTicketUsage(HS2Permission)
        End If
        Return HS2Permission IsNot Nothing

    End Function

    ''' <summary>
    ''' Copies usage data from the stored ticket-usage inquiry onto the given permission. It returns
    ''' False when the permission or the usage inquiry is missing, and callers ignore the value.
    ''' </summary>
    Private Function GetTicketUsage(ByRef HS2Permission As GHandShake.GPermission) As Boolean
        GetTicketUsage = (HS2Permission IsNot Nothing)

        If GetTicketUsage Then
            GetTicketUsage = CurrentInquiryTicketUsage IsNot Nothing
        End If

        If GetTicketUsage Then
            Dim ref As GHandShake.GPermission = CurrentInquiryTicketUsage.GetFirstPermission()
            ' If the first usage entry has no UPId, the answer is taken to mean nothing was used.
            ' The permission is marked unused with known usage, and no per-UPId lookup is done.
            If ref IsNot Nothing AndAlso String.IsNullOrEmpty(ref.UPId) Then
                HS2Permission.PermissionUsed = False
                HS2Permission.bKnownTicketUsage = True
                GetTicketUsage = True
            Else
                'Normal handling in other cases
                ref = CurrentInquiryTicketUsage.GetPermission(HS2Permission.UPId)
                ' When no usage entry matches the UPId, the permission keeps bKnownTicketUsage
                ' unchanged, so callers can tell that usage is unknown.
                If ref IsNot Nothing Then
                    HS2Permission.PermissionUsed = ref.PermissionUsed
                    HS2Permission.LastDate = ref.LastDate
                    HS2Permission.bKnownTicketUsage = True
                End If

            End If
        End If

    End Function


    ''' <summary>
    ''' Queries usage for one permission in a separate request and writes PermissionUsed, LastDate
    ''' and bKnownTicketUsage onto the passed object. It replaces AnswerHSHData but not
    ''' CurrentInquiryTicketUsage.
    ''' </summary>
    Public Function GetPermissionUsage(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String, ByVal HS2Permission As GHandShake.GPermission) As Boolean
        If HS2Permission Is Nothing Then
            Return False
        End If

        Dim HS2Request = New GHS2Request(CompanyCode)
        HS2Request.AddInquiryPermissionUsage(coding, UTID, HS2Permission.UPId, GHandShake.GGlobal.EACHS2InquiryOption.None)
        GetPermissionUsage = HS2Request.Send()

        AnswerHSHData = HS2Request.GetAnswer
        GetPermissionUsage = GetPermissionUsage AndAlso (AnswerHSHData IsNot Nothing)

        If GetPermissionUsage Then
            Dim Usage As GInquiry = AnswerHSHData.GetInquiry(GHandShake.GGlobal.EACHS2InquiryType.TicketUsage)
            ' True from here on means the usage inquiry came back; whether data was attached shows
            ' in bKnownTicketUsage, since a missing UPId entry still leaves the result True.
            GetPermissionUsage = Usage IsNot Nothing

            If GetPermissionUsage Then
                Dim ref As GHandShake.GPermission = Usage.GetPermission(HS2Permission.UPId)
                If ref IsNot Nothing Then
                    HS2Permission.PermissionUsed = ref.PermissionUsed
                    HS2Permission.LastDate = ref.LastDate
                    HS2Permission.bKnownTicketUsage = True
                End If
            End If


        End If
    End Function

    Public Function GetCredit(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String, ByVal UPID As String, PermissionType As GData.GDeclaration.ETicketPermissionType, ByRef CreditPurchased As Integer, ByRef CreditUsed As Integer) As Boolean
        ' Maps the permission type to the matching credit inquiry, sends it, and copies the
        ' purchased and used amounts from that inquiry's entry for the UPID.
        Dim InquiryType As GHandShake.GGlobal.EACHS2InquiryType

        Select Case PermissionType
            Case GData.GDeclaration.ETicketPermissionType.Duration_of_granted_tickets
                InquiryType = GHandShake.GGlobal.EACHS2InquiryType.Duration

            Case GData.GDeclaration.ETicketPermissionType.Time_of_granted_tickets
                InquiryType = GHandShake.GGlobal.EACHS2InquiryType.Time

            Case GData.GDeclaration.ETicketPermissionType.Points_of_granted_tickets
                InquiryType = GHandShake.GGlobal.EACHS2InquiryType.Point

            ' Permission types without credit return False before any request is built, and the
            ' ByRef outputs keep their incoming values.
            Case Else
                Return False
        End Select

        Dim HS2Request = New GHS2Request(CompanyCode)
        HS2Request.AddInquiryCredit(InquiryType, coding, UTID, UPID, GHandShake.GGlobal.EACHS2InquiryOption.None)

        If HS2Request.Send() = False Then
            Return False
        End If

        AnswerHSHData = HS2Request.GetAnswer()
        If (AnswerHSHData Is Nothing) Then
            Return False
        End If

        ' The inquiry is read back with the same type used in the request, so the answer section
        ' matches the credit kind asked for.
        Dim Inquiry As GInquiry = AnswerHSHData.GetInquiry(InquiryType)
        If (Inquiry Is Nothing) Then
            Return False
        End If

        Dim Permission As GHandShake.GPermission = Inquiry.GetPermission(UPID)
        If (Permission Is Nothing) Then
            Return False
        End If

        ' The field group read (Days, Time or Points) follows the same mapping as the first Select
        ' Case, so outputs always match the inquiry that was sent.
        Select Case PermissionType
            Case GData.GDeclaration.ETicketPermissionType.Duration_of_granted_tickets
                CreditPurchased = Permission.Days.Purchased
                CreditUsed = Permission.Days.Used

            Case GData.GDeclaration.ETicketPermissionType.Time_of_granted_tickets
                CreditPurchased = Permission.Time.Purchased
                CreditUsed = Permission.Time.Used

            Case GData.GDeclaration.ETicketPermissionType.Points_of_granted_tickets
                CreditPurchased = Permission.Points.Purchased
                CreditUsed = Permission.Points.Used
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Cancel a permission of a ticket
    ''' </summary>
    ''' <param name="CompanyCode">Company Code</param>
    ''' <param name="coding">chipcard coding (e.g. Legic, Mifare...)</param>
    ''' <param name="UTID">Universal Type Identifier</param>
    ''' <param name="UPID">Universal Permission Identifier</param>
    ''' <param name="EndValidity">End date of validity</param>
    ''' <returns>True if sucessful</returns>
    Public Function CancelPermission(ByVal CompanyCode As String, ByVal coding As GHandShake.GGlobal.EACHS2Coding, ByVal UTID As String, ByVal UPID As String, ByVal EndValidity As Date) As Boolean
        ' Does nothing and returns False when handshake control is switched off or no
        ' configuration can be loaded for the company.
        If Not GGlobal.GSDControlI.bHS2Control Then
            Return False
        End If

        If GGSDHS2.GetHandshakeConfig(CompanyCode) Is Nothing Then Return False

        ' Prepare white record
        Dim HS2WhiteRecord As New GHandShake.GWhiteListRecord
        HS2WhiteRecord.SetCodingAndUTID(coding, UTID)
        Dim HS2Perm As New GHandShake.GPermission
        HS2Perm.UPId = UPID
        HS2WhiteRecord.AddPermission(HS2Perm)

        'Prepare black record
        Dim HS2BlackRecord As New GHandShake.GBlackListRecord
        With HS2BlackRecord
            .WhitelistRecord = HS2WhiteRecord
            ' The block starts today and both its end and the record expiry are the given end of
            ' validity, so the permission stays blocked until that date.
            .From.Value = Date.Today
            .TTo.Value = EndValidity
            .Action = GHandShake.GGlobal.EACHS2Action.Block
            .Expire.Value = EndValidity
            .BlockingType = GHandShake.GGlobal.EACHS2BlockingType.PermissionBlocking
            .BlockingReason = GHandShake.GGlobal.EACHS2BlockingReason.PermissionCanceled
            ' The display message is the localized "permission canceled" text, not a
            ' caller-supplied one, so it is not passed through FormatBlockingmessage.
            .DisplayMessage = MMessage.FindMessage(MyDomain, ELabel.MsgPermissionCanceled)
        End With
        Dim request As New GHandShake.GHS2Request(CompanyCode)
        request.AddBlacklistRecord(HS2BlackRecord)
        ' Send(False) returns a GResponseView instead of a Boolean, which gives access to the
        ' status and error details used below.
        Dim BResponse As GHandShake.GResponseView = request.Send(False)
        If BResponse.Status = GHandShake.GResponseView.StatusEnum.SendRecv_ok Then
            Return True
        Else
            ' The server error's message, info and system text go to GSDControlI.Error when
            ' present; otherwise an empty error entry is still recorded, so the failure is logged
            ' either way.
            If BResponse.GBError IsNot Nothing Then
                GSDControlI.Error.InitWithString(BResponse.GBError.message.Message, GBasic.GDeclaration.EErrorLevel.ElError, Me.GetType().ToString(), System.Reflection.MethodBase.GetCurrentMethod().Name, BResponse.GBError.Info, BResponse.GBError.System, 0, "")
            Else
                GSDControlI.Error.InitWithString("", GBasic.GDeclaration.EErrorLevel.ElError, Me.GetType().ToString(), System.Reflection.MethodBase.GetCurrentMethod().Name, "", "", 0, "")
            End If
            Return False
        End If

    End Function

    ''' <summary>
    ''' Cancels one permission of the ticket given by a full serial number. If RTicket has no UPID,
    ''' the permission is found by matching its ticket code among the permissions on the
    ''' datacarrier.
    ''' </summary>
    Public Function CancelHandshake2Control(ByVal CompanyCode As String, ByVal serialNumberFull As String, RTicket As GDevice.GRTicketCode) As GDevice.GDeclaration.ERequestStatus
        Dim hs2req As GHS2Request
        Dim blackRecord As New GHandShake.GBlackListRecord
        Dim whiteRecord As New GHandShake.GWhiteListRecord
        Dim listPermission As GHandShake.GPermission()

        ' NotImplemented tells the caller that handshake cancellation is not available, either
        ' because control is off or because no configuration exists.
        If Not GGlobal.GSDControlI.bHS2Control Then
            Return GDevice.GDeclaration.ERequestStatus.NotImplemented
        End If

        If GGSDHS2.GetHandshakeConfig(CompanyCode) Is Nothing Then
            Return GDevice.GDeclaration.ERequestStatus.NotImplemented
        End If

        'determine the blacklist record
        hs2req = New GHS2Request(CompanyCode)


        With blackRecord
            .Action = GHandShake.GGlobal.EACHS2Action.Block
            ' The expiry is the configured end date at end of day; TTo is copied from it further
            ' down, so the block lasts until then.
            .Expire.Value = GDataGDGlobal_definst.GD.GDConfig.EndDate.EndOfDay()
            .BlockingType = GHandShake.GGlobal.EACHS2BlockingType.PermissionBlocking
            .BlockingReason = GHandShake.GGlobal.EACHS2BlockingReason.PermissionCanceled
            .DisplayMessage = MMessage.FindMessage(MyDomain, ELabel.MsgPermissionCanceled)
        End With

        With whiteRecord
            ' Coding and UTID are decoded from the full serial number here; the inquiry below
            ' reads them back from whiteRecord, so this step must come first.
            .SetCodingAndUTID(serialNumberFull)
        End With


        If RTicket.PermissionUPID = "" Then
            'specify no Permission UPID
            listPermission = GetPermissionList(CompanyCode, whiteRecord.Coding, whiteRecord.UTID, GHandShake.GGlobal.EACHS2InquiryPermissionStatus.All_permission_on_datacarrier)
            If listPermission Is Nothing OrElse listPermission.Length = 0 Then
                Return GDevice.GDeclaration.ERequestStatus.Permission_canceling_problem
            End If

            Dim bfound As Boolean = False
            For Each gperm As GHandShake.GPermission In listPermission

                ' The first permission whose ticket code equals RTicket.TicketCode is canceled.
                ' Its UPID is written back into RTicket, so the caller sees which permission was
                ' chosen even if the send later fails.
                If gperm.GetG7TicketCode = RTicket.TicketCode Then
                    Dim HS2Perm As New GHandShake.GPermission
                    HS2Perm.UPId = gperm.UPId
                    RTicket.PermissionUPID = gperm.UPId

                    whiteRecord.AddPermission(HS2Perm)
                    bfound = True
                    Exit For
                End If
            Next

            If bfound = False Then
                Return GDevice.GDeclaration.ERequestStatus.Permission_canceling_problem
            End If
        Else
            Dim HS2Perm As New GHandShake.GPermission
            HS2Perm.UPId = RTicket.PermissionUPID

            whiteRecord.AddPermission(HS2Perm)
        End If


        With blackRecord
            .WhitelistRecord = whiteRecord
            .From.Value = Date.Today
            ' TTo takes the already-set expiry, so the block lasts as long as the record is valid.
            .TTo.Value = blackRecord.Expire.Value
        End With

        hs2req.AddBlacklistRecord(blackRecord)
        ' Only a Boolean success is checked; no error details are recorded here, unlike
        ' CancelPermission.
        If Not hs2req.Send() Then
            Return GDevice.GDeclaration.ERequestStatus.Request_failed
        End If


        Return GDevice.GDeclaration.ERequestStatus.Permission_canceled_successfully
    End Function

    ''' <summary>
    ''' Init Handshake : log file created by designer program
    ''' </summary>
    ''' <returns>True if successful</returns>
    Public Shadows Function Init() As Boolean
        ' Creates the trace writer that the trace methods below depend on; a GGSDHS2 used without
        ' Init has no trace.
        _trace = New GTrace(TraceSourceEnum.Handshake2)
        Dim strCurrentAppName As String = Process.GetCurrentProcess.ProcessName.ToLower
        ' The task-request setup runs only when the current process name contains one of these two
        ' strings, compared in lower case.
        If strCurrentAppName.Contains("gtskprinting") OrElse strCurrentAppName.Contains("testhandshake") Then
            GHS2TaskRequest.Init(GDataGDGlobal_definst.GD.CompanyCode.Value)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Try to get online some data from Handshake
    ''' </summary>
    ''' <returns>True when success and error message : if network is down, credential are not good...</returns>
    Public Function NewCheckOnlineServer(ByVal CompanyCode As String) As ValidationView
        ' Tests reachability of the configured handshake server: a socket ping for TCP transport,
        ' and a request test otherwise.
        Dim HS2Config As GHandShake.GACHS2G7Config = GetHandshakeConfig(CompanyCode)
        Dim Vw As ValidationView

        If HS2Config Is Nothing Then
            ' With no configuration the view is False with no message and no error is recorded.
            Return New ValidationView(False)
        End If
        Dim bIsHS2ServerAvailable As Boolean

        If HS2Config.HS2TransmitType = GHandShake.GGlobal.EACHS2TransmitType.TCP_IP_socket Then
            Dim AliveResponse As GResponseView = GHandShake.GGlobal.IsAlive(HS2Config.HS2ServerName.Value, HS2Config.HS2ServerPort)
            bIsHS2ServerAvailable = (AliveResponse.Status = GResponseView.StatusEnum.SendRecv_ok)
        Else
            'add connect to directory test-->can not check exact
            Dim Requesttest As New GHS2Request(CompanyCode)
            ' For non-socket transports the check is GHS2Request.Test instead of a network ping.
            bIsHS2ServerAvailable = Requesttest.Test
        End If


        If bIsHS2ServerAvailable Then
            Return New ValidationView(True)
        Else
            Dim strServerInfo As String
            ' The error detail shows the directory path for directory transport and host:port for
            ' every other transport type.
            If HS2Config.HS2TransmitType = GHandShake.GGlobal.EACHS2TransmitType.Directory Then
                strServerInfo = HS2Config.HS2Directory.Value
            Else
                strServerInfo = HS2Config.HS2ServerName.Value & ":" & HS2Config.HS2ServerPort.ToString

            End If

            Vw = New ValidationView(False, MMessage.FindMessage(MyDomain, ELabel.EHS2ServerNotAccessible))

            ' Besides returning the localized message in the view, the failure is recorded in
            ' GSDControlI.Error with the server info as detail.
            GSDControlI.Error.Init(MMessage, MyDomain, ELabel.EHS2ServerNotAccessible, GBasic.GDeclaration.EErrorLevel.ElError, Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name, strServerInfo, "", 0, "")

            Return Vw
        End If
    End Function

    ''' <summary>
    ''' Save all transactions of the ticket into a XML file
    ''' </summary>
    ''' <param name="FileName">XML file's name used to save transactions</param>
    ''' <returns>True if saved successful</returns>
    Public Function SaveAllTransactions(ByRef FileName As String) As Boolean
        ' Serializes the last stored answer plus a translation node, parses that XML string back
        ' into a fresh node, and saves the result to FileName. It needs AnswerHSHData from an
        ' earlier request, normally GetAllTransactions.
        Dim XmlAnswer As New GBXMLNode
        Dim SaveOK As Boolean = False

        Dim AnswerNode = AnswerHSHData.ConvertToXMLNode

        ' The translation node carries the localized column titles next to the answer data in the
        ' saved file.
        AnswerNode.AddChild(CreateTranslationNode())
        If AnswerNode IsNot Nothing Then
            Dim strHS2 As String = AnswerNode.ConvertToXMLString
            ' The string round trip gives a standalone node that can be saved; a parse failure
            ' stops the save and the result is False.
            SaveOK = XmlAnswer.ConvertFromXMLString(strHS2)
            If SaveOK = True Then
                SaveOK = XmlAnswer.Save(FileName)
            End If
        End If

        Return SaveOK
    End Function

    ''' <summary>
    ''' Create xml node for translate column title of transaction used by XSL 
    ''' </summary>
    ''' <returns>Xml node for translate column title of transaction used by xsl</returns>
    Private Function CreateTranslationNode() As GBXMLNode
        ' Builds a Translation element with one child per report column; the element names stay
        ' fixed while each value is the localized label from MyDomain.
        Dim TransNode As New GBXMLNode
        Dim TicketHistory As New GBXMLNode
        Dim DateHis As New GBXMLNode
        Dim TimeHis As New GBXMLNode
        Dim Area As New GBXMLNode
        Dim Gate As New GBXMLNode
        Dim CheckPoint As New GBXMLNode
        Dim Entry As New GBXMLNode
        Dim ExitHis As New GBXMLNode
        Dim NotUsed As New GBXMLNode

        TransNode.Name = "Translation"

        TicketHistory.Name = "TicketHistory"
        TicketHistory.Value = MMessage.FindMessage(MyDomain, ELabel.ColTicket)
        TransNode.AddChild(TicketHistory)

        DateHis.Name = "Date"
        DateHis.Value = MMessage.FindMessage(MyDomain, ELabel.ColDate)
        TransNode.AddChild(DateHis)

        TimeHis.Name = "Time"
        TimeHis.Value = MMessage.FindMessage(MyDomain, ELabel.ColTime)
        TransNode.AddChild(TimeHis)

        Area.Name = "Area"
        Area.Value = MMessage.FindMessage(MyDomain, ELabel.ColArea)
        TransNode.AddChild(Area)

        Gate.Name = "Gate"
        Gate.Value = MMessage.FindMessage(MyDomain, ELabel.ColGate)
        TransNode.AddChild(Gate)

        CheckPoint.Name = "Checkpoint"
        CheckPoint.Value = MMessage.FindMessage(MyDomain, ELabel.ColCheckpoint)
        TransNode.AddChild(CheckPoint)

        Entry.Name = "Entry"
        Entry.Value = MMessage.FindMessage(MyDomain, ELabel.ColEntry)
        TransNode.AddChild(Entry)

        ExitHis.Name = "Exit"
        ExitHis.Value = MMessage.FindMessage(MyDomain, ELabel.ColExit)
        TransNode.AddChild(ExitHis)

        NotUsed.Name = "NotUsed"
        NotUsed.Value = MMessage.FindMessage(MyDomain, ELabel.ColNotUsed)
        TransNode.AddChild(NotUsed)
        Return TransNode
    End Function


    ''' <summary>
    ''' Recycles a card in two steps. First each permission on the datacarrier is blocked with the
    ''' localized recycling message and no From or TTo dates. Then one request recalls all those
    ''' permissions through whitelist records.
    ''' </summary>
    Public Function Recycle(ByVal CompanyCode As String, ByVal chipId As GDevice.GDeclaration.EChipType, ByVal serialNumber As String) As Boolean
        If GetHandshakeConfig(CompanyCode) Is Nothing Then Return False

        Dim coding As GHandShake.GGlobal.EACHS2Coding = GHandShake.GGlobal.MakeCoding(chipId)
        Dim UTID As String = GHandShake.GGlobal.MakeUTID(chipId, serialNumber)
        Dim ret As Boolean
        Dim listPermissionToCancel As GHandShake.GPermission()

        listPermissionToCancel = GetPermissionList(CompanyCode, coding, UTID, GHandShake.GGlobal.EACHS2InquiryPermissionStatus.All_permission_on_datacarrier)
        ' Nothing means the inquiry failed; an empty list means nothing needs canceling and counts
        ' as success.
        If listPermissionToCancel Is Nothing Then
            Return False
        End If
        If listPermissionToCancel.Length = 0 Then
            'Là thẻ ổng mua 1 credit, chưa dùng, ko in thẻ với mình đâu . 
            Return True
        End If

        Dim warningMsg As String = MMessage.FindMessage(MyDomain, ELabel.ERecycling)
        For Each perm In listPermissionToCancel
            ' Date.MinValue for both dates becomes null From and TTo through
            ' DateOrMinValueToGBDate. The first failing block stops the loop, and later
            ' permissions stay unblocked.
            ret = BlockPermission(CompanyCode, coding, UTID, perm.UPId, GHandShake.GGlobal.EACHS2BlockingReason.PermissionCanceled, warningMsg, Date.MinValue, Date.MinValue)
            If ret = False Then
                Return False
            End If
        Next
        ' All recall records go into a single request, so the recall is one round trip however
        ' many permissions there are.
        Dim req As New GHS2Request(CompanyCode)
        For Each perm In listPermissionToCancel
            Dim HS2WhiteRecord = New GHandShake.GWhiteListRecord
            HS2WhiteRecord.Action = GHandShake.GGlobal.EACHS2Action.Recalled
            HS2WhiteRecord.SetCodingAndUTID(coding, UTID)
            Dim HS2Perm As GHandShake.GPermission = New GHandShake.GPermission()
            HS2Perm.UPId = perm.UPId
            ' The whitelist records get a fixed expiry already in the past.
            HS2WhiteRecord.Expire = New GBDate(New Date(2010, 1, 1))
            HS2WhiteRecord.AddPermission(HS2Perm)
            req.AddWhitelistRecord(HS2WhiteRecord)
        Next

        req.Send(False)

        Return True
    End Function


    ''' <summary>
    ''' Fetches the ticket's transactions, writes them as XML under the designreport\hsh2 folder
    ''' below G7Path, and returns the path of the HTML file next to it in Report. This method writes
    ''' only the XML.
    ''' </summary>
    Public Function MakeReportAllTransactions(ByRef Report As String, ByVal CompanyCode As String, ByVal serialNumberFull As String, Optional From As GBasic.GBDate = Nothing, Optional TTo As GBasic.GBDate = Nothing) As Boolean
        Dim Coding As GHandShake.GGlobal.EACHS2Coding
        Dim UTID As String

        ' Both the UTID and the coding are decoded from the full serial number.
        UTID = GHandShake.GGlobal.MakeUTID(serialNumberFull)
        Coding = GHandShake.GGlobal.MakeCoding(serialNumberFull)
        ' The transactions must be loaded first, because SaveAllTransactions serializes the answer
        ' that GetAllTransactions stores.
        If Not GetAllTransactions(CompanyCode, Coding, UTID, From, TTo) Then
            Return False
        End If

        'Save transactions into a XML file
        Dim FileXml As String = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.G7Path, "designreport\hsh2\hs2.xml")
        If Not SaveAllTransactions(FileXml) Then
            Return False
        End If

        Report = GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.G7Path, "designreport\hsh2\hs2.html")

        Return True

    End Function

#Region "Trace HS2"
    ''' <summary>
    ''' Writes one trace entry per request. The level is Info for SendRecv_ok and Warning otherwise,
    ''' and elapsed time is shown in seconds with one decimal (1534 ms gives 1.5 s).
    ''' </summary>
    Public Sub SaveTraceRequest(ByVal HS2Config As GHandShake.GACHS2G7Config, ByVal hsreq As GHandShake.GRequest, ByVal Response As GHandShake.GResponseView)
        Dim LevelTrace As GBasicCS.TraceLevel
        If (Response.Status = GResponseView.StatusEnum.SendRecv_ok) Then
            LevelTrace = GBasicCS.TraceLevel.Info
        Else
            LevelTrace = GBasicCS.TraceLevel.Warning
        End If

        ' When a response string exists, both sent and received XML are logged; without one the
        ' entry is always a Warning with only the sent XML.
        If Not String.IsNullOrEmpty(Response.StrResponse) Then
            'save success request
            _trace.Print(LevelTrace, String.Format("{0} in {1:F1} s", hsreq, Response.ElapsedMilliSeconds / 1000) & vbCrLf & "XML_Send:" & Response.StrSend & vbCrLf & "XML_Recv:" & Response.StrResponse)
        Else
            _trace.Print(GBasicCS.TraceLevel.Warning, String.Format("Send <{0}> : No Response from handshake server", hsreq) & vbCrLf & "XML_Send:" & Response.StrSend)
        End If

    End Sub

    ''' <summary>
    ''' Logs message, info and system text of the error as one Warning line; a Nothing error writes
    ''' nothing.
    ''' </summary>
    Public Sub LogGError(ByVal gerror As GBasic.GError)
        If gerror IsNot Nothing Then
            _trace.Print(GBasicCS.TraceLevel.Warning, gerror.message.Message & " " & gerror.Info & " " & gerror.System)

        End If

    End Sub

    ''' <summary>
    ''' Thin pass-through to the trace writer created in Init.
    ''' </summary>
    Public Sub WriteTrace(ByVal level As GBasicCS.TraceLevel, ByVal msg As String)
        _trace.Print(level, msg)
    End Sub
    ''' <summary>
    ''' Formatting overload; format and args are handed to the trace writer unchanged.
    ''' </summary>
    Public Sub WriteTrace(ByVal level As GBasicCS.TraceLevel, ByVal format As String, ByVal ParamArray args() As Object)
        _trace.Print(level, format, args)
    End Sub
#End Region

#End Region

End Class
