''' <summary>
''' Shows named dictionary entries read from dictlist.lcd, displays the selected entry's text from
''' BigArray, and collects edits in BigArrayMod for saving. Loading fills the parallel arrays
''' DictListNames and DictListItems, so list row n, name n and BigArray entry n share one index.
''' LoadDictionary runs only after that, and row 0 is then selected. A row's name can be edited in
''' place through the ChangeListItem box, and the names are written back with
''' SaveDictionaryItemNames. Entries are saved by the Save button or, while DictAutoSave is on, on
''' every text change; the Insert buttons are enabled only while Script is visible and this form is
''' active.
''' </summary>
Public Class Dictionary
    ''' <summary>
    ''' Raw text of the selected entry as taken from BigArray, before SpecialDisplay formats it into
    ''' DictBox.
    ''' </summary>
    Dim PreEntry As String
    ''' <summary>
    ''' Length of PreEntry, passed to SpecialDisplay along with it.
    ''' </summary>
    Dim EntryLen As Integer

    Private Sub Dictionary_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The special panel stays open only if the Script window still needs it.
        If Script.Visible = False Then
            MDIMain.SpecialPanel.Visible = False
        End If

        ' With this window gone there is nothing to insert from, so both Insert buttons are
        ' disabled.
        Script.InsertBut.Enabled = False
        Me.InsBut.Enabled = False
    End Sub

    Private Sub Dictionary_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus, Me.Activated, DictList.GotFocus
        If Script.Visible = True Then
            Script.InsertBut.Enabled = True
            Me.InsBut.Enabled = True
        End If
    End Sub

    Private Sub Dictionary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' AutoSave follows the box, which a new window shows unchecked.
        DictAutoSave = CheckBox2.Checked
        'Load The Names of the Dictionary Sections
        Try
            Dim appPath As String = Application.StartupPath
            Dim FN$ = appPath & "\dictlist.lcd"
            Dim fleReader As New System.IO.StreamReader(FN)
            Dim strReaderLine As String
            Dim i As Long = 0
            Dim count As Long = 0
            Dim label As String = "0A"

            strReaderLine = fleReader.ReadLine()

            While strReaderLine IsNot Nothing
                strReaderLine = strReaderLine.Trim

                If i = &H100 Then
                    label = "0B"
                End If
                If i = &H100 Then
                    i = &H0
                End If

                ' Every line, a blank one too, gets its row, so that row n stays entry n.
                Me.DictList.Items.Add((label & Dec2Hex(i) & " - " & strReaderLine))

                ' The prefix is kept apart from the name so ChangeListItem_KeyPress can rebuild
                ' the row after a rename.
                DictListNames(count) = label & Dec2Hex(i) & " - "

                DictListItems(count) = strReaderLine
                count += 1

                i += 1
                strReaderLine = fleReader.ReadLine()
            End While
            fleReader.Close()
            ' Setting SelectedIndex fires SelectedIndexChanged, which shows entry 0. With an empty
            ' file this throws, and the Catch reports it.
            LoadDictionary(Me)
            DictList.SelectedIndex = 0
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Read Error")
        End Try

    End Sub

    Private Sub DictList_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DictList.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            Dim Index As Integer = DictList.SelectedIndex
            Dim VisibleRow As Integer = Index - DictList.TopIndex
            ' Assumes 13-pixel rows. If row 12 is selected and TopIndex is 10, the edit box sits
            ' 26 pixels below the list's top.
            ChangeListItem.Top = DictList.Location.Y + (VisibleRow * 13)

            ChangeListItem.Left = DictList.Left + 37
            ChangeListItem.Text = DictListItems(Index)
            ChangeListItem.Visible = True
            ChangeListItem.Focus()
        End If
    End Sub

    Private Sub DictList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DictList.MouseDoubleClick
        Dim Index As Integer = DictList.SelectedIndex
        ' A double-click places the box by the mouse position instead of by row arithmetic.
        ChangeListItem.Top = e.Y + 20
        ChangeListItem.Left = DictList.Left + 37
        ChangeListItem.Text = DictListItems(Index)
        ChangeListItem.Visible = True
        ChangeListItem.Focus()
    End Sub

    Private Sub DictList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DictList.SelectedIndexChanged
        If DictList.SelectedIndex <> -1 Then
            ' AutoSave waits while the chosen entry is shown, so that showing it saves nothing.
            Dim AutoSave As Boolean = DictAutoSave
            DictAutoSave = False
            DictBox.Text = ""
            ' BigArray is indexed by list row, so the entry follows the selection.
            PreEntry = BigArray(DictList.SelectedIndex)
            EntryLen = Len(PreEntry)
            SpecialDisplay(PreEntry, DictBox, EntryLen)
            DictAutoSave = AutoSave
        End If
    End Sub

    Private Sub DictBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DictBox.KeyUp
        ' Records the edit without saving; SaveBut or AutoSave writes it out later.
        BigArrayMod(DictList.SelectedIndex) = DictBox.Text
    End Sub


    Private Sub InsBut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InsBut.Click
        Script.InsertWord()
    End Sub

    Private Sub HexBut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HexBut.Click
        Dim i As Integer
        Dim value As String = ""
        Dim Temp$

        Dim Dat$ = DictBox.SelectedText
        ' Replaces each selected character with "&" followed by Dec2Hex of its character code,
        ' e.g. "AB" becomes "&" & Dec2Hex(65) & "&" & Dec2Hex(66).
        For i = 0 To Len(Dat$) - 1
            Temp$ = Dec2Hex(Asc(Mid(Dat$, i + 1, 1)))
            value = value & "&" & Temp$
        Next i
        DictBox.SelectedText = value
    End Sub


    Private Sub ChangeListItem_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ChangeListItem.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            Dim Index As Integer = DictList.SelectedIndex

            DictListItems(Index) = ChangeListItem.Text
            ' Removing and reinserting at the same index replaces the row text. The removal clears
            ' the selection, so it is set again, which also redisplays the entry.
            DictList.Items.RemoveAt(Index)
            DictList.Items.Insert(Index, DictListNames(Index) & DictListItems(Index))
            ChangeListItem.Visible = False
            DictList.SelectedIndex = Index
            DictList.Focus()
            SaveDictionaryItemNames()
        End If
    End Sub

    Private Sub ChangeListItem_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangeListItem.LostFocus
        Me.ChangeListItem.Visible = False
    End Sub

    Private Sub SaveBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBut.Click
        ' Takes the box text first, so the save includes typing not yet recorded by KeyUp.
        BigArrayMod(DictList.SelectedIndex) = DictBox.Text
        SaveDictionary()
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked = False Then
            DictAutoSave = False
        Else
            DictAutoSave = True
        End If
    End Sub

    Private Sub DictBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DictBox.TextChanged
        ' With AutoSave on, every keystroke stores the entry and rewrites the dictionary.
        If DictAutoSave = True Then
            BigArrayMod(DictList.SelectedIndex) = DictBox.Text
            SaveDictionary()
        End If
    End Sub

    Private Sub Srchbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Srchbut.Click
        Me.SearchPanel.Visible = True
        Me.SearchBox.Focus()
    End Sub

    Private Sub SearchBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SearchBox.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            Me.SearchPanel.Visible = False
            ' Searching starts just after the current row, so pressing Enter again moves on to the
            ' next match.
            Dim Start As Integer = Me.DictList.SelectedIndex + 1
            Dim Find As String = Me.SearchBox.Text

            SearchDictionary(Start, Find, True)
            Me.DictList.Focus()
        End If
    End Sub

    Private Sub SearchBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBox.LostFocus
        Me.SearchPanel.Visible = False
        Me.DictList.Focus()
    End Sub

    Private Sub ListBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBut.Click
        ' Toggles the special panel on each click.
        If MDIMain.SpecialPanel.Visible = True Then
            MDIMain.SpecialPanel.Visible = False
        Else
            MDIMain.SpecialPanel.Visible = True
        End If
    End Sub
End Class
