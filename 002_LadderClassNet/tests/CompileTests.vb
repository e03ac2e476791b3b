Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Writes ladder text to temp files, reads it with ReadProgram, compiles it, and compares the byte
''' image and checksum with fixed values.
''' </summary>
Public Class CompileTests

    ' One contact record in the order clsContact.ReadFromFile reads it.
    Private Shared Function Contact(contactType As Integer, position As Integer, Optional bitAddress As String = "",
                                    Optional tcType As Integer = 0, Optional tcIndex As Integer = 0, Optional tcPreset As Integer = 0,
                                    Optional source As String = "", Optional destination As String = "",
                                    Optional level As Integer = 1) As String
        ' The fields follow the order the reader expects, with the level placeholder used three
        ' times. Strings carry doubled quotes and #FALSE# is the Write form of a Boolean. Each
        ' record ends with a CRLF.
        Return String.Format("""NewContact"",{8},"""",{0},{8},{1},1,1,""{2}"",{3},{4},{5},"""","""",""{6}"",""{7}"",0,#FALSE#,1,{8},"""",""""",
                             contactType, position, bitAddress, tcType, tcIndex, tcPreset, source, destination, level) & vbCrLf
    End Function

    Private Shared Function Shorts() As String
        ' Fills positions 2 to 5 with type 4 contacts, between the first contact and the one at
        ' position 6.
        Return Contact(4, 2) & Contact(4, 3) & Contact(4, 4) & Contact(4, 5)
    End Function

    ' Rung 1: IN:1 drives TON timer 1 with preset &H1234. Rung 2: TMR:1.DN (normally closed)
    ' moves the constant 5 into the preset of timer 2.
    Private Shared Function WriteLadder(signature As String) As clsLadderProgram
        ' Each rung opens with a "7,1,9" header line. Only the first rung has an EndRung marker,
        ' so the second one ends at end of file.
        Dim text As String = """" & signature & """" & vbCrLf & """test header""" & vbCrLf &
            "7,1,9,""first""" & vbCrLf & Contact(0, 1, "IN:1") & Shorts() & Contact(3, 6, tcType:=1, tcIndex:=1, tcPreset:=&H1234) &
            """EndRung""" & vbCrLf &
            "7,1,9,""second""" & vbCrLf & Contact(1, 1, "TMR:1.DN") & Shorts() & Contact(8, 6, source:="5", destination:="TMR:2")
        Return Program(text)
    End Function

    Private Shared Function Program(text As String) As clsLadderProgram
        ' GetTempFileName creates the file. The ladder is not read here; ReadProgram reads
        ' LadderFile later.
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllText(file, text)
        Dim ladder As New clsLadderProgram
        ladder.LadderFile = file
        Return ladder
    End Function

    <Theory>
    <InlineData("NetX Ladder File V2.0")>
    <InlineData("NetX Ladder File V1.0")>
    Public Sub ReadsAndCompilesToTheImage(signature As String)
        ' Both signature versions are expected to give the same image.
        Dim program As clsLadderProgram = WriteLadder(signature)

        Assert.True(program.ReadProgram())
        Assert.Equal(2, program.RungList.Count)
        ' CompileLadder works on the rungs that ReadProgram filled, so it must come second.
        Assert.True(program.CompileLadder())

        ' The preset &H1234 appears low byte first as &H34,&H12, and the constant 5 appears as
        ' 5,0.
        Dim expected As Byte() = {
            1, 16, 10, 1, 1, 6, 0, 0, 2, 0, 1, 3, 1, 0, &H34, &H12,
            2, 19, 11, 1, 1, 7, 1, 0, 5, 0, 0, 1, 8, 0, 5, 0, 12, 1, 0}
        Assert.Equal(35, program.LadderSize)
        ' The buffer can be longer than LadderSize, so only the first 35 bytes are compared. Those
        ' bytes sum to 186, so the expected checksum is 220.
        Assert.Equal(expected, program.LadderBinaryCode.Take(35).ToArray())
        ' The sum of (byte + 1) over the image, less one.
        Assert.Equal(186 + 35 - 1, program.LadderCheckSum)
    End Sub

    ' Contacts are kept in level, then position order, whatever order the file lists them in.
    <Fact>
    Public Sub ReadContactsAreSortedByLevelThenPosition()
        ' The contacts are listed out of order, with two of them on level 2.
        Dim program As clsLadderProgram = CompileTests.Program("""NetX Ladder File V2.0""" & vbCrLf & """header""" & vbCrLf &
            "9,2,1,""""" & vbCrLf & Contact(4, 2) & Contact(4, 5) & Contact(4, 4) & Contact(4, 1, level:=2) & Contact(4, 3) &
            Contact(4, 6) & Contact(4, 2, level:=2) & Contact(4, 1))

        Assert.True(program.ReadProgram())
        Dim rung As clsRung = program.RungList(1)
        ' Per the data, SortKey is position on level 1 and 100 plus position on level 2.
        Assert.Equal({1L, 2L, 3L, 4L, 5L, 6L, 101L, 102L}, rung.ContactList.Cast(Of clsContact).Select(Function(c) c.SortKey))
    End Sub

    ' A file that fails part way through is closed, so the next file still reads.
    <Fact>
    Public Sub AFileThatFailsToReadLeavesTheNextReadable()
        ' A failing read can open a form that blocks. This timer closes the last open form every
        ' 100 ms so the test does not hang.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault()?.Close()
        closer.Start()
        Try
            ' "x" where a number belongs makes the read fail right after the header.
            Assert.False(CompileTests.Program("""NetX Ladder File V2.0""" & vbCrLf & """header""" & vbCrLf & "x,1,9,""""" & vbCrLf).ReadProgram())
            Assert.True(WriteLadder("NetX Ladder File V2.0").ReadProgram())
        Finally
            ' Disposing the timer stops it from closing forms after this test ends.
            closer.Dispose()
        End Try
    End Sub

End Class
