Imports System.IO

''' <summary>
''' A small made-up ROM and the files each program reads beside it.
''' </summary>
Module Fixture
    Public Const TableAt As Integer = &H24102
    Public Const TextAt As Integer = &H24500
    ''' <summary>
    ''' The script's first byte; the location list gives it 1-based, as FileGet takes it.
    ''' </summary>
    Public Const ScriptAt As Integer = &H30000
    Public Const Block1 As String = "Hi there" & ChrW(&H90) & "friend"

    ''' <summary>
    ''' Closes every window, makes a ROM with the signature, 512 dictionary entries and a script of
    ''' three blocks, writes dictlist.lcd, the script lists and lm3jk.tbl, and points the program and
    ''' its registry key at the ROM.
    ''' </summary>
    Public Function NewRom() As String
        My.Forms.MDIMain = Nothing
        My.Forms.Script = Nothing
        My.Forms.Dictionary = Nothing
        Dim Rom(&H200A00) As Byte
        Put(Rom, SignatureAt, "U5WU")
        Dim Entries As New List(Of String)
        For I As Integer = 0 To 511
            Entries.Add("w" & I)
        Next
        Entries(0) = "hello"
        Entries(1) = "a" & ChrW(&H90) & "b"
        Entries(300) = "far away"
        Put(Rom, TextAt, String.Join(ChrW(&H14), Entries) & ChrW(&H14))
        Put(Rom, ScriptAt, Block1 & ChrW(0) & "Second" & ChrW(0) & ChrW(1) & ChrW(2) & "A" & ChrW(&H82) & ChrW(0))
        Dim RomFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".smc")
        File.WriteAllBytes(RomFile, Rom)

        Directory.CreateDirectory(ListFolder)
        File.WriteAllLines(Path.Combine(ListFolder, "dictlist.lcd"), Enumerable.Range(0, 512).Select(Function(I) "Name " & I))
        File.WriteAllText(Path.Combine(ListFolder, "scriptlist.lcd"), "Intro" & vbLf)
        File.WriteAllText(Path.Combine(ListFolder, "locationlist.lcd"), (ScriptAt + 1) & vbLf)
        File.WriteAllText(Path.Combine(ListFolder, "blocklist.lcd"), "3" & vbLf)
        File.WriteAllText(Path.Combine(Application.StartupPath, "lm3jk.tbl"), "0102=K" & vbLf & "02=X" & vbLf & "41=A" & vbLf & "82=B" & vbLf)

        RomPath = RomFile
        MainRegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(KeyName)
        MainRegKey.SetValue("ROMLoc", RomFile)
        Return RomFile
    End Function

    Private Sub Put(ByVal Rom() As Byte, ByVal At As Integer, ByVal Text As String)
        For I As Integer = 0 To Text.Length - 1
            Rom(At + I) = AscW(Text(I))
        Next
    End Sub

    ''' <summary>
    ''' Reads Count bytes of the ROM as one character each.
    ''' </summary>
    Public Function Read(ByVal RomFile As String, ByVal At As Integer, ByVal Count As Integer) As String
        Return New String(File.ReadAllBytes(RomFile).Skip(At).Take(Count).Select(Function(B) ChrW(B)).ToArray())
    End Function

    ''' <summary>
    ''' Shows the Script window with the script chosen.
    ''' </summary>
    Public Function OpenScript() As Script
        My.Forms.Script.Show()
        My.Forms.Script.ScriptList.SelectedIndex = 0
        Return My.Forms.Script
    End Function
End Module
