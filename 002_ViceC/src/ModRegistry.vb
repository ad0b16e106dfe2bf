''' <summary>
''' Stores program settings under a subkey of HKLM\SOFTWARE and uses them to find and check a ROM
''' file. CreateRegKeys must run before LoadROM, because it makes sure the key exists, reopens
''' MainRegKey if needed, and loads theROM and InitialD, which LoadROM reads. FileExists wraps the
''' Win32 FindFirstFile call using the structures declared here. LoadROM asks for a path when the
''' stored one is not an existing file, then compares four bytes at a fixed offset with an expected
''' signature. Any other outcome shows an error, blanks the stored path and ends the program.
''' </summary>
Module ModRegistry
    Public CompanyName As String = "GalbeFen"
    Public AppName As String = "Scrip"
    Public KeyNames As String = CompanyName & "\" & AppName
    ''' <summary>
    ''' Opened while the module initializes, so on a first run this is Nothing until CreateRegKeys
    ''' opens it again.
    ''' </summary>
    Public MainRegKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & KeyNames, True)
    Public theROM As String
    Public InitialD As String

    Public InitRegKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
    ''' <summary>
    ''' FileGet reads as many characters as this string holds, so its four-space width sets how many
    ''' bytes are compared.
    ''' </summary>
    Public RomInfo As String = Space(4)

    Public Sub CreateRegKeys()


        'First make new indexed keys so that there will not be more than 1 set of Options
        InitRegKey.CreateSubKey(CompanyName)
        InitRegKey.CreateSubKey(KeyNames)
        ' The key only exists after the CreateSubKey calls above, so the earlier open may have
        ' returned Nothing.
        If MainRegKey Is Nothing Then
            MainRegKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & KeyNames, True)
        End If
        ' Falls back to My Documents when no value is stored.
        InitialD = MainRegKey.GetValue("InitialD", My.Computer.FileSystem.SpecialDirectories.MyDocuments)

        theROM = MainRegKey.GetValue("ROMLoc", "none")
        ' Defaults are written whenever ROMLoc is missing or still holds "none", because "none"
        ' itself is saved as ROMLoc.
        If theROM = "none" Then
            'if we are loading for the first time set these to the default values
            MainRegKey.SetValue("AppName", "Scrip")
            MainRegKey.SetValue("Version", 0.1)
            MainRegKey.SetValue("ROMLoc", theROM)
            MainRegKey.SetValue("GridLines", 0)
            MainRegKey.SetValue("TileIndex", 0)
            MainRegKey.SetValue("BankIndex", 1511425)
            MainRegKey.SetValue("NumberofTiles", 1)
            MainRegKey.SetValue("ToolbarShow", 0)
            MainRegKey.SetValue("InitialD", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
            MainRegKey.SetValue("LastLocation", 0)
        End If

    End Sub

    Public Declare Function FindClose Lib "kernel32" (ByVal hFindFile As Integer) As Integer
    Public Declare Function FindFirstFile Lib "kernel32" _
        Alias "FindFirstFileA" _
        (ByVal lpFileName As String, _
        ByRef lpFindFileData As WIN32_FIND_DATA) As Integer

    Public Structure FILETIME
        Dim dwLowDateTime As Integer
        Dim dwHighDateTime As Integer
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
        <VBFixedString(MAX_PATH), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_PATH)> Public cFileName() As Char
        <VBFixedString(14), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=14)> Public cAlternate() As Char
    End Structure

    Public Const MAX_PATH As Short = 260
    Public Const INVALID_HANDLE_VALUE As Short = -1
    Public Const FILE_ATTRIBUTE_DIRECTORY As Short = &H10


    ''' <summary>
    ''' Returns True only when FindFirstFile finds a match that is not a directory, so a folder path
    ''' gives False; the search handle is closed only when it is valid.
    ''' </summary>
    Public Function FileExists(ByRef FileName As String) As Boolean
        Dim udtFindFileData As WIN32_FIND_DATA
        Dim lngFileHandle As Integer

        ' The FILE_ATTRIBUTE_DIRECTORY constant can be used to determine
        ' if the found item (whether it is a file or subdirectory) is
        ' actually a directory.

        udtFindFileData = CType(Nothing, WIN32_FIND_DATA)
        lngFileHandle = FindFirstFile(FileName, udtFindFileData)
        FileExists = False
        If lngFileHandle <> INVALID_HANDLE_VALUE Then
            If (udtFindFileData.dwFileAttributes And _
                FILE_ATTRIBUTE_DIRECTORY) = 0 Then
                FileExists = True
            End If
            FindClose(lngFileHandle)
        End If
    End Function

    Public Sub LoadROM(ByVal CForm As Form)
        If Not ModRegistry.FileExists(theROM) Then

            MsgBox("Please set ROM Location.", MsgBoxStyle.Information)
            Dim ofdl As New OpenFileDialog()
            ofdl.Title = "Load ROM..."
            ofdl.InitialDirectory = InitialD
            ofdl.Filter = "SMC Files (*.smc)|*.smc|All Files (*.*)|*.*"

            ' Cancelling jumps to Failure, which ends the program.
            If ofdl.ShowDialog(CForm) = Windows.Forms.DialogResult.OK Then
                theROM = ofdl.FileName
                MainRegKey.SetValue("ROMLoc", theROM)
            Else
                GoTo Failure
            End If
        End If
        ' From here on, any runtime error while opening or reading goes to Failure.
        On Error GoTo Failure

        FileOpen(1, theROM, OpenMode.Binary)
        FileGet(1, RomInfo, &H20005)
        FileClose(1)

        ' Only an exact four-character match returns normally; every other case falls through to
        ' Failure.
        If RomInfo = Chr(85) & Chr(53) & Chr(87) & Chr(85) Then
            Exit Sub
        End If
Failure:
        MsgBox("There was an error!" & vbCr & "Now closing...", MsgBoxStyle.Critical, "Fatal Error")
        ' A blank ROMLoc makes FileExists fail on the next run, so the user is asked again, and
        ' because it is not "none" the defaults are not rewritten.
        MainRegKey.SetValue("ROMLoc", "")
        MainRegKey.Close()
        End
    End Sub

End Module
