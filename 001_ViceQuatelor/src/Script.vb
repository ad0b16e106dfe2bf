''' <summary>
''' The script editor, compiled into both programs: it lists the scripts, shows one block at a time
''' as markup, and writes an edited block back over its place in the ROM.
''' </summary>
Public Class Script
    Private Sub Script_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadScriptNames()
            For I As Integer = 0 To RealLineNumber - 1
                ScriptList.Items.Add(ScriptListNames(I))
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Read Error")
        End Try
    End Sub

    Private Sub ScriptList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScriptList.SelectedIndexChanged
        If ScriptList.SelectedIndex = -1 Then Exit Sub
        LoadScriptBlocks(ScriptList)
        ' A change of block number shows the block itself.
        If BlockNum.Value = 1 Then ShowBlock() Else BlockNum.Value = 1
        BlockNum.Maximum = Val(BlockNumbers(ScriptList.SelectedIndex))
    End Sub

    Private Sub BlockNum_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlockNum.ValueChanged
        If ScriptList.SelectedIndex <> -1 Then ShowBlock()
    End Sub

    ''' <summary>
    ''' BlockIndex is 1-based: block 1 is ScriptBlocks(0).
    ''' </summary>
    Private Sub ShowBlock()
        BlockIndex = BlockNum.Value
        SpecialDisplay(ScriptBlocks(BlockIndex - 1), ScriptRTB, Len(ScriptBlocks(BlockIndex - 1)))
        showpre(ScriptRTB)
        JapCheckCheck()
    End Sub

    Private Sub ScriptRTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScriptRTB.TextChanged
        If BlockIndex < 1 Then Exit Sub
        GetRealLength()
        LengthLabel.Text = "Length: " & CurrentBlockLen & " / " & BlockLen(BlockIndex - 1)
        ShowPreview(ScriptRTB, PreBox)
    End Sub

    Private Sub JPreCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles JPreCheck.CheckedChanged
        If BlockIndex > 0 Then JapCheckCheck()
    End Sub

    ''' <summary>
    ''' A block starts after the blocks before it and their 00 terminators.
    ''' </summary>
    Private Sub SaveBut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveBut.Click
        Dim BlockLocation As Long = ScriptLocations(ScriptList.SelectedIndex)
        For I As Integer = 0 To BlockIndex - 2
            BlockLocation += BlockLen(I) + 1
        Next
        SaveBlock(ScriptRTB.Text, BlockLocation, BlockLen(BlockIndex - 1))
        LoadScriptBlocks(ScriptList)
    End Sub

    ''' <summary>
    ''' Puts the Dictionary's selected entry in as its code: &amp;0A&amp;xx for entries 0 to 255,
    ''' &amp;0B&amp;xx past them.
    ''' </summary>
    Public Sub InsertWord()
        Dim Index As Integer = Dictionary.DictList.SelectedIndex
        If Index < &H100 Then
            ScriptRTB.SelectedText = "&0A&" & Dec2Hex(Index)
        Else
            ScriptRTB.SelectedText = "&0B&" & Dec2Hex(Index - &H100)
        End If
    End Sub

    Private Sub InsertBut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InsertBut.Click
        InsertWord()
    End Sub

    Private Sub ScriptList_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ScriptList.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then EditName()
    End Sub

    Private Sub ScriptList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ScriptList.MouseDoubleClick
        EditName()
    End Sub

    ''' <summary>
    ''' Opens the edit box over the selected row.
    ''' </summary>
    Private Sub EditName()
        If ScriptList.SelectedIndex = -1 Then Exit Sub
        ChangeListItem.Top = ScriptList.Top + (ScriptList.SelectedIndex - ScriptList.TopIndex) * ScriptList.ItemHeight
        ChangeListItem.Text = ScriptListNames(ScriptList.SelectedIndex)
        ChangeListItem.Visible = True
        ChangeListItem.Focus()
    End Sub

    Private Sub ChangeListItem_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ChangeListItem.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            Dim Index As Integer = ScriptList.SelectedIndex
            ScriptListNames(Index) = ChangeListItem.Text
            ScriptList.Items(Index) = ChangeListItem.Text
            ChangeListItem.Visible = False
            ScriptList.Focus()
            SaveScriptNames()
        End If
    End Sub

    Private Sub ChangeListItem_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangeListItem.LostFocus
        ChangeListItem.Visible = False
    End Sub

    ''' <summary>
    ''' Draws the rows RenderText made, one to each fifth of Render. A row that is Nothing, from an
    ''' empty string, leaves its place blank.
    ''' </summary>
    Public Sub loadnewImage(ByVal Row1 As Bitmap, ByVal Row2 As Bitmap, ByVal Row3 As Bitmap, ByVal Row4 As Bitmap, ByVal Row5 As Bitmap)
        Dim Canvas As New Bitmap(Render.Width, Render.Height)
        Dim g As Graphics = Graphics.FromImage(Canvas)
        Dim Rows() As Bitmap = {Row1, Row2, Row3, Row4, Row5}
        For I As Integer = 0 To 4
            If Rows(I) IsNot Nothing Then
                g.DrawImage(Rows(I), 0, I * (Render.Height \ 5))
                Rows(I).Dispose()
            End If
        Next
        g.Dispose()
        If Render.Image IsNot Nothing Then Render.Image.Dispose()
        Render.Image = Canvas
    End Sub
End Class
