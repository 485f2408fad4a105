' Stand-in for the maker's GDevice assembly: the cash desk's request (what is sold, printed and
' encoded), printers, printed fields and the chip types of keycards. Printers and default chip types
' are read from G7.db (stubs/G7/G7.sql).
Imports GBasic

Namespace GDevice

    Public Module GDeclaration
        ''' <summary>The chip type of a keycard, a number from 0 to 255 (0: no keycard).</summary>
        Public Enum EChipType
            ECTNone = 0
        End Enum

        ''' <summary>0 means not set.</summary>
        Public Enum EPaperSource
            EPSAny = 1
        End Enum

        ''' <summary>0 means not set.</summary>
        Public Enum EPrinterType
            EPTAny = 1
        End Enum

        Public Enum ERequestStatus
            Accepted = 0
            Rejected = 1
            NotImplemented = 2
            Request_failed = 3
            Permission_canceling_problem = 4
            Permission_canceled_successfully = 5
        End Enum

        Public Enum EFieldWritingDirection
            EFWDNone = 0
        End Enum

        Public Enum EBarCodeStyle
            EBCSNone = 0
        End Enum
    End Module

    ''' <summary>
    ''' Holder of the one GDev object of the process.
    ''' </summary>
    Public Class GDevGlobal
        Private Shared ReadOnly TheGDev As New GGDevice

        Public ReadOnly Property GDev As GGDevice
            Get
                Return TheGDev
            End Get
        End Property
    End Class

    Public Class GGDevice
        ''' <summary>
        ''' The chip types supported when a company names none.
        ''' </summary>
        Public Function GetDefaultChips() As EChipType()
            Dim chips As New List(Of EChipType)
            For Each row As Object() In GData.G7Database.Query("SELECT ChipType FROM DefaultChipType ORDER BY ChipType")
                chips.Add(CType(CInt(row(0)), EChipType))
            Next
            Return chips.ToArray()
        End Function

        ''' <summary>
        ''' Reads the text form of a keycard id, "chip-serial" (as DataCarrierIdView writes it) or
        ''' "chip-serial-key" with its Luhn key. False when the text has another shape, the chip is
        ''' not a number from 0 to 255 or the key is wrong.
        ''' </summary>
        Public Shared Function ExtractChipIdAndSerialNumber(ByVal Text As String, ByRef ChipType As EChipType, ByRef SerialNumber As String) As Boolean
            If Text Is Nothing Then Return False
            Dim parts() As String = Text.Trim().Split("-"c)
            Dim chip As Byte
            If parts.Length < 2 OrElse parts.Length > 3 OrElse Not Byte.TryParse(parts(0), chip) OrElse parts(1) = "" Then Return False
            If parts.Length = 3 AndAlso parts(2) <> GGBasic.LuhnCheck(parts(0), parts(1)).ToString() Then Return False
            ChipType = CType(chip, EChipType)
            SerialNumber = parts(1)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' A "more info" answer given with a sale.
    ''' </summary>
    Public Class GRMoreInfo
        Public CompanyCode As String = ""
        Public Code As String = ""
        Public Value As String = ""
    End Class

    ''' <summary>
    ''' One ticket line of a request and the permission sold for it.
    ''' </summary>
    Public Class GRTicketCode
        Public TicketCode As String = ""
        Public PermissionUPID As String = ""
        Public PermissionSerialNumber As String = ""
        Public PermissionType As GData.GDeclaration.ETicketPermissionType
    End Class

    ''' <summary>
    ''' A field to print: where, how large, which way, and its data.
    ''' </summary>
    Public Class GRField
        Public XPos As Short
        Public YPos As Short
        Public XDim As Short
        Public YDim As Short
        Public WritingDirection As Short
        Public Style As Integer
        Public Format As Integer
        Public Info As String = ""
    End Class

    ''' <summary>
    ''' A sale, print or encoding request of the cash desk.
    ''' </summary>
    Public Class GRequest
        Public ReadOnly CompanyCode As New GBString
        Public ReadOnly CashDeskCode As New GBString
        Public ReadOnly TicketCode As New GBString
        Public ReadOnly ContractCustomerCode As New GBString
        Public ReadOnly PriceGroupCode As New GBString
        Public ReadOnly SerialNumber As New GBString
        Public ReadOnly SerialNumberToCheck As New GBString
        Public ReadOnly StartValidityDate As New GBDate
        Public GetControlNumber As Integer
        Public LocalPrinterCode As String = ""
        Public PaperSource As EPaperSource
        Public ReadOnly RMoreInfos As New List(Of GRMoreInfo)
        Public ReadOnly RTicketsCodes As New List(Of GRTicketCode)
        Public Status As ERequestStatus
        Public StatusText As String = ""

        Public Sub AddMoreInfo(ByVal CompanyCode As String, ByVal Code As String, ByVal Value As String)
            RMoreInfos.Add(New GRMoreInfo With {.CompanyCode = CompanyCode, .Code = Code, .Value = Value})
        End Sub
    End Class

    ''' <summary>
    ''' A printer of the site and its type.
    ''' </summary>
    Public Class GPrinter
        Public PrinterTypeCode As EPrinterType

        ''' <summary>The printer of this code, or Nothing when it is unknown.</summary>
        Public Shared Function GetPrinter(ByVal PrinterCode As String) As GPrinter
            Dim rows As List(Of Object()) = GData.G7Database.Query("SELECT PrinterType FROM Printer WHERE Code=@p0", PrinterCode)
            If rows.Count = 0 Then Return Nothing
            Return New GPrinter With {.PrinterTypeCode = CType(CInt(rows(0)(0)), EPrinterType)}
        End Function
    End Class

    Public Class GPersoClient
    End Class

    Public Class GPermissionRental
    End Class

End Namespace
