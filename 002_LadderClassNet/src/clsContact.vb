''' <summary>
''' Represents one element of a ladder program: its type, grid position, operand text, and the
''' numeric file ids and indexes resolved from that text, which it turns into bytes. Data enters
''' through ReadFromFile or InitContact, which fill the type and text fields. ParseAddress then
''' checks the operand text and fills FileId, FileIndex, FileBitIndex and the A1/A2 fields.
''' CodeCommand appends bytes at an offset the caller owns, using those resolved numbers, so
''' ParseAddress must succeed after any edit to the text before code is generated.
''' DecodeAddressFields splits text into private AddressField1..3 fields that every parser shares,
''' so each parser reads them right after decoding and before the next decode.
''' </summary>
Public Class clsContact
    Public Enum enmOpCode As Integer
        NO_OPCODE = 0
        GENERIC_OUTPUT_OPCODE = 1
        FIRST_SCAN_OPCODE = 2
        LATCH_OPCODE = 3
        UNLATCH_OPCODE = 4
        PULSE_OPCODE = 5
        CompareEqualOpCode = 6
        CompareNotEqualOpCode = 7
        CompareGreaterOrEqualOpCode = 8
        CompareLessOrEqualOpCode = 9
        CompareGreaterOpCode = 10
        CompareLessOpCode = 11
        LifoPop = 12
        FifoPop = 13
        FifoReset = 14
    End Enum

    Public Enum enmContactType As Integer
        NO_Contact = 0
        NC_Contact = 1
        Output_Contact = 2
        TC_Contact = 3
        Short_Contact = 4
        Short_Output_Contact = 5
        Jump_Contact = 6
        Compare_Contact = 7
        Move_Contact = 8
        Reset_Contact = 9
        ReceiveMessage_Contact = 10
        SendMessage_Contact = 11
        Shift_Contact = 12
        FifoPush_Contact = 13
        FifoPop_Contact = 14
        MAX_CONTACTS = 15
    End Enum

    Private CmdColor As Long
    Public HiLighted As Boolean
    Public ErrorHiLighted As Boolean
    Private CmdRect As RECT
    ''' <summary>
    ''' Written as the first byte of each element by CodeCommand, and it selects which operand
    ''' fields ParseAddress checks and which bytes follow.
    ''' </summary>
    Public ContactType As enmContactType
    Public XPos As Long
    Public YPos As Long
    Public PointA As Integer
    Public PointB As Integer
    ''' <summary>
    ''' Holds the ID passed to InitContact, narrowed to a Byte.
    ''' </summary>
    Public ContactID As Byte
    ''' <summary>
    ''' Set by InitContact (generic output), by ReadFromFile, and by ParseAddress for normal,
    ''' normally-closed and reset elements; ParseAddress does not set it for output or compare
    ''' elements, so their value comes from an earlier assignment.
    ''' </summary>
    Private OpCode As enmOpCode
    ''' <summary>
    ''' Scratch results of DecodeAddressFields: the text before ':', between ':' and '.', and after
    ''' '.'. Each decode overwrites all three.
    ''' </summary>
    Private AddressField1 As String
    Private AddressField2 As String
    Private AddressField3 As String
    ''' <summary>
    ''' When True, ParseAddress gives a normal or normally-closed element the first-scan opcode and
    ''' skips parsing BitAddress.
    ''' </summary>
    Public FirstScanCmd As Boolean
    Public ShowBranchStartPoint As Boolean

    Public BranchConnectPoint As Long
    ''' <summary>
    ''' Set by InitContact; not read by any method here.
    ''' </summary>
    Public LadderProg As LadderClass.Net.clsLadderProgram
    ''' <summary>
    ''' Operand text in the form TYPE:index.bit read by ParseBitCommand and ParseOutputBitCommand,
    ''' for example BIN:1 or REG:3.12.
    ''' </summary>
    Public BitAddress As String
    Public Comment As String
    Public Selected As Boolean
    'bit addressing
    Public FileId As Byte
    ''' <summary>
    ''' One-based index resolved by the parsers; CodeCommand writes FileIndex - 1 for bit elements.
    ''' ParseAddress resets it to 1 before every parse.
    ''' </summary>
    Public FileIndex As Integer
    ''' <summary>
    ''' Bit number inside a word (0 to 15 for REG and CW) or a status bit of a timer or counter
    ''' (DN=0, EN=1, TM=2). CodeCommand writes it only for the REG, TMR, CNT and CW bit file ids.
    ''' </summary>
    Public FileBitIndex As Byte
    ''' <summary>
    ''' File ids of the first and second word operands used by compare, move and FIFO elements.
    ''' </summary>
    Public A1FileID As Byte
    Public A2FileID As Byte
    ''' <summary>
    ''' One-based indexes, or the literal value itself when the matching file id is FT_NO_TYPE;
    ''' CodeCommand subtracts one only when the id is not FT_NO_TYPE.
    ''' </summary>
    Public A1FileIndex As Long
    Public A2FileIndex As Long
    'cmd and branch constants
    Public Level As Integer
    Public Position As Integer
    Public PointALevel As Integer
    Public PointBLevel As Integer
    'used to sort the commands as they are placed in the ladder array
    Public SortKey As Long
    'timer/counter parameters
    Private TCType As enmTCType
    ''' <summary>
    ''' One-based timer or counter number; ParseAddress checks it against MAX_TIMERS or
    ''' MAX_COUNTERS, and CodeCommand writes TCIndex - 1.
    ''' </summary>
    Public TCIndex As Integer
    ''' <summary>
    ''' Written by CodeCommand as two bytes, LoByte first, then HiByte.
    ''' </summary>
    Public TCPreset As Integer
    Public TCAccum As Integer
    Public TCDone As Integer
    Public TCEnabled As Integer
    Public TCTiming As Integer
    'compare parameters
    Public CompareA1 As String
    ''' <summary>
    ''' Compare operands as typed; ParseAddress upper-cases both in place before decoding them.
    ''' </summary>
    Public CompareA2 As String
    'move parameters
    Public Source As String
    ''' <summary>
    ''' Target text for jump, FIFO pop and move elements; a jump only needs it to be non-empty.
    ''' </summary>
    Public Destination As String
    ''' <summary>
    ''' For a FIFO push it must be numeric and between 2 and 20; CodeCommand writes only
    ''' LoByte(MoveMask).
    ''' </summary>
    Public MoveMask As Integer

    Private bStatusActive As Boolean
    Private CmtLine(4) As String
    Public CmtLineCount As Integer

    ''' <summary>
    ''' Reads one element record from file number 2, which the caller must already have opened, and
    ''' returns True once all fields are read. At end of file, or when the first value is not the
    ''' NewContact tag, it returns the default False without changing the fields (the tag value has
    ''' already been consumed).
    ''' </summary>
    Public Function ReadFromFile() As Boolean

        ' Checked before any Input so that reading past the last record ends cleanly instead of
        ' raising an error.
        If (EOF(2)) Then Exit Function 'no more commands from this file!
        Dim s As String = ""

        Input(2, s)
        If (s <> "NewContact") Then Exit Function

        ' The fields follow in a fixed order of 21 values, which is the record format: Level
        ' appears three times and Comment three times, and each Input overwrites the field, so the
        ' last occurrence is the one kept. Reordering these reads breaks loading of existing
        ' files.
        Input(2, Level)
        Input(2, Comment)
        Input(2, ContactType)
        Input(2, Level)
        Input(2, Position)
        Input(2, PointALevel)
        Input(2, PointBLevel)
        Input(2, BitAddress)
        Input(2, TCType)
        Input(2, TCIndex)
        Input(2, TCPreset)
        Input(2, CompareA1)
        Input(2, CompareA2)
        Input(2, Source)
        Input(2, Destination)
        Input(2, MoveMask)
        Input(2, FirstScanCmd)
        ' OpCode is restored here, so an output element's latch, unlatch or pulse mode survives
        ' ParseAddress, which does not reset it for outputs.
        Input(2, OpCode)
        Input(2, Level)
        Input(2, Comment)
        Input(2, Comment)
        Return (True)

    End Function
    ''' <summary>
    ''' Sets up a new element as a plain short before the user edits it; the Long parameters are
    ''' narrowed into Integer and Byte fields.
    ''' </summary>
    Public Sub InitContact(ByVal cmdPosition As Long, ByVal cmdLevel As Long, ByVal ALevel As Long, ByVal BLevel As Long, _
                           ByVal ID As Long, ByVal lProg As clsLadderProgram)

        Position = cmdPosition
        LadderProg = lProg

        ' Position 6 gets the output form of the short; every other position gets the plain short.
        If (Position = 6) Then
            ContactType = enmContactType.Short_Output_Contact
        Else
            ContactType = enmContactType.Short_Contact
        End If

        ' Starts every new element with the generic output opcode, which output elements keep
        ' unless it is changed later.
        OpCode = enmOpCode.GENERIC_OUTPUT_OPCODE

        'Cmd Level
        Level = cmdLevel

        PointALevel = ALevel
        PointBLevel = BLevel
        ContactID = ID

    End Sub 'InitContact()
    ''' <summary>
    ''' Appends this element's bytes to LadderBinaryCode starting at LadderOffset and leaves
    ''' LadderOffset just past the last byte, so the caller can chain elements. The caller must size
    ''' the array; the longest element, a compare, takes 8 bytes. It relies on the ids and indexes
    ''' ParseAddress resolved, so ParseAddress must have succeeded first.
    ''' </summary>
    Public Sub CodeCommand(ByRef LadderOffset As Integer, ByRef LadderBinaryCode() As Byte, ByVal nRung As Integer)

        Dim iTemp As Integer
        Dim index As Integer

        ' The type byte is always written first, even for types the Select below rejects.
        LadderBinaryCode(LadderOffset) = ContactType
        LadderOffset = LadderOffset + 1

        Select Case ContactType

            ' Send-message elements produce only their type byte.
            Case enmContactType.SendMessage_Contact

            Case enmContactType.NO_Contact, enmContactType.NC_Contact, enmContactType.Output_Contact, enmContactType.Reset_Contact

                ' A reset whose Source is FIFO is coded as a FIFO-reset opcode instead of a timer
                ' or counter number.
                If (ContactType = enmContactType.Reset_Contact And Source = "FIFO") Then
                    'fifo reset command
                    LadderBinaryCode(LadderOffset) = enmOpCode.FifoReset
                    ' The offset moves three bytes after writing one, so this element takes four
                    ' bytes in total like a bit element, and the two bytes after the opcode are
                    ' not written here.
                    LadderOffset = LadderOffset + 3
                Else
                    'bit command
                    LadderBinaryCode(LadderOffset) = OpCode
                    LadderOffset = LadderOffset + 1
                    LadderBinaryCode(LadderOffset) = FileId
                    LadderOffset = LadderOffset + 1

                    index = FileIndex - 1
                    ' Indexes are stored zero-based. Example: BitAddress REG:3.12 yields the bytes
                    ' ContactType, OpCode, FT_REG_BIT, 2, 12, which is five bytes; BIN:1 yields
                    ' four bytes with index 0.
                    LadderBinaryCode(LadderOffset) = FileIndex - 1
                    LadderOffset = LadderOffset + 1
                    ' Only word and timer/counter bit addresses carry a bit-number byte, so
                    ' element length depends on FileId.
                    If (FileId = FileIds.FT_REG_BIT Or FileId = FileIds.FT_TMR_BIT Or FileId = FileIds.FT_CNT_BIT Or FileId = FileIds.FT_CW_BIT) Then
                        LadderBinaryCode(LadderOffset) = FileBitIndex
                        LadderOffset = LadderOffset + 1
                    End If
                End If

            ' Five bytes: type, TCType, zero-based TCIndex, and the preset as two bytes. Example:
            ' TCIndex 1 is written as 0.
            Case enmContactType.TC_Contact

                LadderBinaryCode(LadderOffset) = TCType
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = TCIndex - 1
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = LoByte(TCPreset)
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = HiByte(TCPreset)
                LadderOffset = LadderOffset + 1

            ' Eight bytes: type, opcode, then each operand as a file id byte followed by a
            ' two-byte index or literal.
            Case enmContactType.Compare_Contact

                'op code
                LadderBinaryCode(LadderOffset) = OpCode
                LadderOffset = LadderOffset + 1
                'a1
                LadderBinaryCode(LadderOffset) = A1FileID
                LadderOffset = LadderOffset + 1
                iTemp = A1FileIndex
                ' A literal (FT_NO_TYPE) keeps its value; a file reference becomes zero-based.
                ' Example: REG:4 is written as 3, the literal 250 as 250.
                If ((A1FileID <> FileIds.FT_NO_TYPE)) Then iTemp = iTemp - 1
                LadderBinaryCode(LadderOffset) = LoByte(iTemp)
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = HiByte(iTemp)
                LadderOffset = LadderOffset + 1
                'a2
                LadderBinaryCode(LadderOffset) = A2FileID
                LadderOffset = LadderOffset + 1
                iTemp = A2FileIndex
                If ((A2FileID <> FileIds.FT_NO_TYPE)) Then iTemp = iTemp - 1
                LadderBinaryCode(LadderOffset) = LoByte(iTemp)
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = HiByte(iTemp)
                LadderOffset = LadderOffset + 1

            ' Five bytes: type, mask, then the source operand as id and two-byte index.
            Case enmContactType.FifoPush_Contact

                'mask
                LadderBinaryCode(LadderOffset) = LoByte(MoveMask)
                LadderOffset = LadderOffset + 1
                'a1
                LadderBinaryCode(LadderOffset) = A1FileID
                LadderOffset = LadderOffset + 1
                iTemp = A1FileIndex
                If ((A1FileID <> FileIds.FT_NO_TYPE)) Then iTemp = iTemp - 1
                LadderBinaryCode(LadderOffset) = LoByte(iTemp)
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = HiByte(iTemp)
                LadderOffset = LadderOffset + 1

            ' Five bytes: type, opcode, then the destination operand from the A2 fields.
            Case enmContactType.FifoPop_Contact

                'op code
                LadderBinaryCode(LadderOffset) = OpCode
                LadderOffset = LadderOffset + 1
                'a2
                LadderBinaryCode(LadderOffset) = A2FileID
                LadderOffset = LadderOffset + 1
                iTemp = A2FileIndex
                If ((A2FileID <> FileIds.FT_NO_TYPE)) Then iTemp = iTemp - 1
                LadderBinaryCode(LadderOffset) = LoByte(iTemp)
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = HiByte(iTemp)
                LadderOffset = LadderOffset + 1

            ' Seven bytes: type, source operand (A1) and destination operand (A2), each as id plus
            ' two-byte index.
            Case enmContactType.Move_Contact

                'a1
                LadderBinaryCode(LadderOffset) = A1FileID
                LadderOffset = LadderOffset + 1
                iTemp = A1FileIndex
                If ((A1FileID <> FileIds.FT_NO_TYPE)) Then iTemp = iTemp - 1
                LadderBinaryCode(LadderOffset) = LoByte(iTemp)
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = HiByte(iTemp)
                LadderOffset = LadderOffset + 1
                'a2
                LadderBinaryCode(LadderOffset) = A2FileID
                LadderOffset = LadderOffset + 1
                iTemp = A2FileIndex
                If ((A2FileID <> FileIds.FT_NO_TYPE)) Then iTemp = iTemp - 1
                LadderBinaryCode(LadderOffset) = LoByte(iTemp)
                LadderOffset = LadderOffset + 1
                LadderBinaryCode(LadderOffset) = HiByte(iTemp)
                LadderOffset = LadderOffset + 1

            ' Types without a case here reach a message box after their type byte has already been
            ' written and the offset advanced by one.
            Case Else

                MsgBox("Error generating code. Invalid contact: " & CStr(ContactType))

        End Select

    End Sub 'CodeCommand()
    ''' <summary>
    ''' Checks the operand text for the current ContactType and fills the numeric ids and indexes
    ''' CodeCommand writes. It returns True only by reaching the end; every Exit Function returns
    ''' the default False.
    ''' </summary>
    Public Function ParseAddress() As Boolean

        Dim sFld As String
        Dim iTmp As Integer

        ' Set first and cleared only on success, so any early exit leaves the element marked as an
        ' error.
        ErrorHiLighted = True

        ' Default index for types that do not set FileIndex themselves.
        FileIndex = 1

        Select Case ContactType

            ' A plain short has nothing to check and falls through to success, while the output
            ' form of the short exits below with False.
            Case enmContactType.Short_Contact

            Case enmContactType.Short_Output_Contact

                Exit Function

            Case enmContactType.NO_Contact, enmContactType.NC_Contact

                ' The opcode is cleared first so a leftover first-scan opcode does not survive
                ' once FirstScanCmd is switched off.
                OpCode = enmOpCode.NO_OPCODE
                If (FirstScanCmd) Then
                    OpCode = enmOpCode.FIRST_SCAN_OPCODE
                Else
                    If (ParseBitCommand = False) Then Exit Function
                End If

            Case enmContactType.Output_Contact

                ' The opcode is not changed here; it keeps the value set by InitContact,
                ' ReadFromFile or another assignment.
                If (ParseOutputBitCommand = False) Then Exit Function
                ' A pulse output is accepted only on a BIN bit.
                If (OpCode = enmOpCode.PULSE_OPCODE And FileId <> FileIds.FT_BIN_BIT) Then Exit Function
                ' The parser accepts these file ids, but an output cannot write an input or a
                ' timer or counter status bit.
                If (FileId = FileIds.FT_TMR_BIT Or FileId = FileIds.FT_CNT_BIT Or FileId = FileIds.FT_IN_TYPE) Then
                    'input bit not allowed for output contact
                    'counter bit not allowed for output because it is already a bit.
                    Exit Function
                End If

            Case enmContactType.TC_Contact

                ' FileId is chosen by timer or counter kind; a TCType outside both lists leaves
                ' FileId unchanged and still passes.
                Select Case (TCType)

                    Case enmTCType.TON, enmTCType.TOFF, enmTCType.RTO

                        ' Timer numbers must be from 1 to MAX_TIMERS; counters use MAX_COUNTERS
                        ' below.
                        FileId = FileIds.FT_TMR_NUMBER
                        If (TCIndex < 1 Or TCIndex > MAX_TIMERS) Then Exit Function

                    Case enmTCType.UP_CNT, enmTCType.DN_CNT

                        FileId = FileIds.FT_CNT_NUMBER
                        If (TCIndex < 1 Or TCIndex > MAX_COUNTERS) Then Exit Function

                End Select

            ' A jump only needs a non-empty target; no address is decoded.
            Case enmContactType.Jump_Contact

                If (Len(Destination) = 0) Then Exit Function

            Case enmContactType.Compare_Contact

                CompareA1 = UCase(CompareA1)
                CompareA2 = UCase(CompareA2)

                ' Decoded before the literal tests so the REG/TMR/CNT/CW branches can read the
                ' fields; a text without ':' puts all of it in AddressField1.
                DecodeAddressFields(CompareA1)
                ' A whole-number literal is tried first and stored as-is with FT_NO_TYPE, so an
                ' entry like 100 is never read as an address.
                If (IsNumericInt(CompareA1) = True) Then

                    A1FileID = FileIds.FT_NO_TYPE
                    A1FileIndex = CInt(CompareA1)

                ElseIf (IsString2Chr(CompareA1, iTmp) = True) Then

                    A1FileID = FileIds.FT_NO_TYPE
                    A1FileIndex = iTmp

                ElseIf (AddressField1 = "REG") Then

                    ' Register, timer, counter and control-word operands all use the same pattern:
                    ' the part after ':' must pass IsNumericByte and lie from 1 to the matching
                    ' maximum.
                    sFld = AddressField2
                    If (IsNumericByte(sFld) = True) Then
                        A1FileID = FileIds.FT_REG_NUMBER
                        A1FileIndex = CInt(sFld)
                        If (A1FileIndex > MAX_REGISTERS) Then Exit Function
                        If (A1FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If

                ElseIf (AddressField1 = "TMR") Then

                    sFld = AddressField2
                    If (IsNumericByte(sFld) = True) Then
                        ' Compare reads the current value of a timer or counter, so these branches
                        ' use the CURRENT file ids.
                        A1FileID = FileIds.FT_TMR_CURRENT
                        A1FileIndex = CInt(sFld)
                        If (A1FileIndex > MAX_TIMERS) Then Exit Function
                        If (A1FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If

                ElseIf (AddressField1 = "CNT") Then

                    sFld = AddressField2
                    If (IsNumericByte(sFld) = True) Then
                        A1FileID = FileIds.FT_CNT_CURRENT
                        A1FileIndex = CInt(sFld)
                        If (A1FileIndex > MAX_COUNTERS) Then Exit Function
                        If (A1FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If

                ElseIf (AddressField1 = "CW") Then

                    sFld = AddressField2
                    If (IsNumericByte(sFld) = True) Then
                        A1FileID = FileIds.FT_CW_WORD
                        A1FileIndex = CInt(sFld)
                        If (A1FileIndex > MAX_CONTROL_WORDS) Then Exit Function
                        If (A1FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If

                Else

                    Exit Function

                End If

                'decode operand for a2
                DecodeAddressFields(CompareA2)
                ' The second operand goes through the same tests as the first, now reading the
                ' fields just decoded from CompareA2.
                If (IsNumericInt(CompareA2) = True) Then

                    A2FileID = FileIds.FT_NO_TYPE
                    A2FileIndex = CInt(CompareA2)

                ElseIf (IsString2Chr(CompareA2, iTmp) = True) Then

                    A2FileID = FileIds.FT_NO_TYPE
                    A2FileIndex = iTmp

                ElseIf (AddressField1 = "REG") Then

                    sFld = AddressField2
                    If (IsNumericByte(sFld) = True) Then
                        A2FileID = FileIds.FT_REG_NUMBER
                        A2FileIndex = CInt(sFld)
                        If (A2FileIndex > MAX_REGISTERS) Then Exit Function
                        If (A2FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If

                ElseIf (AddressField1 = "TMR") Then

                    sFld = AddressField2
                    If (IsNumericByte(sFld) = True) Then
                        A2FileID = FileIds.FT_TMR_CURRENT
                        A2FileIndex = CInt(sFld)
                        If (A2FileIndex > MAX_TIMERS) Then Exit Function
                        If (A2FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If

                ElseIf (AddressField1 = "CNT") Then

                    sFld = AddressField2
                    If (IsNumericByte(sFld) = True) Then
                        A2FileID = FileIds.FT_CNT_CURRENT
                        A2FileIndex = CInt(sFld)
                        If (A2FileIndex > MAX_COUNTERS) Then Exit Function
                        If (A2FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If

                ElseIf (AddressField1 = "CW") Then

                    sFld = AddressField2
                    If (IsNumericByte(sFld) = True) Then
                        A2FileID = FileIds.FT_CW_WORD
                        A2FileIndex = CInt(sFld)
                        If (A2FileIndex > MAX_CONTROL_WORDS) Then Exit Function
                        If (A2FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If

                Else

                    Exit Function

                End If


            Case enmContactType.Reset_Contact

                ' Upper-cased in place so the FIFO test and the later code check in CodeCommand
                ' match regardless of case.
                Source = UCase(Source)
                If (Source = "FIFO") Then
                    OpCode = enmOpCode.FifoReset
                Else
                    OpCode = enmOpCode.NO_OPCODE
                    ' A non-FIFO reset must name a counter or timer as CNT:n or TMR:n; any other
                    ' prefix fails.
                    DecodeAddressFields(Source)
                    If (AddressField1 = "CNT") Then
                        FileId = FileIds.FT_CNT_NUMBER
                    ElseIf (AddressField1 = "TMR") Then
                        FileId = FileIds.FT_TMR_NUMBER
                    Else
                        Exit Function
                    End If
                    ' The upper bound depends on the FileId just chosen. Example: TMR:0 passes the
                    ' upper check and fails the lower bound that follows.
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileId = FileIds.FT_CNT_NUMBER) Then
                            If (FileIndex > MAX_COUNTERS) Then Exit Function
                        ElseIf (FileId = FileIds.FT_TMR_NUMBER) Then
                            If (FileIndex > MAX_TIMERS) Then Exit Function
                        End If
                        If (FileIndex < 1) Then Exit Function
                    Else
                        Exit Function
                    End If
                End If

            Case enmContactType.FifoPush_Contact

                'decode operand for mask field
                If (IsNumericByte(MoveMask) = True) Then
                    ' Example: a mask of 1 or 21 fails; 2 through 20 pass.
                    If ((MoveMask > 20) Or (MoveMask < 2)) Then Exit Function
                Else
                    Exit Function
                End If
                'decode operand for  source
                Source = UCase(Source)
                ' Source may be a register, timer or counter current value, a control word, or a
                ' plain integer literal.
                DecodeAddressFields(Source)
                ' In these branches only the upper bound is checked; the lower bound is checked
                ' once after the branches for every non-literal source.
                If (AddressField1 = "REG") Then
                    A1FileID = FileIds.FT_REG_NUMBER
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_REGISTERS) Then Exit Function
                    Else
                        Exit Function
                    End If
                    A1FileIndex = FileIndex

                ElseIf (AddressField1 = "TMR") Then
                    A1FileID = FileIds.FT_TMR_CURRENT
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_TIMERS) Then Exit Function
                    Else
                        Exit Function
                    End If
                    A1FileIndex = FileIndex

                ElseIf (AddressField1 = "CNT") Then
                    A1FileID = FileIds.FT_CNT_CURRENT
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_COUNTERS) Then Exit Function
                    Else
                        Exit Function
                    End If
                    A1FileIndex = FileIndex

                ElseIf (AddressField1 = "CW") Then
                    A1FileID = FileIds.FT_CW_WORD
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_CONTROL_WORDS) Then Exit Function
                    Else
                        Exit Function
                    End If
                    A1FileIndex = FileIndex

                Else
                    ' Without a known prefix the whole Source must be an integer; it is stored as
                    ' a literal and skips the lower-bound test.
                    If (IsNumericInt(Source) = True) Then
                        A1FileID = FileIds.FT_NO_TYPE
                        A1FileIndex = CInt(Source)
                    Else
                        Exit Function
                    End If
                End If
                ' Literals are exempt because a value of zero or less is valid data, while a file
                ' index must be at least 1.
                If (A1FileID <> FileIds.FT_NO_TYPE) Then
                    If (A1FileIndex < 1) Then Exit Function
                End If

            Case enmContactType.FifoPop_Contact

                'decode operand
                Destination = UCase(Destination)
                ' A FIFO pop can write only to a register or a control word; literals and other
                ' prefixes fail.
                DecodeAddressFields(Destination)
                If (AddressField1 = "REG") Then
                    FileId = FileIds.FT_REG_NUMBER
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_REGISTERS) Then Exit Function
                    Else
                        Exit Function
                    End If
                ElseIf (AddressField1 = "CW") Then
                    FileId = FileIds.FT_CW_WORD
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_CONTROL_WORDS) Then Exit Function
                    Else
                        Exit Function
                    End If
                Else
                    Exit Function
                End If
                ' Parsed through FileId and FileIndex, then copied to the A2 fields, which
                ' CodeCommand reads; FileId and FileIndex are left holding the destination.
                A2FileID = FileId
                A2FileIndex = FileIndex
                If (A2FileIndex < 1) Then Exit Function

            Case enmContactType.Move_Contact


                'decode operand for A1
                Source = UCase(Source)
                Destination = UCase(Destination)
                ' Source follows the same rules as a FIFO push source: a known prefix or a plain
                ' integer literal.
                DecodeAddressFields(Source)
                If (AddressField1 = "REG") Then
                    A1FileID = FileIds.FT_REG_NUMBER
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_REGISTERS) Then Exit Function
                    Else
                        Exit Function
                    End If
                    A1FileIndex = FileIndex

                ElseIf (AddressField1 = "TMR") Then
                    A1FileID = FileIds.FT_TMR_CURRENT
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_TIMERS) Then Exit Function
                    Else
                        Exit Function
                    End If
                    A1FileIndex = FileIndex

                ElseIf (AddressField1 = "CNT") Then
                    A1FileID = FileIds.FT_CNT_CURRENT
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_COUNTERS) Then Exit Function
                    Else
                        Exit Function
                    End If
                    A1FileIndex = FileIndex

                ElseIf (AddressField1 = "CW") Then
                    A1FileID = FileIds.FT_CW_WORD
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_CONTROL_WORDS) Then Exit Function
                    Else
                        Exit Function
                    End If
                    A1FileIndex = FileIndex

                Else
                    If (IsNumericInt(Source) = True) Then
                        A1FileID = FileIds.FT_NO_TYPE
                        A1FileIndex = CInt(Source)
                    Else
                        Exit Function
                    End If
                End If
                If (A1FileID <> FileIds.FT_NO_TYPE) Then
                    If (A1FileIndex < 1) Then Exit Function
                End If

                'decode operand for A2
                DecodeAddressFields(Destination)
                ' The destination must be a file reference; no literal branch exists, so a plain
                ' number fails.
                If (AddressField1 = "REG") Then
                    FileId = FileIds.FT_REG_NUMBER
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_REGISTERS) Then Exit Function
                    Else
                        Exit Function
                    End If

                ElseIf (AddressField1 = "TMR") Then
                    ' Timer and counter destinations use the TEMP file ids, not the CURRENT ids
                    ' used when they are read as a source.
                    FileId = FileIds.FT_TMR_TEMP
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_TIMERS) Then Exit Function
                    Else
                        Exit Function
                    End If


                ElseIf (AddressField1 = "CNT") Then
                    FileId = FileIds.FT_CNT_TEMP
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_COUNTERS) Then Exit Function
                    Else
                        Exit Function
                    End If

                ElseIf (AddressField1 = "CW") Then
                    FileId = FileIds.FT_CW_WORD
                    If (IsNumericByte(AddressField2) = True) Then
                        FileIndex = CInt(AddressField2)
                        If (FileIndex > MAX_CONTROL_WORDS) Then Exit Function
                    Else
                        Exit Function
                    End If

                Else
                    Exit Function
                End If
                ' As with FIFO pop, the destination passes through FileId and FileIndex before
                ' landing in the A2 fields.
                A2FileID = FileId
                A2FileIndex = FileIndex
                If (A2FileIndex < 1) Then Exit Function

        End Select

        ' Reached only when no check above exited, so this is the single success path.
        ParseAddress = True

        ErrorHiLighted = False

    End Function
    ''' <summary>
    ''' Splits an address of the form TYPE:index.bit into AddressField1..3 and upper-cases each
    ''' part. It never fails; missing parts are left empty.
    ''' </summary>
    Private Sub DecodeAddressFields(ByVal Adr As String)

        'Adr should be in format xxx:ii.bb  where xxx=address type
        ' ii=index, and bb = bit address  Example BIN:1.2

        Dim i As Long
        Dim length As Long
        Dim c As String

        ' Cleared first so nothing from an earlier decode leaks into a shorter address.
        AddressField1 = ""
        AddressField2 = ""
        AddressField3 = ""

        length = Len(Adr)
        ' Copies characters until the first ':'. Without a colon the loop runs to the end, the
        ' whole text lands in AddressField1, and i ends at length + 1.
        For i = 1 To length
            c = Mid(Adr, i, 1)
            If (c = ":") Then
                Exit For
            Else
                AddressField1 = AddressField1 & c
            End If
        Next i

        ' Skips the colon. Example: for BIN:1.2 the colon is at 4, so the index scan starts at 5.
        i = i + 1
        length = Len(Adr)
        Dim X As Long
        ' Copies up to the first '.'; for BIN:1.2 X stops at 6 with AddressField2 = 1, and the
        ' remainder from 7 gives AddressField3 = 2. With no colon X starts past the end, so
        ' AddressField2 and AddressField3 come out empty.
        For X = i To length
            c = Mid(Adr, X, 1)
            If (c = ".") Then
                Exit For
            Else
                AddressField2 = AddressField2 & c
            End If
        Next X

        'grab the last field
        AddressField3 = UCase(Mid(Adr, X + 1))

        ' Upper-casing here lets the callers' Select and = tests match input in any case.
        AddressField1 = UCase(AddressField1)
        AddressField2 = UCase(AddressField2)

    End Sub 'DecodeAddressFields()
    ''' <summary>
    ''' Resolves BitAddress into FileId, FileIndex and, for word or status bits, FileBitIndex.
    ''' Returns True only at the end; any failed check returns False, possibly after FileId or
    ''' FileIndex has already changed.
    ''' </summary>
    Public Function ParseBitCommand() As Boolean

        ' Every branch below reads the fields from this decode.
        DecodeAddressFields(BitAddress)

        Select Case AddressField1

            ' Each prefix has its own upper bound for the one-based index and its own file id.
            Case "BIN"

                FileId = FileIds.FT_BIN_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_BITS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If

            Case "IN"

                FileId = FileIds.FT_IN_TYPE
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_INPUTS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If

            Case "OUT"

                FileId = FileIds.FT_OUT_TYPE
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_OUTPUTS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    ' Outputs also accept the labels 1A to 4B, which map to 1 through 8 in that
                    ' order; any other non-numeric text leaves 0 and fails.
                    FileIndex = 0
                    If (AddressField2 = "1A") Then FileIndex = 1
                    If (AddressField2 = "1B") Then FileIndex = 2
                    If (AddressField2 = "2A") Then FileIndex = 3
                    If (AddressField2 = "2B") Then FileIndex = 4
                    If (AddressField2 = "3A") Then FileIndex = 5
                    If (AddressField2 = "3B") Then FileIndex = 6
                    If (AddressField2 = "4A") Then FileIndex = 7
                    If (AddressField2 = "4B") Then FileIndex = 8
                    If (FileIndex < 1) Then Exit Function
                End If

            Case "CB"

                FileId = FileIds.FT_CB_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_CONTROL_BITS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If

            Case "REG"

                FileId = FileIds.FT_REG_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_REGISTERS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If
                ' Word bits need a third field from 0 to 15; REG:3 without a bit part fails here.
                If (IsNumericByte(AddressField3) = True) Then
                    FileBitIndex = CInt(AddressField3)
                    If (FileBitIndex > 15) Then Exit Function
                Else
                    Exit Function
                End If

            Case "CW"

                FileId = FileIds.FT_CW_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_CONTROL_WORDS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If
                If (IsNumericByte(AddressField3) = True) Then
                    FileBitIndex = CInt(AddressField3)
                    If (FileBitIndex > 15) Then Exit Function
                Else
                    Exit Function
                End If

            Case "TMR"

                FileId = FileIds.FT_TMR_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_TIMERS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If
                ' Timer status bits are given by name: DN maps to 0, EN to 1, TM to 2.
                If (UCase(AddressField3) = "DN") Then
                    FileBitIndex = 0
                ElseIf (UCase(AddressField3) = "EN") Then
                    FileBitIndex = 1
                ElseIf (UCase(AddressField3) = "TM") Then
                    FileBitIndex = 2
                Else
                    Exit Function
                End If

            Case "CNT"

                FileId = FileIds.FT_CNT_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_COUNTERS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If
                ' Counters accept only DN and EN, so CNT:1.TM fails.
                If (UCase(AddressField3) = "DN") Then
                    FileBitIndex = 0
                ElseIf (UCase(AddressField3) = "EN") Then
                    FileBitIndex = 1
                Else
                    Exit Function
                End If

            Case Else

                Exit Function

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Accepts the same prefixes, ranges and bit names as ParseBitCommand and fills the same
    ''' fields. ParseAddress then rejects the input and timer/counter bits it accepts for an output
    ''' element.
    ''' </summary>
    Public Function ParseOutputBitCommand() As Boolean

        ' Decoding again here means this method does not depend on an earlier decode.
        DecodeAddressFields(BitAddress)

        Select Case AddressField1

            Case "BIN"

                FileId = FileIds.FT_BIN_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_BITS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If

            Case "IN"

                FileId = FileIds.FT_IN_TYPE
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_INPUTS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If

            Case "OUT"

                FileId = FileIds.FT_OUT_TYPE
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_OUTPUTS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    FileIndex = 0
                    If (AddressField2 = "1A") Then FileIndex = 1
                    If (AddressField2 = "1B") Then FileIndex = 2
                    If (AddressField2 = "2A") Then FileIndex = 3
                    If (AddressField2 = "2B") Then FileIndex = 4
                    If (AddressField2 = "3A") Then FileIndex = 5
                    If (AddressField2 = "3B") Then FileIndex = 6
                    If (AddressField2 = "4A") Then FileIndex = 7
                    If (AddressField2 = "4B") Then FileIndex = 8
                    If (FileIndex < 1) Then Exit Function
                End If

            Case "CB"
                FileId = FileIds.FT_CB_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_CONTROL_BITS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If

            Case "CW"

                FileId = FileIds.FT_CW_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_CONTROL_WORDS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If
                If (IsNumericByte(AddressField3) = True) Then
                    FileBitIndex = CInt(AddressField3)
                    If (FileBitIndex > 15) Then Exit Function
                Else
                    Exit Function
                End If

            Case "REG"

                FileId = FileIds.FT_REG_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_REGISTERS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If
                If (IsNumericByte(AddressField3) = True) Then
                    FileBitIndex = CInt(AddressField3)
                    If (FileBitIndex > 15) Then Exit Function
                Else
                    Exit Function
                End If

            Case "TMR"

                FileId = FileIds.FT_TMR_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_TIMERS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If
                If (UCase(AddressField3) = "DN") Then
                    FileBitIndex = 0
                ElseIf (UCase(AddressField3) = "EN") Then
                    FileBitIndex = 1
                ElseIf (UCase(AddressField3) = "TM") Then
                    FileBitIndex = 2
                Else
                    Exit Function
                End If

            Case "CNT"

                FileId = FileIds.FT_CNT_BIT
                If (IsNumericByte(AddressField2) = True) Then
                    FileIndex = CInt(AddressField2)
                    If (FileIndex > MAX_COUNTERS) Then Exit Function
                    If (FileIndex < 1) Then Exit Function
                Else
                    Exit Function
                End If
                If (UCase(AddressField3) = "DN") Then
                    FileBitIndex = 0
                ElseIf (UCase(AddressField3) = "EN") Then
                    FileBitIndex = 1
                Else
                    Exit Function
                End If

            Case Else
                Exit Function

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Returns True only for a timer/counter element whose TCType is one of the three timer kinds;
    ''' counters and all other element types give False.
    ''' </summary>
    Public Function TimerContact() As Boolean

        ' VB's And and Or evaluate both sides, so TCType is read even when the element is not a
        ' timer/counter; the result is the same.
        If (ContactType = enmContactType.TC_Contact And (TCType = enmTCType.TON Or TCType = enmTCType.TOFF Or TCType = enmTCType.RTO)) Then
            Return True
        Else
            Return False
        End If

    End Function


End Class
