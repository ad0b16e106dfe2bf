Imports System.IO

''' <summary>
''' The Script window's jobs on the made-up ROM and lists, and the rules they rest on.
''' </summary>
Public Class ScriptTests
    ''' <summary>
    ''' How far from the left the drawn row is white.
    ''' </summary>
    Private Shared Function WhiteWidth(ByVal Editor As Script, ByVal Row As Integer) As Integer
        Dim Drawn As Bitmap = Editor.Render.Image
        Dim X As Integer = 0
        While X < Drawn.Width AndAlso Drawn.GetPixel(X, Row * (Editor.Render.Height \ 5) + 8).ToArgb() = Color.White.ToArgb()
            X += 1
        End While
        Return X
    End Function

    <Fact>
    Public Sub OpeningAScriptShowsItsFirstBlock()
        Ui.Run(Sub()
                   NewRom()
                   Dim Editor = OpenScript()
                   ' The fixture's lists give one script, "Intro", with 3 blocks, which sets
                   ' BlockNum's maximum. Block 1 shows its byte 90 as &NL.
                   Assert.Equal({"Intro"}, Editor.ScriptList.Items.Cast(Of String)())
                   Assert.Equal("Hi there&NLfriend", Editor.ScriptRTB.Text)
                   Assert.Equal(3, Editor.BlockNum.Maximum)
                   ' A script whose blocks fill fewer than 131 places in the bytes read.
                   Using Rom As New FileStream(RomPath, FileMode.Open)
                       ' Fills the script with x's, then ends block 1 after two of them with a 00
                       ' byte.
                       Rom.Position = ScriptAt
                       Rom.Write(Enumerable.Repeat(CByte(AscW("x"c)), 15200).ToArray(), 0, 15200)
                       Rom.Position = ScriptAt + 2
                       Rom.WriteByte(0)
                   End Using
                   ' Selecting -1 first makes the next selection a real change, so the handler
                   ' runs again and reloads the blocks from the altered ROM.
                   Editor.ScriptList.SelectedIndex = -1
                   Editor.ScriptList.SelectedIndex = 0
                   Assert.Equal("xx", Editor.ScriptRTB.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ABlockNumberShowsThatBlock()
        Ui.Run(Sub()
                   NewRom()
                   Dim Editor = OpenScript()
                   Editor.BlockNum.Value = 2
                   ' BlockIndex is the shared, 1-based block number that saving and the length
                   ' label read.
                   Assert.Equal(2, BlockIndex)
                   Assert.Equal("Second", Editor.ScriptRTB.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheEncodedLengthFollowsTheEdits()
        Ui.Run(Sub()
                   NewRom()
                   Dim Editor = OpenScript()
                   Editor.ScriptRTB.Text = "Hi&NLyo"
                   ' "Hi&NLyo" encodes to 5 bytes: H, i, one byte for &NL, y and o. The 15 is
                   ' block 1's room: 8 for "Hi there", 1 for byte 90 and 6 for "friend".
                   Assert.Equal("Length: 5 / 15", Editor.LengthLabel.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ThePreviewShowsAndDrawsTheDecodedText()
        Ui.Run(Sub()
                   NewRom()
                   Dim Words = My.Forms.Dictionary
                   Words.Show()
                   Dim Editor = OpenScript()
                   ' CheckBox1 on the Dictionary window turns the drawn preview on. PreBox splits
                   ' the text at &NL into two lines, and each drawn row's white run grows with its
                   ' text.
                   Words.CheckBox1.Checked = True
                   Editor.ScriptRTB.Text = "Hi&NLthere"
                   Assert.Equal({"Hi", "there"}, Editor.PreBox.Lines)
                   Assert.Equal(23, WhiteWidth(Editor, 0))
                   Assert.Equal(50, WhiteWidth(Editor, 1))
                   Words.CheckBox1.Checked = False
                   Editor.ScriptRTB.Text = "Hi"
                   ' With CheckBox1 cleared, the point at (2, 8) in row 0 stays fully transparent,
                   ' so nothing is drawn there.
                   Assert.Equal(0, CType(Editor.Render.Image, Bitmap).GetPixel(2, 8).A)
               End Sub)
    End Sub

    <Fact>
    Public Sub ThePreviewWrapsRowsOf27()
        Ui.Run(Sub()
                   NewRom()
                   My.Forms.Dictionary.Show()
                   My.Forms.Dictionary.CheckBox1.Checked = True
                   Dim Editor = OpenScript()
                   Editor.ScriptRTB.Text = New String("x"c, 30)
                   ' 30 letters wrap after 27. With the blank font each letter is 4 wide and 5
                   ' apart, and each row is padded by 10 in all. So row 0 is 27*4 + 26*5 + 10 =
                   ' 248 white, and row 1, holding the last 3 letters, is 3*4 + 2*5 + 10 = 32.
                   Assert.Equal(27 * 4 + 26 * 5 + 10, WhiteWidth(Editor, 0))
                   Assert.Equal(3 * 4 + 2 * 5 + 10, WhiteWidth(Editor, 1))
               End Sub)
    End Sub

    <Fact>
    Public Sub ARowWithALetterOnePixelWideIsDrawn()
        Ui.Run(Sub()
                   ' The font sheet is swapped for one with ink only in cell 1, then put back in
                   ' Finally, so later tests draw with the sheet they expect.
                   Dim Blank As Byte() = File.ReadAllBytes(FontFile)
                   Try
                       ' "!" is cell 1: one column of ink at the left of its cell.
                       Using Sheet As New Bitmap(256, 256)
                           For Y As Integer = 2 To 13
                               Sheet.SetPixel(16, Y, Color.Black)
                           Next
                           Sheet.Save(FontFile, Imaging.ImageFormat.Png)
                       End Using
                       NewRom()
                       My.Forms.Dictionary.Show()
                       Dim Editor = OpenScript()
                       ' Row 0 is "x y" and row 1 is "ab!". The "!" begins at x = 23 and is
                       ' sampled 8 pixels into row 1, and its one column of ink must be drawn with
                       ' alpha 255.
                       Editor.ScriptRTB.Text = "x y&NLab!"
                       ' Two blank letters, 4 wide, spaced 5, after a padding of 5.
                       Assert.Equal(255, CType(Editor.Render.Image, Bitmap).GetPixel(5 + 4 + 5 + 4 + 5, Editor.Render.Height \ 5 + 8).A)
                   Finally
                       File.WriteAllBytes(FontFile, Blank)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub DictionaryCodesAndPausesExpandInThePreview()
        Ui.Run(Sub()
                   NewRom()
                   My.Forms.Dictionary.Show()
                   Dim Editor = OpenScript()
                   ' &0A&00 expands to entry 0, "hello", and &0B&2C expands to entry 256 + 44 =
                   ' 300, "far away". &FF&F2 followed by 1E shows as a pause of 30, the value of
                   ' hex 1E.
                   Editor.ScriptRTB.Text = "&0A&00 &0B&2C&FF&F2&1E"
                   Assert.Equal("hello far away[Pause.30ms]", Editor.PreBox.Text)
                   ' A pause whose length is still to be typed.
                   Editor.ScriptRTB.Text = "Hi&FF&F2"
                   ' With the length byte still missing, the preview must still be made and must
                   ' keep the text before the pause.
                   Assert.StartsWith("Hi", Editor.PreBox.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheJapanesePreviewReadsTheTable()
        Ui.Run(Sub()
                   NewRom()
                   Dim Editor = OpenScript()
                   Editor.BlockNum.Value = 3
                   ' Block 3 is the bytes 01 02 41 82. With the table, 01 02 are read together as
                   ' K rather than leaving 02 to be X; then 41 is A and 82 is B.
                   Editor.JPreCheck.Checked = True
                   Assert.Equal("KAB", Editor.PreBox.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ASavedBlockReadsBackAfterARestart()
        Ui.Run(Sub()
                   Dim RomFile = NewRom()
                   Dim Editor = OpenScript()
                   Editor.BlockNum.Value = 2
                   Editor.ScriptRTB.Text = "Secnd"
                   Editor.SaveBut.PerformClick()
                   ' The 5-byte "Secnd" goes where the 6-byte "Second" was, at ScriptAt plus block
                   ' 1's 15 bytes and its 00. It is padded with a space to fill the block, and the
                   ' 00 and block 3 after it stay in place.
                   Assert.Equal(Block1 & ChrW(0) & "Secnd " & ChrW(0) & ChrW(1), Read(RomFile, ScriptAt, 24))
                   My.Forms.Script = Nothing
                   OpenScript().BlockNum.Value = 2
                   ' A new Script window reads the padding space back as part of the block.
                   Assert.Equal("Secnd ", My.Forms.Script.ScriptRTB.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub AnOverlongBlockLeavesTheRomUnchanged()
        Ui.Run(Sub()
                   Dim RomFile = NewRom()
                   Dim Before = File.ReadAllBytes(RomFile)
                   Dim Editor = OpenScript()
                   Editor.BlockNum.Value = 2
                   Editor.ScriptRTB.Text = "Seconds!"
                   ' "Seconds!" needs 8 bytes where the block has 6, so the save must write
                   ' nothing.
                   Editor.SaveBut.PerformClick()
                   Assert.Equal(Before, File.ReadAllBytes(RomFile))
               End Sub)
    End Sub

    <Fact>
    Public Sub ARenameRewritesTheLists()
        Ui.Run(Sub()
                   NewRom()
                   Dim Editor = OpenScript()
                   ' Enter on the list opens ChangeListItem over the row, and Enter there writes
                   ' the new name into scriptlist.lcd.
                   Press(Editor.ScriptList, ChrW(13))
                   Assert.True(Editor.ChangeListItem.Visible)
                   Editor.ChangeListItem.Text = "Opening"
                   Press(Editor.ChangeListItem, ChrW(13))
                   Assert.Equal({"Opening"}, File.ReadAllLines(Path.Combine(ListFolder, "scriptlist.lcd")))
                   ' The location list is written again with the same 1-based offset, so the name
                   ' changes while the script's place does not.
                   Assert.Equal({CStr(ScriptAt + 1)}, File.ReadAllLines(Path.Combine(ListFolder, "locationlist.lcd")))
                   My.Forms.Script = Nothing
                   Assert.Equal("Opening", OpenScript().ScriptList.Items(0))
               End Sub)
    End Sub
End Class
