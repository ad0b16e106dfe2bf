''' <summary>
''' Reads and writes a game ROM's dictionary text and script blocks, and keeps side lists in text
''' files next to the program. LoadDictionary splits the 0x14-separated text region into BigArray
''' and BigArrayMod. SaveDictionary encodes the 512 entries of BigArrayMod with an escape scheme,
''' joins them again and rebuilds the offset and bank pointer table before writing both. SaveBlock
''' applies the same encoding to one script block and writes it in place, within its old length.
''' Script names, locations and block numbers are kept in three parallel .lcd files, and
''' LoadScriptBlocks reads the blocks at the location a list selection points to. Every ROM access
''' uses file number 1 on LittleMasterROM, which each call opens and closes.
''' </summary>
Module ModIO
    ''' <summary>
    ''' Encodes each of the 512 entries of BigArrayMod into BigArray and joins them with 0x14 bytes
    ''' into BigString. It then rebuilds the two-byte pointer table and writes nothing unless that
    ''' table comes to exactly 1022 bytes.
    ''' </summary>
    Public Sub SaveDictionary()
        Dim A, Y As Integer
        Dim B As String
        Dim haveExcess As Boolean
        Dim haveUs As Boolean
        Dim haveDots As Boolean
        Dim ECCount As Integer

        B = ""
        ECCount = 0
        Dim EC As String = ""
        Dim ECC As String = ""

        ' Each entry is scanned one character at a time. ECCount gives the position inside an &
        ' escape: 2 for the first character after &, 1 for the second, and 0 for plain text, which
        ' is copied as it is.
        For Z As Integer = 0 To 511 'Dictionary / Text table
            EC = ""
            For A = 1 To Len(BigArrayMod(Z))
                B = Mid(BigArrayMod(Z), A, 1)
                Select Case B
                    ' The & itself never reaches Finish, so its count of 2 carries over to the
                    ' next character. The *, [ and } characters are replaced with fixed characters
                    ' in any state and also leave ECCount as it was.
                    Case "&"
                        ECCount = 2
                    Case "*"
                        EC += "ˆ"
                    Case "["
                        EC += "\"
                    Case "}"
                        EC += Hex2Ascii("1E")
                    Case Else
                        ' The first escape character either sets a flag or holds a hex digit in
                        ' ECC, while N and ' set nothing. In every case Finish then lowers the
                        ' count to 1.
                        If ECCount = 2 Then
                            Select Case B
                                Case "N", "'"
                                    GoTo Finish
                                Case "."
                                    haveDots = True
                                Case "!"
                                    haveExcess = True
                                Case "_"
                                    haveUs = True
                                Case Else
                                    ECC = B
                            End Select
                        ElseIf ECCount = 1 Then
                            ' The second escape character picks the output. Listed letters give
                            ' fixed bytes whatever came first, so &Nv and &xv both give
                            ' Hex2Ascii("8A"). A doubled . or ! gives one byte and clears its
                            ' flag, while ] emits bytes for the flags the first character set, so
                            ' &.] gives Hex2Ascii("92").
                            Select Case B
                                Case "L" : EC += ChrW(144)
                                Case "v" : EC += Hex2Ascii("8A")
                                Case "d" : EC += Hex2Ascii("8B")
                                Case "t" : EC += Hex2Ascii("8C")
                                Case "l" : EC += Hex2Ascii("8E")
                                Case "e" : EC += Hex2Ascii("8F")
                                Case "m" : EC += Hex2Ascii("93")
                                Case "r" : EC += Hex2Ascii("94")
                                Case "s" : EC += Hex2Ascii("5F")
                                Case "." : EC += Hex2Ascii("1C") : haveDots = False
                                Case "!" : EC += Hex2Ascii("1B") : haveExcess = False
                                Case "]"
                                    If haveDots = True Then EC += Hex2Ascii("92")
                                    If haveExcess = True Then EC += Hex2Ascii("1F")
                                    If haveUs = True Then EC += Hex2Ascii("8D")
                                    haveDots = False
                                    haveExcess = False
                                    haveUs = False

                                Case Else
                                    ' Any other second character completes a two-digit hex code.
                                    ' For example, &4F passes "4F" to Hex2Ascii.
                                    ECC += B
                                    EC += Hex2Ascii(ECC)
                            End Select
                        Else : EC += B
                        End If
Finish:
                        If ECCount <> 0 Then ECCount -= 1
                End Select
            Next
            BigArray(Z) = EC
            BigALength(Z) = Len(EC)
        Next
        ' The empty last element makes Join put a 0x14 after entry 511 as well.
        BigArray(512) = ""
        BigString = Join(BigArray, Chr(&H14))

        For Y = 0 To 511
            If Y = 0 Then
                BigAAdder(Y) = 0
                BigABanks(Y) = &HC5
            Else
                ' Each entry starts one byte past the end of the entry before it, which counts
                ' that entry's 0x14 separator. Entry 0 with length 10 puts entry 1 at offset 11 in
                ' bank C5. An offset of 250 plus length 9 plus 1 gives 260, which is stored as 4
                ' with the bank raised by one.
                BigAAdder(Y) = BigAAdder(Y - 1) + BigALength(Y - 1) + 1

                'Bank Adjustment
                If BigAAdder(Y) >= 256 Then
                    BigAAdder(Y) -= 256
                    BigABanks(Y) = BigABanks(Y - 1) + 1
                Else : BigABanks(Y) = BigABanks(Y - 1)
                End If
            End If
        Next
        BigABA = ""
        'Adder
        Dim Adder, Banks As String
        ' Entry 0 is left out of the table because its offset and bank are fixed. Every other
        ' entry adds its offset byte followed by its bank byte.
        For Y = 1 To 511
            Adder = Dec2Hex(BigAAdder(Y))
            Adder = Hex2Ascii(Adder)
            Banks = Dec2Hex(BigABanks(Y))
            Banks = Hex2Ascii(Banks)
            BigABA += Adder
            BigABA += Banks
        Next
        ' 511 entries at 2 bytes each make 1022 bytes. An offset or bank that fits no byte makes
        ' the table longer, and that aborts before the file is opened, so the ROM is left unchanged.
        If Len(BigABA) <> 1022 Then
            MsgBox("There was an unexpected exception.", MsgBoxStyle.OkOnly, "ROM not saved.")
            Exit Sub
        End If

        FileOpen(1, LittleMasterROM, OpenMode.Binary, OpenAccess.Write)
        FilePut(1, BigABA, &H24103) 'Adder Location!
        ' The text goes to the same file position that LoadDictionary reads from.
        FilePut(1, BigString, &H24501)
        FileClose(1)
    End Sub
    ''' <summary>
    ''' Reads 15120 bytes of text, the length of the buffer set up beforehand, and splits it at 0x14
    ''' into two separately built arrays. SaveDictionary encodes from BigArrayMod.
    ''' </summary>
    Public Sub LoadDictionary(ByVal SetMe As Form)
        Dim I As Integer = 1

        BigString = Space(15120)
        FileOpen(1, LittleMasterROM, OpenMode.Binary, OpenAccess.Read, , 15120)
        FileGet(1, BigString, &H24501)
        FileClose(1)

        BigArray = Split(BigString, Chr(&H14))
        BigArrayMod = Split(BigString, Chr(&H14))
    End Sub

    Public Sub SaveDictionaryItemNames()

        Dim ListFile As String = Application.StartupPath & "\dictlist.lcd"
        ' Writes the 512 names one per line and replaces any existing file.
        Dim Writer = New IO.StreamWriter(ListFile, False, System.Text.Encoding.ASCII)

        For I As Integer = 0 To 511

            Writer.WriteLine(DictListItems(I))

        Next

        Writer.Close()
    End Sub
    Public Sub SaveScriptNames()
        Dim ListFile As String = Application.StartupPath & "\scriptlist.lcd"
        Dim LocationFile As String = Application.StartupPath & "\locationlist.lcd"
        Dim BlockFile As String = Application.StartupPath & "\blocklist.lcd"

        IO.File.Delete(ListFile)
        IO.File.Delete(LocationFile)
        IO.File.Delete(BlockFile)

        Dim Writer = New IO.StreamWriter(ListFile, False, System.Text.Encoding.ASCII)
        Dim LWriter = New IO.StreamWriter(LocationFile, False, System.Text.Encoding.ASCII)
        Dim BWriter = New IO.StreamWriter(BlockFile, False, System.Text.Encoding.ASCII)

        For I As Integer = 0 To (RealLineNumber - 1)

            Writer.WriteLine(ScriptListNames(I))
            LWriter.WriteLine(ScriptLocations(I))
            BWriter.WriteLine(BlockNumbers(I))
        Next

        Writer.Close()
        LWriter.Close()
        BWriter.Close()
    End Sub

    ''' <summary>
    ''' Reads back the three lists SaveScriptNames writes, one line per script.
    ''' </summary>
    Public Sub LoadScriptNames()
        Dim ListFile As String = Application.StartupPath & "\scriptlist.lcd"
        Dim LocationFile As String = Application.StartupPath & "\locationlist.lcd"
        Dim BlockFile As String = Application.StartupPath & "\blocklist.lcd"

        Dim Names() As String = IO.File.ReadAllLines(ListFile)
        Dim Locations() As String = IO.File.ReadAllLines(LocationFile)
        Dim Blocks() As String = IO.File.ReadAllLines(BlockFile)

        ' The count comes from the names file alone, so the other two files need at least as many
        ' lines, and the shared arrays need room for every line.
        RealLineNumber = Names.Length
        For I As Integer = 0 To (RealLineNumber - 1)
            ScriptListNames(I) = Names(I)
            ScriptLocations(I) = Locations(I)
            BlockNumbers(I) = Blocks(I)
        Next
    End Sub

    ''' <summary>
    ''' Needs a selected item, because SelectedIndex picks which stored location is read.
    ''' </summary>
    Public Sub LoadScriptBlocks(ByVal listbox As ListBox)

        Dim Index As Integer = listbox.SelectedIndex
        Dim I As Integer
        Dim D As String = Space(15200)
        Dim ScriptLoc As Long = ScriptLocations(Index)
        FileOpen(1, LittleMasterROM, OpenMode.Binary, OpenAccess.Read)

        FileGet(1, D, ScriptLoc)
        ' Splitting at each zero byte makes every element one block without its terminator.
        ScriptBlocks = Split(D, Hex2Ascii("00"))

        ' Records lengths for blocks 0 to 130, or to the last block read. An empty first block stops
        ' the loop after block 0.
        For I = 0 To Math.Min(130, UBound(ScriptBlocks))
            BlockLen(I) = Len(ScriptBlocks(I))

            If BlockLen(0) = 0 Then Exit For
        Next

        FileClose(1)

    End Sub
    ''' <summary>
    ''' Encodes BlockData with the same escape scheme as SaveDictionary and overwrites the block at
    ''' BlockLocation, never writing more than BlockLength bytes.
    ''' </summary>
    Public Sub SaveBlock(ByVal BlockData As String, ByVal BlockLocation As Long, ByVal BlockLength As Integer)
        Dim A As Integer
        Dim B As String = ""
        Dim haveExcess As Boolean
        Dim haveUs As Boolean
        Dim haveDots As Boolean
        Dim ECCount As Integer

        ECCount = 0
        Dim EC As String = ""
        Dim ECC As String = ""
        EC = ""
        For A = 1 To Len(BlockData)
            B = Mid(BlockData, A, 1)
            Select Case B
                Case "&"
                    ECCount = 2
                Case "*"
                    EC += "ˆ"
                Case "["
                    EC += "\"
                Case "}"
                    EC += Hex2Ascii("1E")
                Case Else
                    If ECCount = 2 Then
                        Select Case B
                            Case "N", "'"
                                GoTo Finish
                            Case "."
                                haveDots = True
                            Case "!"
                                haveExcess = True
                            Case "_"
                                haveUs = True
                            Case Else
                                ECC = B
                        End Select
                    ElseIf ECCount = 1 Then
                        Select Case B
                            Case "L" : EC += ChrW(144)
                            Case "v" : EC += Hex2Ascii("8A")
                            Case "d" : EC += Hex2Ascii("8B")
                            Case "t" : EC += Hex2Ascii("8C")
                            Case "l" : EC += Hex2Ascii("8E")
                            Case "e" : EC += Hex2Ascii("8F")
                            Case "m" : EC += Hex2Ascii("93")
                            Case "r" : EC += Hex2Ascii("94")
                            Case "s" : EC += Hex2Ascii("5F")
                            Case "." : EC += Hex2Ascii("1C") : haveDots = False
                            Case "!" : EC += Hex2Ascii("1B") : haveExcess = False
                            Case "]"
                                If haveDots = True Then EC += Hex2Ascii("92")
                                If haveExcess = True Then EC += Hex2Ascii("1F")
                                If haveUs = True Then EC += Hex2Ascii("8D")
                                haveDots = False
                                haveExcess = False
                                haveUs = False
                            Case Else
                                ECC += B
                                EC += Hex2Ascii(ECC)
                        End Select
                    Else : EC += B
                    End If
Finish:
                    If ECCount <> 0 Then ECCount -= 1
            End Select
        Next

        Dim SpacerLength As Integer = 0
        ' Pads with spaces to the old length so the old block's tail is overwritten. For example,
        ' 14 encoded bytes in a 20-byte block get 6 spaces. Only trailing spaces are trimmed, so
        ' the text keeps its place.
        EC = RTrim(EC)
        SpacerLength = BlockLength - Len(EC)
        If SpacerLength > 0 Then EC += Space(SpacerLength)

        ' Text that is still longer than the old block after trimming is dropped with no write and
        ' no message, because writing it would overrun the bytes that follow the block.
        If Len(EC) > BlockLength Then Exit Sub
        FileOpen(1, LittleMasterROM, OpenMode.Binary, OpenAccess.Write)
        ' The write starts at BlockLocation, and the zero byte after the old block keeps its
        ' value.
        FilePut(1, EC, BlockLocation)
        FileClose(1)
    End Sub
End Module
