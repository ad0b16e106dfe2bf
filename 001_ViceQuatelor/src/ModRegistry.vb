''' <summary>
''' Keeps the program's settings in a writable subkey under HKLM\SOFTWARE, writes default values
''' while no ROM path is stored, and checks that a chosen ROM file holds an expected four-character
''' tag before the program goes on. CreateRegKeys must run before LoadROM, because it sets
''' MainRegKey, InitialD and LittleMasterROM, which LoadROM reads. LoadROM asks for a path when the
''' stored one is not an existing file. It then reads four bytes at a fixed offset and ends the
''' process on a mismatch or on any error. FileExists uses the kernel32 find functions to tell files
''' apart from directories.
''' </summary>
Module ModRegistry
#Region "Registry"
    Public CompanyName As String = "GalbeFen"
    Public AppName As String = "LinarkCastle"
    Public KeyNames As String = CompanyName & "\" & AppName
    ''' <summary>
    ''' OpenSubKey returns Nothing while the subkey does not exist yet, so CreateRegKeys reopens it
    ''' after creating it.
    ''' </summary>
    Public MainRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & KeyNames, True)
    Public InitRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
    Public LittleMasterROM As String
    ''' <summary>
    ''' The four spaces fix the string's length, so FileGet reads exactly four characters into it.
    ''' </summary>
    Public RomInfo As String = Space(4)
    Public InitialD As String
    Public Sub CreateRegKeys()
        InitRegKey.CreateSubKey(CompanyName)
        InitRegKey.CreateSubKey(KeyNames)
        If MainRegKey Is Nothing Then MainRegKey = InitRegKey.OpenSubKey(KeyNames, True)

        InitialD = MainRegKey.GetValue("InitialD", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
        LittleMasterROM = MainRegKey.GetValue("ROMLoc", "none")

        ' "none" is the GetValue default and is also what gets stored below, so the defaults are
        ' written again on every start until LoadROM stores a real path.
        If LittleMasterROM = "none" Then
            MainRegKey.SetValue("AppName", "Linark Castle")
            MainRegKey.SetValue("Version", 0.1)
            MainRegKey.SetValue("ROMLoc", LittleMasterROM)
            MainRegKey.SetValue("GridLines", 0)
            MainRegKey.SetValue("TileIndex", 0)
            MainRegKey.SetValue("BankIndex", 1511425)
            MainRegKey.SetValue("NumberofTiles", 1)
            MainRegKey.SetValue("ToolbarShow", 0)
            MainRegKey.SetValue("InitialD", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
            MainRegKey.SetValue("LastLocation", 0)
        End If
    End Sub
#End Region
#Region "LoadRom"
    Public Sub LoadROM(ByVal CForm As System.Windows.Forms.Form)
        ' If the dialog is cancelled, the old path stays, the read below fails, and control
        ' reaches Fail.
        If FileExists(LittleMasterROM) = False Then
            MsgBox("Please set LM3 ROM Location.", MsgBoxStyle.Information)
            Dim RomDialog As New OpenFileDialog
            RomDialog.Title = "Load Little Master Episode 3 ROM..."
            RomDialog.InitialDirectory = InitialD
            RomDialog.Filter = "SMC Files (*.smc)|*.smc|All Files (*.*)|*.*"
            If RomDialog.ShowDialog(CForm) = DialogResult.OK Then
                LittleMasterROM = RomDialog.FileName
                MainRegKey.SetValue("ROMLoc", LittleMasterROM, Microsoft.Win32.RegistryValueKind.String)
            End If
        End If
        On Error GoTo Fail
        FileOpen(1, LittleMasterROM, OpenMode.Binary)
        ' In binary mode FileGet's position is 1-based.
        FileGet(1, RomInfo, &H200919)
        FileClose(1)
        ' Only a match returns; a wrong tag falls through into Fail and ends the same way as an
        ' exception.
        If RomInfo = "U5WU" Then Exit Sub
Fail:
        MsgBox("There was an error!" & Chr(13) & "Now closing...", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Fatal Error")
        ' After ROMLoc is cleared to an empty string, FileExists fails on the next start, so the
        ' user is asked for a path again.
        MainRegKey.SetValue("ROMLoc", "", Microsoft.Win32.RegistryValueKind.String)
        MainRegKey.Close()
        End
    End Sub
#End Region
#Region "TestingForFiles"
    Public Function FileExists(ByRef FileName As String) As Boolean
        Dim MatchData As WIN32_FIND_DATA, hFindFile As Integer ' INVALID_HANDLE_VALUE = -1
        hFindFile = FindFirstFile(FileName, MatchData)

        FileExists = False  'default
        ' A directory still returns a handle, but its attribute bit keeps the result False, and
        ' the handle is closed either way.
        If hFindFile <> INVALID_HANDLE_VALUE Then
            ' is a file
            If (MatchData.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = 0 Then FileExists = True
            Call FindClose(hFindFile)
        Else    ' something wrong with the FileName
            Exit Function
        End If
    End Function

    Public Declare Function FindClose Lib "kernel32" (ByVal hFindFile As Integer) As Integer
    Public Declare Function FindFirstFile Lib "kernel32" Alias "FindFirstFileA" (ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer

    Public Structure FILETIME
        Public dwLowDateTime As Integer
        Public dwHighDateTime As Integer
    End Structure

    Public Structure WIN32_FIND_DATA
        Dim dwFileAttributes As Integer
        Dim ftCreationTime As FILETIME
        Dim ftLastAccessTime As FILETIME
        Dim ftLastWriteTime As FILETIME
        Dim nFileSizeHigh As Integer
        Dim nFileSizeLow As Integer
        Dim dwReserved0 As Integer
        Dim dwReserved1 As Integer
        ''' <summary>
        ''' The fixed-size arrays match the native structure's layout, so the marshaler can fill it
        ''' in one call.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_PATH), VBFixedString(MAX_PATH)> Dim cFileName() As Char
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=14), VBFixedString(14)> Dim cAlternate() As Char
    End Structure

    Public Const MAX_PATH As Short = 260
    Public Const INVALID_HANDLE_VALUE As Short = -1
    Public Const FILE_ATTRIBUTE_DIRECTORY As Short = &H10
#End Region
End Module
