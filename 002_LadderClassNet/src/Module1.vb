' Holds the shared definitions for the ladder compiler: the accepted file signature strings, enums
' for branch insertion and timer or counter kinds, timer and counter record layouts, size limits,
' the numeric operand file ids with their FileIds aliases, and the text prefixes of operand file
' names. Stateless helpers split and join 16-bit words and bytes, shift a word, check whether text
' is a byte or 16-bit integer literal, and turn a quoted one- or two-character literal into a
' number.
Imports System.Runtime.InteropServices

Module Module1
    Public Const LadderFileSignature As String = "NetX Ladder File V1.0"
    Public Const LdrE_FileSignature As String = "NetX Ladder File V2.0"

    Public Enum enmBranchInsertMode
        StartPoint
        EndPoint
        Normal
    End Enum

    Public Enum enmTCType
        TON = 1
        TOFF
        RTO
        UP_CNT
        DN_CNT
    End Enum

    Public Structure TimerDataType
        Dim TimerPreset As Integer
        Dim TimerAccum As Integer
        Dim TimerDone As Integer
        Dim TimerEnabled As Integer
        Dim TimerTiming As Integer
    End Structure

    Public Structure CounterDataType
        Dim CounterPreset As Integer
        Dim CounterAccum As Integer 'LowWord
        Dim CounterDone As Integer
        Dim CounterEnabled As Integer
    End Structure

    ''' <summary>
    ''' Rung layout limits; clsRung.InitRung lays out one level of six positions, which matches
    ''' MAX_CONTACTS_PER_LEVEL.
    ''' </summary>
    Public Const MAX_LEVELS = 10
    Public Const MAX_CONTACTS_PER_LEVEL = 6
    Public Const LDR_BUS_MIN = 20
    Public Const LDR_BUS_MAX = 700

    Public Const MAX_TIMERS = 25
    Public Const MAX_COUNTERS = 10
    Public Const MAX_REGISTERS = 25
    Public Const MAX_BITS = 40
    Public Const MAX_CONTROL_WORDS = 62
    Public Const MAX_CONTROL_BITS = 25
    Public Const MAX_FIFO_SIZE = 20
    Public Const MAX_INPUTS = 72
    Public Const MAX_OUTPUTS = 72

    ''' <summary>
    ''' Operand file ids as stored in the compiled image; 0 marks an operand that is a constant
    ''' rather than a file reference.
    ''' </summary>
    Public Const CONSTANT_ARG As Byte = 0

    Public Const BIT_FILE As Byte = 1
    Public Const INPUT_FILE As Byte = 2
    Public Const OUTPUT_FILE As Byte = 3
    Public Const N_BIT_FILE As Byte = 4
    Public Const TIMER_BIT_FILE As Byte = 5
    Public Const COUNTER_BIT_FILE As Byte = 6
    Public Const TIMER_FILE As Byte = 7
    Public Const COUNTER_FILE As Byte = 8
    Public Const REG_FILE As Byte = 9
    Public Const TIMER_ACC_FILE As Byte = 10
    Public Const COUNTER_ACC_FILE As Byte = 11
    Public Const TIMER_PRE_FILE As Byte = 12
    Public Const COUNTER_PRE_FILE As Byte = 13
    Public Const CONTROL_WORD_FILE As Byte = 14
    Public Const CONTROL_BIT_FILE As Byte = 15
    Public Const CW_BIT_FILE As Byte = 16

    ''' <summary>
    ''' The operand file ids under the names clsContact uses; CodeCommand writes them into the image.
    ''' </summary>
    Public Enum FileIds As Byte
        FT_NO_TYPE = CONSTANT_ARG
        FT_BIN_BIT = BIT_FILE
        FT_IN_TYPE = INPUT_FILE
        FT_OUT_TYPE = OUTPUT_FILE
        FT_REG_BIT = N_BIT_FILE
        FT_TMR_BIT = TIMER_BIT_FILE
        FT_CNT_BIT = COUNTER_BIT_FILE
        FT_TMR_NUMBER = TIMER_FILE
        FT_CNT_NUMBER = COUNTER_FILE
        FT_REG_NUMBER = REG_FILE
        FT_TMR_CURRENT = TIMER_ACC_FILE
        FT_CNT_CURRENT = COUNTER_ACC_FILE
        FT_TMR_TEMP = TIMER_PRE_FILE
        FT_CNT_TEMP = COUNTER_PRE_FILE
        FT_CW_WORD = CONTROL_WORD_FILE
        FT_CB_BIT = CONTROL_BIT_FILE
        FT_CW_BIT = CW_BIT_FILE
    End Enum

    ''' <summary>
    ''' Text prefixes of the operand files as they appear in written addresses.
    ''' </summary>
    Public Const STR_LDRFILE_INTEGER = "REG"
    Public Const STR_LDRFILE_BINARY = "BIN"
    Public Const STR_LDRFILE_TIMER = "TMR"
    Public Const STR_LDRFILE_COUNTER = "CNT"
    Public Const STR_LDRFILE_CONTROL_WORD = "CW"
    Public Const STR_LDRFILE_CONTROL_BIT = "CB"
    Public Const STR_LDRFILE_INPUT = "IN"
    Public Const STR_LDRFILE_OUTPUT = "OUT"


    Public Structure RECT
        Dim Left As Long
        Dim Top As Long
        Dim Right As Long
        Dim Bottom As Long
    End Structure

    ''' <summary>
    ''' Returns the address of o, pinned only while it is read, as a 64-bit integer. A value type is
    ''' boxed on the way in, so the address is of the boxed copy, not the caller's variable.
    ''' </summary>
    Public Function VarPtr(ByVal o As Object) As Long
        Dim Pin As GCHandle = GCHandle.Alloc(o, GCHandleType.Pinned)
        VarPtr = Pin.AddrOfPinnedObject.ToInt64
        Pin.Free()
    End Function

    ''' <summary>
    ''' Returns the low 16 bits:
    ''' &amp;H12345678 gives &amp;H5678, and HiWord gives &amp;H1234.
    ''' </summary>
    Public Function LoWord(ByRef DWord As Long) As Integer
        Return DWord And &HFFFFL
    End Function

    ''' <summary>
    ''' The shift brings the sign bits of a negative Long down, but the mask keeps only bits 16 to
    ''' 31, so -1 gives &amp;HFFFF.
    ''' </summary>
    Public Function HiWord(ByRef DWord As Long) As Integer
        Return (DWord >> 16) And &HFFFFL

    End Function

    ''' <summary>
    ''' Keeps bits 0 to 7, so &amp;H1234 gives &amp;H34; HiByte keeps bits 8 to 15 and gives
    ''' &amp;H12.
    ''' </summary>
    Public Function LoByte(ByRef DWord As Long) As Byte
        Return DWord And &HFFL
    End Function

    Public Function HiByte(ByRef DWord As Long) As Byte
        Return (DWord >> 8) And &HFFL

    End Function

    ''' <summary>
    ''' Joins two bytes back into a 16-bit value, the reverse of HiByte and LoByte: (&amp;H12,
    ''' &amp;H34) gives 18 * 256 + 52 = 4660, which is &amp;H1234.
    ''' </summary>
    Public Function Xlat2Int(ByVal hiByte As Byte, ByVal loByte As Byte) As Integer
        Return CInt(hiByte) * 256 + loByte
    End Function

    ''' <summary>
    ''' Multiplies by 2 ^ ShiftBy and keeps the low 16 bits as a value from 0 to 65535; both
    ''' branches give the same bits. Word 3 shifted by 15 gives 98304 (&amp;H18000), of which 32768
    ''' is kept.
    ''' </summary>
    Public Function BitShiftWord(ByVal Word As Integer, ByVal ShiftBy As Integer) As Integer
        Dim RWord As Long
        RWord = CLng(Word * (2 ^ ShiftBy))
        If RWord And 32768 Then
            Return (RWord And 32767) Or 32768
        Else
            Return RWord And 65535
        End If
    End Function

    Public Function IsNumericByte(ByVal Num As String) As Boolean
        ' The function starts as False, so each Exit Function rejects the text: any minus sign,
        ' more than three characters, or non-numeric text. "256" passes here and is rejected by
        ' the range check below.
        If InStr(1, Num, "-") Or Len(Num) > 3 Or Not IsNumeric(Num) Then Exit Function
        If CInt(Num) > 255 Then Exit Function
        IsNumericByte = True
    End Function

    Public Function IsNumericInt(ByVal Num As String) As Boolean
        ' Six characters allow "-32768"; the range check then keeps the value within a signed
        ' 16-bit integer.
        If Len(Num) > 6 Or Not IsNumeric(Num) Then Exit Function
        If CLng(Num) > 32767 Or CLng(Num) < -32768 Then Exit Function
        IsNumericInt = True
    End Function

    Public Function IsString2Chr(ByVal Num As String, ByRef nDat As Integer) As Boolean
        Dim A As Byte
        Dim b As Byte
        ' Only 'A' or 'AB' shapes pass: three or four characters with a single quote at each end.
        If Len(Num) > 4 Or Len(Num) < 3 Then Exit Function
        If Not Left$(Num, 1) = "'" Then Exit Function
        If Not Right$(Num, 1) = "'" Then Exit Function
        IsString2Chr = True
        A = Asc(Mid$(Num, 2, 1))
        ' In the three-character form the third character is the closing quote, so b stays 0 and
        ' 'A' gives 65 * 256 = 16640, while 'AB' gives 65 * 256 + 66 = 16706.
        If Not Mid$(Num, 3, 1) = "'" Then
            b = Asc(Mid$(Num, 3, 1))
        End If
        nDat = Xlat2Int(A, b)

    End Function

End Module
