''' <summary>
''' The main window's menu, which both programs share.
''' </summary>
Public Class MainWindowTests
    <Fact>
    Public Sub TheMenuOpensTheScriptAndDictionaryWindows()
        Ui.Run(Sub()
                   NewRom()
                   My.Forms.MDIMain.Show()
                   ' The Script window must get MDIMain as its parent; the Dictionary window is
                   ' only shown, so only its visibility is checked.
                   My.Forms.MDIMain.ScriptMenu.PerformClick()
                   My.Forms.MDIMain.DictionaryMenu.PerformClick()
                   Assert.True(My.Forms.Script.Visible)
                   Assert.Same(My.Forms.MDIMain, My.Forms.Script.MdiParent)
                   Assert.True(My.Forms.Dictionary.Visible)
               End Sub)
    End Sub
End Class
