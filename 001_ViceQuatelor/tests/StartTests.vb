Imports System.IO
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The start: registry defaults, the ROM's choice and check, and the main window.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstRunWritesTheDefaultSettings()
        ' Deleting the key and dropping the program's handle to it makes CreateRegKeys act as on a
        ' first run and write the defaults checked below.
        Registry.LocalMachine.DeleteSubKeyTree(KeyName, False)
        MainRegKey = Nothing
        CreateRegKeys()
        Using Key = Registry.LocalMachine.OpenSubKey(KeyName)
            Assert.Equal("none", Key.GetValue("ROMLoc"))
            Assert.Equal("1511425", Key.GetValue("BankIndex").ToString())
            Assert.Equal("0", Key.GetValue("LastLocation").ToString())
        End Using
    End Sub

    <Fact>
    Public Sub WithNoRomSetTheChosenFileIsStored()
        Dim RomFile As String = Nothing
        ' The ROM is made in its own run, so its path is known before the run that loads it.
        Ui.Run(Sub() RomFile = NewRom())
        Dim Said = Ui.Run(Sub()
                              CreateRegKeys()
                              ' Removing any file named "none" leaves the stored path pointing at
                              ' nothing, so LoadROM asks for a ROM. Ui.Run answers the file dialog
                              ' with RomFile.
                              IO.File.Delete("none")
                              RomPath = "none"
                              LoadROM(New Form)
                          End Sub, RomFile)
        Assert.StartsWith("Please set", Said(0))
        ' Two dialogs are seen: the message asking to set the ROM, then the dialog given RomFile.
        ' The chosen path then lands in both RomPath and the registry.
        Assert.Equal(2, Said.Count)
        Assert.Equal(RomFile, RomPath)
        Using Key = Registry.LocalMachine.OpenSubKey(KeyName)
            Assert.Equal(RomFile, Key.GetValue("ROMLoc"))
        End Using
    End Sub

    <Fact>
    Public Sub AGoodRomOpensTheMainWindow()
        Dim Said = Ui.Run(Sub()
                              NewRom()
                              My.Forms.MDIMain.Show()
                              Assert.True(My.Forms.MDIMain.Visible)
                              Assert.Equal(AppName, My.Forms.MDIMain.Text)
                              Assert.False(My.Forms.MDIMain.SpecialPanel.Visible)
                          End Sub)
        ' A ROM with the signature opens the main window without any dialog, so Said is empty.
        Assert.Empty(Said)
    End Sub

    <Fact>
    Public Sub FileExistsHoldsForFilesOnly()
        Dim Folder As String = Path.GetTempPath()
        Dim Name As String = Path.GetTempFileName()
        ' FileExists holds for an existing file but not for a folder or a missing name.
        Assert.True(FileExists(Name))
        Assert.False(FileExists(Folder))
        Assert.False(FileExists(Name & ".missing"))
    End Sub
End Class
