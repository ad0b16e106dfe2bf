''' <summary>
''' Runs the dictionary editor window. Each line of Data\dictlist.lcd becomes one list row, with a
''' code built from a block tag and a hex counter. Choosing a row shows the BigArray entry at the
''' same index in DictBox through SpecialDisplay. Edits are copied into BigArrayMod at that index
''' and written by SaveDictionary, either from the Save button or, with the AutoSave box checked, on
''' every text change. Row names are edited in place in ChangeListItem and written by
''' SaveDictionaryItemNames. The row index is the one key shared by the list, DictListNames,
''' DictListItems, BigArray and BigArrayMod, so rows must keep file order.
''' </summary>
Public Class Dictionary

    ''' <summary>
    ''' Holds the raw entry of the chosen row, and EntryLen holds its length, for SpecialDisplay.
    ''' </summary>
    Dim PreEntry As String
    Dim EntryLen As Integer


    Private Sub Dictionary_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The shared panel is hidden only when no script window still needs it, and insertion is
        ' switched off because no dictionary is left to insert from.
        If Script.Visible = False Then MDIMain.SpecialPanel.Visible = False
        Script.InsertBut.Enabled = False
        Me.InsBut.Enabled = False
    End Sub

    Private Sub Dictionary_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus, Me.Activated, DictList.GotFocus
        ' Insertion is offered only while a script window is open to receive the word.
        If Script.Visible = True Then
            Script.InsertBut.Enabled = True
            Me.InsBut.Enabled = True
        End If
    End Sub

    Private Sub Dictionary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim TotalWords As Long, Tmp As String, Filepath As String, BlockGet As String, Row As Long
        Dim FileReader As System.IO.StreamReader
        ' AutoSave follows the box, which a new window shows unchecked.
        DictAutoSave = CheckBox2.Checked

        Try

            Filepath = "Data\dictlist.lcd" ' locating the package
            FileReader = New System.IO.StreamReader(Filepath)
            TotalWords = 0 'Initializing some variables
            Row = 0
            BlockGet = "0A"
            Tmp = FileReader.ReadLine

            Do Until Tmp Is Nothing
                Tmp = Tmp.Trim

                ' The counter runs 0 to 255 under tag 0A and then restarts under 0B, so row 255
                ' gets 0A plus Dec2Hex(255) and row 256 gets 0B plus Dec2Hex(0).
                If TotalWords = 256 Then
                    BlockGet = "0B"
                End If

                If TotalWords = 256 Then
                    TotalWords = 0
                End If
                ' A blank line gets its list row too, so that row n stays word n.
                DictList.Items.Add(BlockGet + Dec2Hex(TotalWords) + " - " + Tmp)
                ' The code is stored apart from the name, so a rename can rebuild the row text
                ' without recomputing it.
                DictListNames(Row) = BlockGet + Dec2Hex(TotalWords) + " - "
                DictListItems(Row) = Tmp

                Row = Row + 1
                TotalWords = TotalWords + 1
                Tmp = FileReader.ReadLine

            Loop

            FileReader.Close()

            ' Selecting row 0 fires SelectedIndexChanged, which shows the first entry at once.
            LoadDictionary(Me)
            DictList.SelectedIndex = 0

        Catch ex As Exception
            ' Any failure, such as a missing file, ends loading here with a message, and the rows
            ' added so far are kept.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Read Error")
        End Try

    End Sub

    Private Sub DictList_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DictList.KeyPress
        Dim Sel As Integer, VisibleRow As Integer
        If e.KeyChar = Chr(13) Then
            Sel = DictList.SelectedIndex
            ' VisibleRow counts from the top of the scrolled list. The 13-pixel row height places
            ' the box over that row, so Sel 10 with TopIndex 7 puts it 39 pixels below the list's
            ' top.
            VisibleRow = Sel - DictList.TopIndex
            ChangeListItem.Top = DictList.Location.Y + (13 * VisibleRow)
            ' The 37-pixel offset leaves the row's code visible and covers only the name.
            ChangeListItem.Left = DictList.Left + 37
            ChangeListItem.Text = DictListItems(Sel)
            ChangeListItem.Visible = True
            ChangeListItem.Focus()
        End If
    End Sub

    Private Sub DictList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DictList.MouseDoubleClick
        Dim Sel As Integer
        Sel = DictList.SelectedIndex
        ' Here the box follows the mouse point rather than the row grid.
        ChangeListItem.Top = e.Y + 20
        ChangeListItem.Left = DictList.Left + 37
        ChangeListItem.Text = DictListItems(Sel)
        ChangeListItem.Visible = True
        ChangeListItem.Focus()
    End Sub

    Private Sub DictList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DictList.SelectedIndexChanged
        If DictList.SelectedIndex <> -1 Then
            ' AutoSave waits while the chosen entry is shown, so that showing it saves nothing.
            Dim AutoSave As Boolean = DictAutoSave
            DictAutoSave = False
            DictBox.Text = ""
            PreEntry = BigArray(DictList.SelectedIndex)
            EntryLen = Len(PreEntry)
            SpecialDisplay(PreEntry, DictBox, EntryLen)
            DictAutoSave = AutoSave
        End If
    End Sub

    Private Sub DictBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DictBox.KeyUp
        ' KeyUp comes once the key's change is in Text, so this copy holds the last keystroke.
        BigArrayMod(DictList.SelectedIndex) = DictBox.Text
    End Sub

    Private Sub InsBut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InsBut.Click
        Script.InsertWord()
    End Sub

    Private Sub HexBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HexBut.Click
        Dim ValueC As Long, HexString As String, HexResult As String, Pos As Integer
        Dim HexOutput As String = ""

        HexString = DictBox.SelectedText

        ' Each character becomes "&" plus Dec2Hex of its Asc value, so "AB" becomes "&" &
        ' Dec2Hex(65) & "&" & Dec2Hex(66). An empty selection inserts nothing.
        For Pos = 0 To Len(HexString) - 1
            ValueC = Asc(Mid(HexString, Pos + 1, 1))
            HexResult = Dec2Hex(ValueC)
            HexOutput = HexOutput + "&" + HexResult
        Next Pos

        DictBox.SelectedText = HexOutput
    End Sub

    Private Sub ChangeListItem_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ChangeListItem.KeyPress
        Dim Index As Integer
        If e.KeyChar = Chr(13) Then
            Index = DictList.SelectedIndex
            DictListItems(Index) = ChangeListItem.Text
            ' The row is removed and then inserted at the same index, so its order and its
            ' index-linked data stay in line.
            DictList.Items.RemoveAt(Index)
            DictList.Items.Insert(Index, DictListNames(Index) + DictListItems(Index))
            ChangeListItem.Visible = False
            ' Reselecting the row fires SelectedIndexChanged again, which redisplays the entry
            ' without an AutoSave write.
            DictList.SelectedIndex = Index
            DictList.Focus()
            SaveDictionaryItemNames()
        End If
    End Sub

    Private Sub ChangeListItem_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeListItem.LostFocus
        ChangeListItem.Visible = False
    End Sub

    Private Sub SaveBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBut.Click
        ' Copies the box first, so SaveDictionary writes what is on screen even with AutoSave off.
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

    Private Sub DictBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DictBox.TextChanged
        ' With AutoSave on, every change to the box calls SaveDictionary, but for the showing of a
        ' chosen entry.
        If DictAutoSave = True Then
            BigArrayMod(DictList.SelectedIndex) = DictBox.Text
            SaveDictionary()
        End If
    End Sub


    Private Sub Srchbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Srchbut.Click
        SearchPanel.Visible = True
        SearchBox.Focus()
    End Sub

    Private Sub SearchBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SearchBox.KeyPress
        If e.KeyChar = Chr(13) Then
            SearchPanel.Visible = False
            ' The search starts one row past the current selection, so pressing Enter again finds
            ' the next match. With no selection (-1), it starts at row 0.
            SearchDictionary(DictList.SelectedIndex + 1, SearchBox.Text, True)
            DictList.Focus()
        End If
    End Sub

    Private Sub SearchBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchBox.LostFocus
        SearchPanel.Visible = False
        DictList.Focus()
    End Sub

    Private Sub ListBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBut.Click
        ' Each click toggles the shared panel in the main window.
        If MDIMain.SpecialPanel.Visible = True Then
            MDIMain.SpecialPanel.Visible = False
        Else
            MDIMain.SpecialPanel.Visible = True
        End If
    End Sub
End Class
