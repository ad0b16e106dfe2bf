''' <summary>
''' The main window, compiled into both programs: it checks the registry and the ROM, then opens the
''' Script and Dictionary windows from its menu.
''' </summary>
Public Class MDIMain
    Private Sub MDIMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = AppName
        CreateRegKeys()
        LoadROM(Me)
    End Sub

    Private Sub ScriptMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScriptMenu.Click
        Script.MdiParent = Me
        Script.Show()
    End Sub

    Private Sub DictionaryMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DictionaryMenu.Click
        Dictionary.Show()
    End Sub
End Class
