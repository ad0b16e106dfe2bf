Imports System.IO

''' <summary>
''' The Dictionary window's jobs on the made-up ROM, and the rules they rest on.
''' </summary>
Public Class DictionaryTests
    ''' <summary>
    ''' Returns the window that My.Forms keeps as its default instance, so every call within one
    ''' test reaches the same form.
    ''' </summary>
    Private Shared Function OpenDictionary() As Dictionary
        My.Forms.Dictionary.Show()
        Return My.Forms.Dictionary
    End Function

    ''' <summary>
    ''' Setting the default instance to Nothing drops the open form, so the next access builds a new
    ''' one, as after a restart. The checks that follow rely on this to see only what was written to
    ''' disk.
    ''' </summary>
    Private Shared Sub Reopen()
        My.Forms.Dictionary = Nothing
        OpenDictionary()
    End Sub

    <Fact>
    Public Sub OpeningListsTheNamesAndShowsEntryZero()
        Ui.Run(Sub()
                   NewRom()
                   ' A blank name still has its row, so the rows stay in step with the entries.
                   Dim Names = File.ReadAllLines(Path.Combine(ListFolder, "dictlist.lcd"))
                   ' Row 3 is blanked in the file before the window opens, so its row must show
                   ' only its code prefix, "0A03 - ".
                   Names(3) = ""
                   File.WriteAllLines(Path.Combine(ListFolder, "dictlist.lcd"), Names)
                   Dim Window = OpenDictionary()
                   ' Each row is the code, then " - ", then the dictlist name. Entries 0 to 255
                   ' take 0A plus the index in hex. Entries 256 to 511 take 0B plus the index
                   ' minus 256, so entry 511 gives 0BFF.
                   Assert.Equal(512, Window.DictList.Items.Count)
                   Assert.Equal("0A00 - Name 0", Window.DictList.Items(0))
                   Assert.Equal("0A03 - ", Window.DictList.Items(3))
                   Assert.Equal("0A04 - Name 4", Window.DictList.Items(4))
                   Assert.Equal("0B00 - Name 256", Window.DictList.Items(256))
                   Assert.Equal("0BFF - Name 511", Window.DictList.Items(511))
                   ' With no selection made, the box already shows entry 0, which is "hello" in
                   ' the fixture's text.
                   Assert.Equal("hello", Window.DictBox.Text)
                   Window.DictList.SelectedIndex = 4
                   Assert.Equal("w4", Window.DictBox.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub SelectingAnEntryShowsItsMarkup()
        Ui.Run(Sub()
                   NewRom()
                   Dim Window = OpenDictionary()
                   Window.DictList.SelectedIndex = 1
                   ' Entry 1 holds byte 90 between a and b in the ROM, and the box shows that byte
                   ' as &NL.
                   Assert.Equal("a&NLb", Window.DictBox.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ASavedEntryReadsBackAfterARestart()
        Ui.Run(Sub()
                   Dim RomFile = NewRom()
                   Dim Window = OpenDictionary()
                   Window.DictList.SelectedIndex = 2
                   Window.DictBox.Text = ""
                   ' TypeInto presses each key, unlike setting Text, so the edit goes through the
                   ' window's key handling. The edit must survive the move to entry 3 before Save
                   ' is clicked.
                   TypeInto(Window.DictBox, "two&NL")
                   Window.DictList.SelectedIndex = 3
                   Window.SaveBut.PerformClick()
                   ' Entry 2 is now "two", then byte 90 for &NL, then its 14 terminator, and entry
                   ' 3 follows straight after it.
                   Assert.Contains("b" & ChrW(&H14) & "two" & ChrW(&H90) & ChrW(&H14) & "w3" & ChrW(&H14), Read(RomFile, TextAt, 40))
                   Reopen()
                   My.Forms.Dictionary.DictList.SelectedIndex = 2
                   Assert.Equal("two&NL", My.Forms.Dictionary.DictBox.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub EveryChangeIsSavedWhileAutoSaveIsChecked()
        Ui.Run(Sub()
                   Dim RomFile = NewRom()
                   Dim Window = OpenDictionary()
                   Window.CheckBox2.Checked = True
                   ' With CheckBox2 checked, setting the text alone writes entry 0, so "hello"
                   ' becomes "hi" and entry 1 follows its 14 terminator.
                   Window.DictBox.Text = "hi"
                   Window.CheckBox2.Checked = False
                   Assert.StartsWith("hi" & ChrW(&H14) & "a", Read(RomFile, TextAt, 10))
               End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingAnEntryWithAutoSaveLeavesItAsItWas()
        Ui.Run(Sub()
                   Dim RomFile = NewRom()
                   Dim Window = OpenDictionary()
                   Window.CheckBox2.Checked = True
                   ' Changing the selection loads entry 1 into the box, and with CheckBox2 on that
                   ' load must not be saved over any entry. So the ROM still begins with the
                   ' fixture's first three entries.
                   Window.DictList.SelectedIndex = 1
                   Window.CheckBox2.Checked = False
                   Assert.Equal("a&NLb", Window.DictBox.Text)
                   Assert.StartsWith("hello" & ChrW(&H14) & "a" & ChrW(&H90) & "b" & ChrW(&H14) & "w2", Read(RomFile, TextAt, 20))
               End Sub)
    End Sub

    <Fact>
    Public Sub ARenameIsStoredInDictlist()
        Ui.Run(Sub()
                   NewRom()
                   Dim Window = OpenDictionary()
                   Window.DictList.SelectedIndex = 3
                   Press(Window.DictList, ChrW(13))
                   Assert.True(Window.ChangeListItem.Visible)
                   Window.ChangeListItem.Text = "Three"
                   Press(Window.ChangeListItem, ChrW(13))
                   Assert.Equal("Three", File.ReadAllLines(Path.Combine(ListFolder, "dictlist.lcd"))(3))
                   Reopen()
                   Assert.Equal("0A03 - Three", My.Forms.Dictionary.DictList.Items(3))
               End Sub)
    End Sub

    <Fact>
    Public Sub HexTurnsTheSelectionIntoCodes()
        Ui.Run(Sub()
                   NewRom()
                   Dim Window = OpenDictionary()
                   Window.DictBox.Text = "xAB"
                   Window.DictBox.Select(1, 2)
                   ' Only the selected "AB" is replaced, each character by & and its two hex
                   ' digits; the x before it stays.
                   Window.HexBut.PerformClick()
                   Assert.Equal("x&41&42", Window.DictBox.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub SearchSelectsTheNextEntryHoldingTheText()
        Dim Said = Ui.Run(Sub()
                              NewRom()
                              Dim Window = OpenDictionary()
                              Window.SearchBox.Text = "far"
                              ' Enter in SearchBox selects the first entry whose text holds "far",
                              ' which is entry 300, "far away". A search with no hit leaves the
                              ' selection where it was and shows one message, the only thing Said
                              ' collects.
                              Press(Window.SearchBox, ChrW(13))
                              Assert.Equal(300, Window.DictList.SelectedIndex)
                              Window.SearchBox.Text = "nowhere"
                              Press(Window.SearchBox, ChrW(13))
                              Assert.Equal(300, Window.DictList.SelectedIndex)
                          End Sub)
        Assert.Equal({"No Match Found."}, Said)
    End Sub

    <Fact>
    Public Sub InsertPutsTheEntrysCodeIntoTheScript()
        Ui.Run(Sub()
                   NewRom()
                   Dim Editor = OpenScript()
                   Dim Window = OpenDictionary()
                   Window.DictList.Focus()
                   Application.DoEvents()
                   Assert.True(Window.InsBut.Enabled)
                   Assert.True(Editor.InsertBut.Enabled)
                   ' The caret starts at 0, and each insert leaves it after what it put in, so the
                   ' second code follows the first. Entry 2 gives &0A&02, and entry 300, past 255,
                   ' gives &0B&2C, since 300 - 256 = 44 = 2C.
                   Editor.ScriptRTB.Select(0, 0)
                   Window.DictList.SelectedIndex = 2
                   Window.InsBut.PerformClick()
                   Window.DictList.SelectedIndex = 300
                   Editor.InsertBut.PerformClick()
                   Assert.StartsWith("&0A&02&0B&2CHi there", Editor.ScriptRTB.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ListShowsAndHidesTheSpecialCharacters()
        Ui.Run(Sub()
                   NewRom()
                   My.Forms.MDIMain.Show()
                   Dim Window = OpenDictionary()
                   ' ListBut toggles MDIMain's SpecialPanel: the first click shows it and the
                   ' second hides it again.
                   Window.ListBut.PerformClick()
                   Assert.True(My.Forms.MDIMain.SpecialPanel.Visible)
                   Window.ListBut.PerformClick()
                   Assert.False(My.Forms.MDIMain.SpecialPanel.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub MarkupIsEncodedAndShownBack()
        Ui.Run(Sub()
                   Dim RomFile = NewRom()
                   Dim Window = OpenDictionary()
                   ' Markup of several kinds must save and then read back as the same text after a
                   ' restart. The bytes show some markup becoming single bytes such as 8A and 92,
                   ' while &FF, &F2 and &1E go in as those very bytes.
                   Window.DictBox.Text = "a&'vb&.]&_]&!!&FF&F2&1E*[}"
                   Window.SaveBut.PerformClick()
                   Assert.StartsWith("a" & ChrW(&H8A) & "b" & ChrW(&H92) & ChrW(&H8D) & ChrW(&H1B) & ChrW(&HFF) & ChrW(&HF2) & ChrW(&H1E) & ChrW(&H88) & "\" & ChrW(&H1E) & ChrW(&H14), Read(RomFile, TextAt, 20))
                   Reopen()
                   Assert.Equal("a&'vb&.]&_]&!!&FF&F2&1E*[}", My.Forms.Dictionary.DictBox.Text)
               End Sub)
    End Sub

    ''' <summary>
    ''' Each pair in the table is the entry's offset in its bank, then the bank from C5 on.
    ''' </summary>
    <Fact>
    Public Sub ThePointerTableMovesToTheNextBankAt256()
        Dim Said = Ui.Run(Sub()
                   Dim RomFile = NewRom()
                   Dim Window = OpenDictionary()
                   ' Entry 0 of 255 x's plus its terminator fills 256 bytes, so entry 1 starts at
                   ' byte 256 of the text. The table read here starts with entry 1's pair, since
                   ' entry 0 starts the text. 256 is past bank C5, so entry 1 reads 00 C6, entry 2
                   ' at 260 reads 04 C6, and entry 3 at 263 reads 07 C6.
                   Window.DictBox.Text = New String("x"c, 255)
                   Window.SaveBut.PerformClick()
                   Dim Table As String = Read(RomFile, TableAt, 1022)
                   Assert.Equal(ChrW(0) & ChrW(&HC6) & ChrW(4) & ChrW(&HC6) & ChrW(7) & ChrW(&HC6), Table.Substring(0, 6))
                   ' One x fewer puts entry 1 at 255, the last offset C5 holds, so it reads FF C5,
                   ' while entry 2 at 259 crosses over to 03 C6.
                   Window.DictBox.Text = New String("x"c, 254)
                   Window.SaveBut.PerformClick()
                   Table = Read(RomFile, TableAt, 1022)
                   Assert.Equal(ChrW(255) & ChrW(&HC5) & ChrW(3) & ChrW(&HC6), Table.Substring(0, 4))
                   ' An offset of 345 fits no byte: nothing is written.
                   Dim Before = File.ReadAllBytes(RomFile)
                   ' 600 x's put entry 1 at 601, and 601 - 256 = 345 into bank C6. The save fails,
                   ' and the file must stay byte for byte the same.
                   Window.DictBox.Text = New String("x"c, 600)
                   Window.SaveBut.PerformClick()
                   Assert.Equal(Before, File.ReadAllBytes(RomFile))
               End Sub)
        ' The failed save shows the only dialog in this test, so Said holds just its one message.
        Assert.Equal({"There was an unexpected exception."}, Said)
    End Sub
End Class
