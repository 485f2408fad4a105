Imports GDevice.GDeclaration
Imports Xunit

''' <summary>
''' A keycard's identity: DataCarrierIdView, GenericIdentification and GGSDControl.CheckSerialNumber.
''' </summary>
Public Class IdentityTests

    <Fact>
    Public Sub ChipAndSerialGiveTextFormAndLuhnKey()
        ' For chip 5 and serial 123456, the Luhn digit over 5123456 is 5: doubling every second
        ' digit from the right gives 3, 5, 8, 3, 4, 1, 1, which sum to 25.
        Dim id As New DataCarrierIdView(CType(5, EChipType), "123456")
        Assert.Equal("5-123456", id.ToString())
        Assert.Equal("5-123456-5", id.ToStringWithLuhnNumber())
    End Sub

    <Fact>
    Public Sub TextFormReadsBack()
        ' Parsed without a key part, so LuhnNumber stays 0.
        Dim id As New DataCarrierIdView("5-ABC")
        Assert.Equal(5, CInt(id.ChipType))
        Assert.Equal("ABC", id.SerialNumber)
        Assert.Equal(0, id.LuhnNumber)
        ' Text with a key reads back to the same text.
        Assert.Equal(id.ToStringWithLuhnNumber(), New DataCarrierIdView(id.ToStringWithLuhnNumber()).ToStringWithLuhnNumber())
    End Sub

    <Fact>
    Public Sub UnreadableTextLeavesAnEmptySerial()
        ' Text without a chip-serial shape leaves an empty serial and a zero key instead of
        ' throwing.
        Dim id As New DataCarrierIdView("no chip")
        Assert.Equal("", id.SerialNumber)
        Assert.Equal(0, id.LuhnNumber)
    End Sub

    <Fact>
    Public Sub TryParseAcceptsOnlyTheTextForm()
        Dim id As DataCarrierIdView = Nothing
        Assert.True(DataCarrierIdView.TryParse("12-ABC", id))
        Assert.Equal("12-ABC-6", id.ToStringWithLuhnNumber())
        ' On failure TryParse also sets the output to Nothing.
        Assert.False(DataCarrierIdView.TryParse("X-ABC", id))
        Assert.Null(id)
    End Sub

    <Fact>
    Public Sub EqualityIgnoresSerialCaseButNotChip()
        Dim id As New DataCarrierIdView("5-abc")
        ' Equality ignores serial case both through the typed overload and through Object. The
        ' hash code is consistent with it, as the HashSet lookup shows.
        Assert.True(id.Equals(New DataCarrierIdView("5-ABC")))
        Assert.True(id.Equals(CObj(New DataCarrierIdView("5-ABC"))))
        Assert.False(id.Equals(New DataCarrierIdView("6-abc")))
        Assert.False(id.Equals(CObj("5-abc")))
        Assert.Contains(New DataCarrierIdView("5-ABC"), New HashSet(Of DataCarrierIdView) From {id})
    End Sub

    <Fact>
    Public Sub GenericIdentificationKeepsTheKeycardSerial()
        ' The keycard text keeps only the serial, dropping chip and key. Equality compares the
        ' identificator, not the type.
        Dim keycard As New GenericIdentification("5-ABC-0")
        Assert.Equal("Keycard", keycard.Type)
        Assert.Equal("ABC", keycard.Identificator)
        Assert.True(keycard.Equals(New GenericIdentification("Other", "ABC")))
    End Sub

    ''' <summary>
    ''' Each shape yields the same chip and serial. The trailing key is optional, a missing chip
    ''' becomes 8, anything before an underscore is dropped, and spaces are ignored. The returned
    ''' key always equals LuhnCheck of chip and serial.
    ''' </summary>
    <Theory>
    <InlineData("5-123456-5", "5", "123456")>
    <InlineData("5-123456", "5", "123456")>
    <InlineData("1234567-6", "8", "1234567")>
    <InlineData("123456", "8", "123456")>
    <InlineData("07_5-123456-5", "5", "123456")>
    <InlineData("5 - 123 456", "5", "123456")>
    Public Sub CheckSerialNumberAcceptsEachShape(text As String, chip As String, serial As String)
        Dim chipId As String = Nothing, serialNr As String = Nothing, key As Integer
        Assert.True(GGSDControl.CheckSerialNumber(text, chipId, serialNr, key))
        Assert.Equal(chip, chipId)
        Assert.Equal(serial, serialNr)
        Assert.Equal(GBasic.GGBasic.LuhnCheck(chip, serial), key)
    End Sub

    ''' <summary>
    ''' Refused: a key that differs from the Luhn digit, such as 4 instead of 5 for chip 5 and
    ''' serial 123456, and texts with a non-numeric chip or with letters mixed into the digits.
    ''' </summary>
    <Theory>
    <InlineData("5-123456-4")>
    <InlineData("1234567-5")>
    <InlineData("X-123456")>
    <InlineData("5-12A456-5")>
    <InlineData("12AB56")>
    Public Sub CheckSerialNumberRefusesWrongKeyOrPart(text As String)
        Dim chipId As String = Nothing, serialNr As String = Nothing, key As Integer
        Assert.False(GGSDControl.CheckSerialNumber(text, chipId, serialNr, key))
    End Sub

End Class
