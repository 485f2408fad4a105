' Stand-in for the maker's GHandShake assembly (client of the handshake HS2 server): start-up, the
' handshake enums and the card identity (coding and UTID) built from a keycard's chip and serial.
Imports GBasic
Imports GDevice.GDeclaration

Namespace GHandShake

    Public Class GGHandShake
        ''' <summary>Start-up of the handshake client; nothing in it can fail.</summary>
        Public Shared Function Init() As Boolean
            Return True
        End Function
    End Class

    Public Enum DataCarrierStatusEnum
        Unknown = 0
        Blocked = 1
        Unblocked = 2
    End Enum

    Public Class GGlobal
        ''' <summary>The coding of a card: its chip type number.</summary>
        Public Enum EACHS2Coding
            NoCoding = 0
        End Enum

        Public Enum EACHS2Action
            Block = 1
            UnBlock = 2
            Recalled = 3
        End Enum

        Public Enum EACHS2BlockingReason
            EndOfBlocking = 0
            PermissionCanceled = 1
        End Enum

        Public Enum EACHS2BlockingType
            DatacarrierBlocking = 1
            PermissionBlocking = 2
        End Enum

        <Flags>
        Public Enum EACHS2InquiryOption
            None = 0
            Specific_permission = 1
            Specific_blocked_status = 2
            Specific_group_id = 4
            Specific_CPA_ID = 8
            Specific_Force_Status = 16
            Specific_asset_Sorted = 32
        End Enum

        Public Enum EACHS2InquiryPermissionStatus
            All_permissions_characteristic = 0
            All_permission_on_datacarrier = 1
        End Enum

        Public Enum EACHS2InquiryType
            Permission = 1
            TicketUsage = 2
            Transaction = 3
            Duration = 4
            Time = 5
            Point = 6
        End Enum

        Public Enum EACHS2TransmitType
            TCP_IP_socket = 1
            Directory = 2
        End Enum

        Private Shared SerialNumberOnly As Boolean

        ''' <summary>
        ''' In serial-number-only mode the UTID is the serial number alone, without the chip type.
        ''' </summary>
        Public Shared Sub SetModeSerialNumberOnly(ByVal Enabled As Boolean)
            SerialNumberOnly = Enabled
        End Sub

        ''' <summary>
        ''' The card id on the handshake server: the chip type in two hexadecimal digits followed by
        ''' the serial number in capitals.
        ''' </summary>
        Public Shared Function MakeUTID(ByVal ChipType As EChipType, ByVal SerialNumber As String) As String
            If SerialNumberOnly Then Return SerialNumber.ToUpperInvariant()
            Return CInt(ChipType).ToString("X2") & SerialNumber.ToUpperInvariant()
        End Function

        ''' <summary>The same id from the text form "chip-serial[-key]"; "" when it cannot be read.</summary>
        Public Shared Function MakeUTID(ByVal SerialNumberFull As String) As String
            Dim chip As EChipType
            Dim serial As String = ""
            If Not GDevice.GGDevice.ExtractChipIdAndSerialNumber(SerialNumberFull, chip, serial) Then Return ""
            Return MakeUTID(chip, serial)
        End Function

        Public Shared Function MakeCoding(ByVal ChipType As EChipType) As EACHS2Coding
            Return CType(CInt(ChipType), EACHS2Coding)
        End Function

        Public Shared Function MakeCoding(ByVal SerialNumberFull As String) As EACHS2Coding
            Dim chip As EChipType
            Dim serial As String = ""
            GDevice.GGDevice.ExtractChipIdAndSerialNumber(SerialNumberFull, chip, serial)
            Return MakeCoding(chip)
        End Function

        ''' <summary>
        ''' Whether a server answers on this address and port (a TCP connect).
        ''' </summary>
        Public Shared Function IsAlive(ByVal ServerName As String, ByVal Port As Integer) As GResponseView
            Dim response As New GResponseView
            Dim watch As Stopwatch = Stopwatch.StartNew()
            Try
                Using client As New Net.Sockets.TcpClient()
                    client.Connect(ServerName, Port)
                End Using
                response.Status = GResponseView.StatusEnum.SendRecv_ok
            Catch ex As Net.Sockets.SocketException
                response.GBError = GHS2Request.NewError("Handshake server not reachable", ServerName & ":" & Port, ex.Message)
            End Try
            response.ElapsedMilliSeconds = watch.ElapsedMilliseconds
            Return response
        End Function
    End Class

End Namespace
