Imports Xunit

''' <summary>
''' Each test builds a contact of one type, runs ParseAddress, then checks ErrorHiLighted (true on
''' failure) together with the file id, index and bit it parsed.
''' </summary>
Public Class AddressTests

    ''' <summary>
    ''' Fields left out stay empty strings. The Boolean that ParseAddress returns is dropped, so
    ''' callers judge the result by ErrorHiLighted and the parsed fields on the returned contact.
    ''' </summary>
    Private Shared Function Parse(contactType As clsContact.enmContactType, Optional bitAddress As String = "",
                                  Optional source As String = "", Optional destination As String = "") As clsContact
        Dim c As New clsContact
        c.ContactType = contactType
        c.BitAddress = bitAddress
        c.Source = source
        c.Destination = destination
        c.ParseAddress()
        Return c
    End Function

    ' Limits: BIN 1-40, IN and OUT 1-72 or 1A-4B, CB, REG and TMR 1-25, CNT 1-10, CW 1-62,
    ' REG and CW bits 0-15, TMR bits DN/EN/TM, CNT bits DN/EN.
    <Theory>
    <InlineData("BIN:40", True, 1, 40, 0)>
    <InlineData("BIN:41", False, 1, 41, 0)>
    <InlineData("bin:0", False, 1, 0, 0)>
    <InlineData("IN:72", True, 2, 72, 0)>
    <InlineData("OUT:2B", True, 3, 4, 0)>
    <InlineData("OUT:5A", False, 3, 0, 0)>
    <InlineData("REG:25.15", True, 4, 25, 15)>
    <InlineData("REG:25.16", False, 4, 25, 16)>
    <InlineData("REG:3", False, 4, 3, 0)>
    <InlineData("TMR:25.TM", True, 5, 25, 2)>
    <InlineData("CNT:10.EN", True, 6, 10, 1)>
    <InlineData("CNT:10.TM", False, 6, 10, 0)>
    <InlineData("CNT:11.DN", False, 6, 11, 0)>
    <InlineData("CB:25", True, 15, 25, 0)>
    <InlineData("CW:62.0", True, 16, 62, 0)>
    <InlineData("CW:63.0", False, 16, 63, 0)>
    <InlineData("XYZ:1", False, 0, 1, 0)>
    Public Sub BitAddressesOfAContact(address As String, ok As Boolean, fileId As Byte, index As Integer, bit As Byte)
        ' A normally open contact takes a single bit address, so these rows check the bit file
        ' limits listed above.
        Dim c As clsContact = Parse(clsContact.enmContactType.NO_Contact, address)
        Assert.Equal(ok, Not c.ErrorHiLighted)
        ' File id and index are checked even when parsing fails. A known prefix still records its
        ' id and the number it read (BIN:41 gives 1 and 41). An unknown prefix gives id 0, and a
        ' bad IN/OUT suffix gives index 0. OUT:2B is expected to give index 4.
        Assert.Equal(fileId, c.FileId)
        Assert.Equal(index, c.FileIndex)
        ' Bit index is checked only on success, since rows such as REG:25.16 carry an out-of-range
        ' bit that need not be stored.
        If ok Then Assert.Equal(bit, c.FileBitIndex)
    End Sub

    ''' <summary>
    ''' An output contact accepts OUT and BIN bits but refuses IN, TMR and CNT bits, even at index
    ''' 1.
    ''' </summary>
    <Theory>
    <InlineData("OUT:1", True)>
    <InlineData("BIN:1", True)>
    <InlineData("IN:1", False)>
    <InlineData("TMR:1.DN", False)>
    <InlineData("CNT:1.DN", False)>
    Public Sub AnOutputTakesNoInputTimerOrCounterBit(address As String, ok As Boolean)
        Assert.Equal(ok, Not Parse(clsContact.enmContactType.Output_Contact, address).ErrorHiLighted)
    End Sub

    <Fact>
    Public Sub CompareTakesConstantsCharactersAndWords()
        ' A constant operand gets file id 0, and its value goes into the index field.
        Dim c As New clsContact
        c.ContactType = clsContact.enmContactType.Compare_Contact
        c.CompareA1 = "-32768"
        ' A quoted two-character string becomes a word with the first character high: 'A' is 65
        ' and 'B' is 66, so 65*256+66 = 16706.
        c.CompareA2 = "'AB'"
        Assert.True(c.ParseAddress())
        Assert.Equal(CByte(0), c.A1FileID)
        Assert.Equal(-32768L, c.A1FileIndex)
        Assert.Equal(16706L, c.A2FileIndex)

        ' Word addresses are not case sensitive. CNT and CW words take ids 11 and 14 here, not the
        ' bit ids 6 and 16.
        c.CompareA1 = "cnt:10"
        c.CompareA2 = "CW:62"
        Assert.True(c.ParseAddress())
        Assert.Equal(CByte(11), c.A1FileID)
        Assert.Equal(CByte(14), c.A2FileID)

        ' 32768 is one past the Int16 range and REG:26 is one past the register limit. Both make
        ' ParseAddress return False and set ErrorHiLighted.
        c.CompareA1 = "32768"
        Assert.False(c.ParseAddress())
        c.CompareA1 = "REG:26"
        Assert.False(c.ParseAddress())
        Assert.True(c.ErrorHiLighted)
    End Sub

    <Theory>
    <InlineData("FIFO", True, 0)>
    <InlineData("TMR:25", True, 7)>
    <InlineData("CNT:10", True, 8)>
    <InlineData("CNT:11", False, 8)>
    <InlineData("TMR:0", False, 7)>
    <InlineData("REG:1", False, 0)>
    Public Sub ResetTakesFifoTimerOrCounter(source As String, ok As Boolean, fileId As Byte)
        ' Reset reads its operand from Source. FIFO gives id 0, TMR 7 and CNT 8. Out-of-range
        ' indices still report the id, while REG gives 0.
        Dim c As clsContact = Parse(clsContact.enmContactType.Reset_Contact, source:=source)
        Assert.Equal(ok, Not c.ErrorHiLighted)
        Assert.Equal(fileId, c.FileId)
    End Sub

    <Theory>
    <InlineData("REG:1", "CNT:10", True, 9, 13)>
    <InlineData("TMR:25", "CW:62", True, 10, 14)>
    <InlineData("-5", "REG:25", True, 0, 9)>
    <InlineData("REG:26", "REG:1", False, 9, 0)>
    <InlineData("REG:1", "IN:1", False, 9, 0)>
    <InlineData("REG:1", "CNT:11", False, 9, 13)>
    Public Sub MoveTakesAWordOrConstantIntoAWord(source As String, destination As String, ok As Boolean, a1 As Byte, a2 As Byte)
        ' The source may be a word or a constant (id 0). The destination must be a writable word,
        ' so IN is refused, and CNT:11 fails its range while still reporting id 13.
        Dim c As clsContact = Parse(clsContact.enmContactType.Move_Contact, source:=source, destination:=destination)
        Assert.Equal(ok, Not c.ErrorHiLighted)
        Assert.Equal(a1, c.A1FileID)
        If ok Then Assert.Equal(a2, c.A2FileID)
    End Sub

    <Theory>
    <InlineData(2, "REG:1", True)>
    <InlineData(20, "7", True)>
    <InlineData(1, "REG:1", False)>
    <InlineData(21, "REG:1", False)>
    <InlineData(2, "IN:1", False)>
    Public Sub FifoPushTakesADepthOfTwoToTwenty(depth As Integer, source As String, ok As Boolean)
        ' The FIFO depth is passed in MoveMask and must be 2 to 20. Here the return value of
        ' ParseAddress is asserted directly.
        Dim c As New clsContact
        c.ContactType = clsContact.enmContactType.FifoPush_Contact
        c.MoveMask = depth
        c.Source = source
        Assert.Equal(ok, c.ParseAddress())
    End Sub

    <Theory>
    <InlineData("REG:25", True)>
    <InlineData("CW:62", True)>
    <InlineData("CW:63", False)>
    <InlineData("TMR:1", False)>
    Public Sub FifoPopTakesARegisterOrControlWord(destination As String, ok As Boolean)
        ' A pop destination must be a register or control word within range, so a timer word is
        ' refused.
        Assert.Equal(ok, Not Parse(clsContact.enmContactType.FifoPop_Contact, destination:=destination).ErrorHiLighted)
    End Sub

    <Fact>
    Public Sub AnEmptyOutputOrJumpIsRejected()
        ' Short output and jump contacts need a destination, and a jump passes once it has a
        ' label. A plain short contact needs no address at all.
        Assert.True(Parse(clsContact.enmContactType.Short_Output_Contact).ErrorHiLighted)
        Assert.True(Parse(clsContact.enmContactType.Jump_Contact).ErrorHiLighted)
        Assert.False(Parse(clsContact.enmContactType.Jump_Contact, destination:="L1").ErrorHiLighted)
        Assert.False(Parse(clsContact.enmContactType.Short_Contact).ErrorHiLighted)
    End Sub

End Class
