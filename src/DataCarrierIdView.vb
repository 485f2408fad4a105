' Identifies a data carrier by chip type and serial number, and keeps a Luhn check value computed
' from both when the object is built. An instance can be built from a chip type and serial, from
' combined text split by GGDevice.ExtractChipIdAndSerialNumber, or from an RF descriptor. TryParse
' builds one from text and reports failure instead of returning a half-filled object. Instances
' render back as "chip-serial" or "chip-serial-luhn" text. Equality and hashing both ignore the
' letter case of the serial, so equal values always share a hash.
Imports GDevice
Imports GBasic
Imports GKDLibCS

<Serializable>
Public MustInherit Class Identification
End Class

<Serializable>
Public Class DataCarrierIdView
    Inherits Identification
    Private MChipType As GDevice.GDeclaration.EChipType 'Integer
    Private MSerialNumber As String
    Private MLuhnNumber As Integer

    Public Sub New(ChipType As GDevice.GDeclaration.EChipType, serialNumber As String)
        MChipType = ChipType
        MSerialNumber = serialNumber
        ' The Luhn value is taken over the integer text of the chip type together with the serial
        ' number, so it changes if either part changes.
        MLuhnNumber = GGBasic.LuhnCheck(CInt(ChipType).ToString(), serialNumber)
    End Sub

    Public Sub New(chipIdAndSerialNumber As String)
        If GGDevice.ExtractChipIdAndSerialNumber(chipIdAndSerialNumber, MChipType, MSerialNumber) Then
            MLuhnNumber = GGBasic.LuhnCheck(CInt(Me.ChipType).ToString(), SerialNumber)
        Else
            ' A failed split still yields an object: the serial is empty, the chip type keeps its
            ' default and the Luhn value stays 0.
            MSerialNumber = String.Empty
        End If
    End Sub

    Public Sub New(descriptor As RFDataCarrierDescriptor)
        ' The descriptor's numeric chip id is cast straight to the enum, so a value with no
        ' matching member is kept as a bare number.
        Me.New(CType(descriptor.ChipId, GDevice.GDeclaration.EChipType), descriptor.SerialNumber.ToString)
    End Sub

    Public ReadOnly Property ChipType As GDevice.GDeclaration.EChipType
        Get
            Return MChipType
        End Get
    End Property

    Public ReadOnly Property SerialNumber As String
        Get
            Return MSerialNumber
        End Get
    End Property

    Public ReadOnly Property LuhnNumber As Integer
        Get
            Return MLuhnNumber
        End Get
    End Property

    Public Function ToStringWithLuhnNumber() As String
        ' Example: a chip type with integer value 5, serial "ABC" and Luhn value 3 give "5-ABC-3".
        Return CInt(Me.MChipType).ToString + "-" + Me.MSerialNumber + "-" + Me.LuhnNumber.ToString()
    End Function

    Public Function ToHandshakeUTID() As String
        Return GHandShake.GGlobal.MakeUTID(Me.MChipType, Me.MSerialNumber)
    End Function

    ''' <summary>
    ''' Unlike the string constructor, a failed parse sets dciv to Nothing and returns False rather
    ''' than building an object with an empty serial.
    ''' </summary>
    Public Shared Function TryParse(s As String, ByRef dciv As DataCarrierIdView) As Boolean
        Dim chipType As GDevice.GDeclaration.EChipType
        Dim serialNumber As String = ""

        Dim res As Boolean = GGDevice.ExtractChipIdAndSerialNumber(s, chipType, serialNumber)

        If res Then
            dciv = New DataCarrierIdView(chipType, serialNumber)
            Return True
        Else
            dciv = Nothing
            Return False
        End If
    End Function

    Public Overrides Function ToString() As String
        Return CInt(Me.MChipType).ToString + "-" + Me.MSerialNumber
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim dci As DataCarrierIdView = TryCast(obj, DataCarrierIdView)
        If dci Is Nothing Then
            Return False
        End If
        Return Me.Equals(dci)
    End Function

    Public Overloads Function Equals(dataCarrierId As DataCarrierIdView) As Boolean
        If dataCarrierId Is Nothing Then
            Return False
        End If
        ' Serials are compared ordinally without case, so "abc" and "ABC" on the same chip type
        ' are equal.
        Return Me.ChipType = dataCarrierId.ChipType AndAlso Me.SerialNumber.Equals(dataCarrierId.SerialNumber, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashes the "chip-serial" text with the same case-insensitive comparer, which keeps the
        ' hash consistent with the Equals overload above.
        Return StringComparer.OrdinalIgnoreCase.GetHashCode(Me.ToString())
    End Function
End Class
