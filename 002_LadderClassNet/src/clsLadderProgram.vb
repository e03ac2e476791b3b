' Loads a ladder program from a text file into a list of clsRung objects and compiles those rungs
' into a byte image in LadderBinaryCode. Per rung, ValidateRung numbers the contacts and their
' nodes, TraverseRungInputs walks every path from the left rail to the output node through
' ParseRung and GenerateCode, and TraverseRungOutputs emits the output contacts. LadderOffset is
' the write cursor that all these steps share, and OrSetCount counts the paths found in the
' current rung. CompileLadder reads RungList, which ReadProgram fills, and a checksum of the image
' is stored after a successful compile.
Imports System.Runtime.InteropServices

Public Class clsLadderProgram
    Public LadderFile As String
    Dim LdrDCHeight As Long
    Public RungList As Collection
    Public SelectedRung As clsRung
    Public Dirty As Boolean
    Dim LastRungNumber As Integer
    Public VisibleRungList As Collection
    Dim LadderViewInited As Boolean
    Public ViewOffsetY As Long
    Dim LadderHeader As String
    Public LadderSize As Integer
    Public LadderCheckSum As Integer
    Dim LadderOffset As Integer
    Dim OrSetCount As Integer

    Private InternalCompileError As Boolean
    Private InternalErrorString As String

    Public ProgId As Long

    ''' <summary>
    ''' Image buffer with indices 0 to 4000; CompileLadder always starts writing at index 0 and sets
    ''' LadderSize to the number of bytes used.
    ''' </summary>
    Public LadderBinaryCode(4000) As Byte 'Ladder verion 2.0 can have only 4000 O/P codes

    ''' <summary>
    ''' Returns False when LadderFile is empty, when the first field is neither signature, or on any
    ''' file error. File number 2 stays open during the loop because clsRung.ReadFromFile reads its
    ''' fields from that same number.
    ''' </summary>
    Public Function ReadProgram() As Boolean
        Dim iRung As clsRung
        On Error GoTo FileError

        RungList = New Collection
        iRung = Nothing

        ' ReadProgram still holds its default of False here.
        If Len(LadderFile) = 0 Then Return ReadProgram

        FileOpen(2, LadderFile, OpenMode.Input)
        Dim desc As String = ""
        Input(2, desc)
        If Not (desc = LadderFileSignature Or desc = LdrE_FileSignature) Then
            MsgBox("Bad file format/Version. Unable to load ladder file", MsgBoxStyle.Critical)
            FileClose(2)
            Return ReadProgram
        End If

        ' The header field is kept as read and is not parsed.
        Input(2, LadderHeader)
        Do Until EOF(2)
            iRung = New clsRung
            ' InitRung runs first so the rung has its owning program before it reads contacts.
            iRung.InitRung(Me)
            iRung.ReadFromFile()
            RungList.Add(iRung)
        Loop
        FileClose(2)
        On Error GoTo 0
        Dirty = False
        ReadProgram = True
        ' Rungs are renumbered 1, 2, 3 ... in list order, replacing the numbers that were read
        ' from the file.
        ResetRungNumbers()
        Exit Function
' Any runtime error jumps here; the file is closed and the function returns False.
FileError:
        FileClose(2)
        MsgBox("Unable to open ladder file", MsgBoxStyle.Critical)
        On Error GoTo 0
    End Function

    Public Sub ResetRungNumbers()
        Dim iRung As clsRung

        ' LastRungNumber ends one past the count, so for three rungs it ends at 4.
        LastRungNumber = 1
        For Each iRung In RungList
            iRung.RungNumber = LastRungNumber
            LastRungNumber = LastRungNumber + 1
        Next
    End Sub

    ''' <summary>
    ''' Each rung is written as: rung number, total rung length, length up to the end of the input
    ''' section, path count, the paths, output count, then the outputs. Both lengths are measured
    ''' from the rung's first byte. For example, inputs ending 40 bytes after the start and 8 more
    ''' bytes of outputs put 40 in the third byte and 48 in the second.
    ''' </summary>
    Public Function CompileLadder() As Boolean
        Dim contList As Collection
        Dim ladList As Collection
        Dim contactCount As Integer
        Dim Rung As clsRung
        Dim lenOffset As Long
        Dim rungnumOffset As Long
        Dim WriteError As Boolean

        CompileLadder = False

        InternalCompileError = False

        If RungList.Count = 0 Then
            MsgBox("No Rung found!!!")
            Exit Function
        End If

        ladList = New Collection
        contList = New Collection

        LadderOffset = 0
        For Each Rung In RungList
            contactCount = contactCount + Rung.ContactList.Count
            Dim lastRungOffset As Integer = LadderOffset
            LadderBinaryCode(LadderOffset) = Rung.RungNumber
            LadderOffset = LadderOffset + 1

            lenOffset = LadderOffset
            LadderOffset = LadderOffset + 1
            rungnumOffset = LadderOffset
            LadderOffset = LadderOffset + 1
            ' ValidateRung must run before the traversal because it sets the ContactID, PointA and
            ' PointB values that ParseRung matches on.
            If Not ValidateRung(Rung) Then
                MsgBox("Compile Error in Rung # " & Rung.RungNumber)
                WriteError = True
                Exit For
            End If

            If Not TraverseRungInputs(Rung) Then
                MsgBox("Compile Error in Rung # " & Rung.RungNumber)
                WriteError = True
                Exit For
            Else
                ' A length must fit in one byte. A larger rung sets InternalCompileError, which is
                ' only reported after the loop, so the remaining rungs are still compiled.
                If LadderOffset - lastRungOffset < 256 Then
                    LadderBinaryCode(rungnumOffset) = LadderOffset - lastRungOffset
                Else
                    InternalCompileError = True
                    InternalErrorString = "Rung " & Rung.RungNumber & " exceeds size limit - simplify"
                End If
            End If

            If Not TraverseRungOutputs(Rung) Then
                MsgBox("Compile Error in Rung # " & Rung.RungNumber)
                WriteError = True
                Exit For
            Else
                If LadderOffset - lastRungOffset < 256 Then
                    LadderBinaryCode(lenOffset) = LadderOffset - lastRungOffset
                Else
                    InternalCompileError = True
                    InternalErrorString = "Rung " & Rung.RungNumber & " exceeds size limit - simplify"
                End If
            End If
        Next

        ' An internal error wins over success, so the function returns False and LadderSize keeps
        ' its old value.
        If InternalCompileError Then
            MsgBox(InternalErrorString, MsgBoxStyle.Critical)
            Exit Function
        End If

        If Not WriteError Then
            LadderSize = LadderOffset
            CompileLadder = True
        End If

        ' The checksum is only refreshed after a compile with no errors.
        If CompileLadder = True Then LadderCheckSum = spCheckSum()

    End Function

    ''' <summary>
    ''' Gives contacts ids 1, 2, 3 ... in list order and turns each level and position into node
    ''' numbers. A contact at position 3 with PointALevel 2 and PointBLevel 1 gets A = 13 and B = 4,
    ''' and one at position 5 on level 1 gets B = 6, the node that feeds the output at position 6. A
    ''' failed ParseAddress returns the default False.
    ''' </summary>
    Public Function ValidateRung(ByRef Rung As clsRung) As Boolean
        Dim Contact As clsContact
        Dim curID As Byte

        curID = 1
        For Each Contact In Rung.ContactList
            Contact.ContactID = curID
            curID = curID + 1
            Contact.PointA = (Contact.PointALevel - 1) * 10 + Contact.Position
            Contact.PointB = (Contact.PointBLevel - 1) * 10 + Contact.Position + 1
            If Not Contact.ParseAddress Then
                Exit Function
            End If
        Next
        Return True
    End Function

    Function TraverseRungOutputs(ByRef Rung As clsRung) As Boolean
        Dim LastOutOffset As Integer
        Dim Contact As clsContact
        Dim outcount As Integer

        ' The output count byte is reserved first and filled after the loop, once outcount is
        ' known.
        LastOutOffset = LadderOffset
        LadderOffset = LadderOffset + 1

        For Each Contact In Rung.ContactList
            If Contact.Position = 6 Then
                'point A of the O/P contact (col pos 6) is the driver!!
                Contact.CodeCommand(LadderOffset, LadderBinaryCode, Rung.RungNumber)
                outcount = outcount + 1
            End If
        Next
        LadderBinaryCode(LastOutOffset) = outcount
        Return True
    End Function

    ''' <summary>
    ''' Each contact whose PointA is 1, the left rail, starts a path string that holds its ContactID
    ''' as one character. The path count byte at SOrigin is filled after every path has been
    ''' generated.
    ''' </summary>
    Public Function TraverseRungInputs(ByRef Rung As clsRung) As Boolean
        Dim Contact As clsContact
        Dim SOrigin As Object
        Dim StrPath As String

        OrSetCount = 0
        SOrigin = LadderOffset
        LadderOffset = LadderOffset + 1


        For Each Contact In Rung.ContactList
            'find the contact on the extreme left of the rung and onwards flowwise to the right
            'PointA = 1 : means from left-rail...
            If Contact.PointA = 1 Then
                'we get here, when we found the contact on the left extreme...
                'S-Point is the starting point for finding all paths...all paths start to the right of the left rail!
                StrPath = Chr(Contact.ContactID)
                ParseRung(Contact, StrPath, Rung)
            End If
        Next

        LadderBinaryCode(SOrigin) = OrSetCount
        Return True
    End Function

    ''' <summary>
    ''' Depth-first search of the contact graph. The path is a string with one Chr(ContactID)
    ''' character per contact; reaching node 6 turns it into bytes and hands it to GenerateCode as
    ''' one OR branch. Otherwise the search follows every contact whose PointA equals this contact's
    ''' PointB.
    ''' </summary>
    Public Sub ParseRung(ByRef StartContact As clsContact, ByRef PathStr As String, ByRef Rung As clsRung)
        Dim Linking As String
        Dim Contact As clsContact
        Dim PListStr As String
        Dim PathList(15) As Byte
        Dim pathLen As Integer
        Dim I As Integer
        '						(12,1)
        '						    \
        '	  (11,1)----(9,1)--(7,1) (14,1)
        '				     \    /    /
        ' (25,1)---(4,2)---(5,2)--(19,1)----(23,1)--(1,1)
        '	\					\		   /      /
        '	 ---(3,1)(10,1)		---(16,1)  /      /
        '					   \		  /      /
        '					    ---(17,1)(6,1)-/

        Linking = PathStr

        If StartContact.PointB = 6 Then 'If in output relay O/P terminal 6 is the next (PointB) element
            'we came to the end of the Path...folow this path and store it's code
            PListStr = " "
            pathLen = Len(PathStr)
            For I = 1 To pathLen
                PathList(I) = Asc(Mid$(PathStr, I, 1))
                PListStr = PListStr & " " & PathList(I)
            Next I
            OrSetCount = OrSetCount + 1
            GenerateCode(Rung, PathList, I - 1)

        Else
            'search the remaining contacts to the right of the current contact that has it's A-Point conneted to our Relay B-Point 6
            For Each Contact In Rung.ContactList
                ' Nodes match by number alone, so a branch from another level joins wherever its
                ' node number is the same.
                If Contact.PointA = StartContact.PointB Then
                    PathStr = PathStr & Chr(Contact.ContactID)
                    ParseRung(Contact, PathStr, Rung)	'same as recursive in asm..
                    ' Restoring the prefix lets each sibling branch start from the same path
                    ' rather than from the previous branch's extension.
                    PathStr = Linking	'take back the remaining code
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Writes one path as a contact count, a skip length, and the code for each contact in path
    ''' order. The skip length runs from the count byte to the end of this path's code, so a reader
    ''' can jump over the whole path.
    ''' </summary>
    Public Sub GenerateCode(ByRef Rung As clsRung, ByRef PathList() As Byte, ByRef PathCount As Integer)
        Dim C As Integer
        Dim Contact As clsContact
        Dim SkipOffset As Integer
        Dim SOffset As Integer
        Dim lastCodeOffset As Integer

        lastCodeOffset = LadderOffset

        SOffset = LadderOffset
        LadderBinaryCode(LadderOffset) = PathCount
        LadderOffset = LadderOffset + 1

        SkipOffset = LadderOffset 'the jump offset
        LadderOffset = LadderOffset + 1

        For C = 1 To PathCount
            For Each Contact In Rung.ContactList
                If Contact.ContactID = PathList(C) Then
                    ' A short contact emits no code and lowers the count, so a path of three
                    ' contacts with one short contact stores 2.
                    If Contact.ContactType = clsContact.enmContactType.Short_Contact Then
                        LadderBinaryCode(SOffset) = LadderBinaryCode(SOffset) - 1
                    Else
                        Contact.CodeCommand(LadderOffset, LadderBinaryCode, Rung.RungNumber)
                    End If
                    ' ValidateRung gives each contact a unique id, so the first match is the only
                    ' match.
                    Exit For
                End If
            Next
        Next C

        If (LadderOffset - lastCodeOffset) < 256 Then
            LadderBinaryCode(SkipOffset) = LadderOffset - lastCodeOffset
        Else
            InternalCompileError = True
            InternalErrorString = "Rung " & Rung.RungNumber & " exceeds size limit - simplify"
        End If

    End Sub

    ''' <summary>
    ''' Works the same way as Module1.VarPtr; within this class a bare VarPtr call resolves to this
    ''' member.
    ''' </summary>
    Function VarPtr(ByVal o As Object) As Long
        Dim Pin As GCHandle = GCHandle.Alloc(o, GCHandleType.Pinned)
        VarPtr = Pin.AddrOfPinnedObject.ToInt64
        Pin.Free()
    End Function
    Public gLastFindContact As clsContact

    ''' <summary>
    ''' Widening each byte to Int16 before Not makes byte b add -(b + 1), and the final Not turns
    ''' the total into the byte sum plus the byte count minus one, kept to 16 bits. For example,
    ''' bytes 1 and 2 give -2 + -3 = -5, and Not -5 = 4.
    ''' </summary>
    Private Function spCheckSum() As UInt16
        Dim res As Integer
        Dim val As Int16
        Dim I As Int16

        Dim intWord As UInt16
        Dim CoreOffSet As UInt16
        CoreOffSet = 0

        res = 0
        For I = CoreOffSet To LadderSize - 1
            val = LadderBinaryCode(I)
            val = Not val
            res = res + val
        Next I

        res = Not res
        intWord = res And &HFFFF


        Return intWord

    End Function


End Class
