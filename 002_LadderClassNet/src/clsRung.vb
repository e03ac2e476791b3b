''' <summary>
''' Represents one rung: its contacts are kept in a keyed Collection sorted by level and then
''' position, together with the rung number, comment and counters read with it. InitRung links the
''' rung to its program and seeds six contacts on level 1 at positions 1 through 6. ReadFromFile
''' then reads the rung fields and its contacts from file number 2 until a contact read fails or the
''' file ends. Contacts are keyed by position text followed by level text and ordered by SortKey =
''' Position + (Level - 1) * 100, using a recursive partition sort that moves items with
''' InterChange.
''' </summary>
Public Class clsRung
    Public ContactList As New Collection
    Public RungNumber As Long = 1
    Public RungLabel As String
    Public Comment As String
    Dim CmtLine(5) As String
    Public CmtLineCount As Integer
    Private LadderProg As clsLadderProgram
    ''' <summary>
    ''' Next id that AddContact gives out, starting at 1.
    ''' </summary>
    Public LastContactID As Long = 1
    Public LevelCount As Integer = 1

    Public Sub ReadFromFile()
        Dim cContact As clsContact
        For Each cContact In ContactList
            ContactList.Remove(1)
        Next cContact
        cContact = Nothing
        ' Fields are read in this order: last contact id, level count, rung number, comment, then
        ' the contacts.
        Input(2, LastContactID)
        Input(2, LevelCount)
        Input(2, RungNumber)
        Input(2, Comment)

        Do While Not EOF(2)
            cContact = New clsContact
            cContact.InitContact(0, 0, 0, 0, 0, LadderProg)
            If Not cContact.ReadFromFile() Then Exit Do
            ' Position 3 on level 2 gives 103, so it sorts after every level-1 contact, whose keys
            ' run from 1 to 6.
            cContact.SortKey = cContact.Position + ((cContact.Level - 1) * 100)
            ' The key for position 3 on level 2 is "32"; adding a second contact with an existing
            ' key makes Add throw.
            ContactList.Add(cContact, CStr(cContact.Position) & CStr(cContact.Level))
        Loop
        SortContacts(ContactList)
        SortContacts(ContactList)
    End Sub

    Public Sub InitRung(ByVal lProg As clsLadderProgram)

        LadderProg = lProg

        AddContact(1, 1, 1, 1)
        AddContact(2, 1, 1, 1)
        AddContact(3, 1, 1, 1)
        AddContact(4, 1, 1, 1)
        AddContact(5, 1, 1, 1)
        AddContact(6, 1, 1, 1)
        LevelCount = 1
    End Sub

    Private Function AddContact(ByVal Position As Long, ByVal Level As Long, ByVal ALevel As Long, ByVal BLevel As Long) As clsContact
        Dim NewCon As clsContact

        NewCon = New clsContact
        NewCon.InitContact(Position, Level, ALevel, BLevel, LastContactID, LadderProg)
        LastContactID = LastContactID + 1
        ContactList.Add(NewCon, CStr(NewCon.Position) & CStr(NewCon.Level))
        NewCon.SortKey = NewCon.Position + ((NewCon.Level - 1) * 100)
        SortContacts(ContactList)
        AddContact = NewCon
    End Function
    Private Sub SortContacts(ByRef cList As Collection)
        SortContactList(1, cList.Count, cList)
    End Sub

    Private Sub SortContactList(ByVal m As Integer, ByVal n As Integer, ByRef cList As Collection)
        Dim I As Integer
        Dim J As Integer
        Dim V As Integer

        If m = n Or m = 0 Or n = 0 Or m > n Then Exit Sub
        I = m
        J = n + 1
        V = cList.Item(m).SortKey

        Do
            Do
                If I = cList.Count Then Exit Do
                I = I + 1
            Loop While cList.Item(I).SortKey < V
            Do
                If J = 1 Then Exit Do
                J = J - 1
            Loop While cList.Item(J).SortKey > V
            If I < J Then Call InterChange(I, J, cList)
        Loop While I < J
        Call InterChange(m, J, cList)
        Call SortContactList(m, J - 1, cList)
        Call SortContactList(J + 1, n, cList)
    End Sub

    ''' <summary>
    ''' Collection has no replace-by-index, so the item at the lower index is removed and re-added
    ''' after index n - 1 under its rebuilt key, which puts it at index n. The item that was at n,
    ''' now at n - 1, is then removed and re-added before index m, so the two trade places and the
    ''' items between stay where they were.
    ''' </summary>
    Private Sub InterChange(ByVal m As Integer, ByVal n As Integer, ByRef cList As Collection)
        Dim V As Object
        Dim W As Object
        Dim T As Integer
        Dim K As String

        If n = m Then Exit Sub
        If n < m Then
            T = n
            n = m
            m = T
        End If
        V = cList.Item(m)
        cList.Remove(m)
        K = CStr(V.Position) & CStr(V.Level)
        cList.Add(V, K, after:=n - 1)
        W = cList.Item(n - 1)
        cList.Remove(n - 1)
        cList.Add(W, CStr(W.Position) & CStr(W.Level), before:=m)
    End Sub
End Class
