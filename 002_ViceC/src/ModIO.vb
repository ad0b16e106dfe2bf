Module ModIO
    Public Sub SaveDictionary()
        Dim _wait As Boolean
        Dim _return As Boolean
        Dim _slow As Boolean
        Dim x As String
        Dim a As Integer
        Dim b As Integer
        Dim c As Integer
        Dim y As String 'temp variable
        Dim CodeCount As Integer = 0 'whether in code mode or text mode
        Dim d As String = "" 'contains parameter data
        Dim retstr As String = "" 'temp variable
        Dim CodeHex As String = "" 'temp variable
        ' The flags and the code counter are declared outside the entry loop. A flag not closed
        ' with "]", or a code cut off at the end of one entry, carries into the next entry.
        a = 0
        Do

            d = ""
            Dim TextLen As Integer = Len(BigArrayMod(a))
            For b = 1 To TextLen
                retstr = Mid(BigArrayMod(a), b, 1)
                Select Case retstr
                    Case "&"
                        CodeCount = 2
                    Case "*"
                        d += "ˆ" 'stores card names in parameter section
                    Case "["
                        d += "\" 'stores item names in parameter section
                    Case "}"
                        d += Hex2Ascii("1E") 'stores "+" in Pokéfreak slots in parameter section
                    Case Else

                        ' After "&" the next two characters form one code: the first sets a
                        ' dialogue flag or holds the first hex digit, and the second emits a
                        ' control byte or completes the hex pair. For example, "&1F" emits
                        ' Hex2Ascii("1F"). "*", "[", "}" and "&" are caught above and do not count
                        ' toward the two.
                        If CodeCount <> 0 Then
                            If CodeCount = 2 Then
                                'form dialogue settings
                                Select Case retstr
                                    Case "N"
                                        'No action
                                    Case "'"
                                    Case "."
                                        _return = True
                                    Case "!"
                                        _wait = True
                                    Case "_"
                                        _slow = True
                                    Case Else
                                        CodeHex = retstr
                                End Select
                            Else
                                'form text hex replacements
                                Select Case retstr
                                    Case "L"
                                        d += ChrW(&H90) 'subterm here (has no effect in Pokémon games)
                                    Case "v"
                                        d += Hex2Ascii("8A") 'declension 1
                                    Case "d"
                                        d += Hex2Ascii("8B")
                                    Case "t"
                                        d += Hex2Ascii("8C")
                                    Case "l"
                                        d += Hex2Ascii("8E")
                                    Case "e"
                                        d += Hex2Ascii("8F")
                                    Case "m"
                                        d += Hex2Ascii("93")
                                    Case "r"
                                        d += Hex2Ascii("94")
                                    Case "s"
                                        d += Hex2Ascii("5F") 'declension 7
                                    Case "."
                                        d += Hex2Ascii("1C")
                                        _return = False
                                    Case "!"
                                        d += Hex2Ascii("1B")
                                        _wait = False
                                    Case "]"
                                        'close slow text control button here
                                        'There are three unique reset cases (return, 
                                        'wait, slow) due to the way Pokémon dialogue works.
                                        If _return Then d += Hex2Ascii("92")
                                        If _wait Then d += Hex2Ascii("1F")
                                        If _slow Then d += Hex2Ascii("8D")
                                        _return = False
                                        _wait = False
                                        _slow = False
                                        'end closing slow text control button
                                    Case Else
                                        'We have a letter. Proceed with normal compilation here.
                                        CodeHex += retstr
                                        d += Hex2Ascii(CodeHex)
                                End Select
                            End If
                            CodeCount -= 1

                        Else

                            d += retstr

                        End If
                End Select

            Next

            BigArray(a) = d
            ' Lengths are counted in characters, so the addresses are right only while each
            ' character is written as one byte.
            BigALength(a) = Len(d)
            a += 1

        Loop Until a > 511
        ' Join puts 0x14 only between elements, so this empty element makes entry 511 end with a
        ' 0x14 as well.
        BigArray(512) = ""
        BigString = Join(BigArray, Chr(&H14))

        'end process of saving dialogue namelist
        'start process of saving dialogue addresses
        For b = 0 To 511
            If b = 0 Then
                BigAAdder(b) = 0
                BigABanks(b) = &HC5
            Else
                ' Each entry starts one past the end of the previous one, and the extra byte is
                ' its 0x14 terminator. For example, entry 0 of 5 characters puts entry 1 at offset
                ' 6 in bank C5; offset 250 plus length 10 gives 261, stored as 5 in the next bank.
                BigAAdder(b) = BigAAdder(b - 1) + BigALength(b - 1) + 1
                If BigAAdder(b) >= &H100 Then
                    BigAAdder(b) -= &H100
                    BigABanks(b) = BigABanks(b - 1) + 1
                Else
                    BigABanks(b) = BigABanks(b - 1)
                End If
            End If
        Next

        'end process of saving dialogue addresses
        'start consolidating address module to output address file
        BigABA = ""
        ' Entry 0 gets no pointer, because it sits at offset 0 of bank C5 at the start of the
        ' text. The 511 pairs, each an offset byte then a bank byte, make the 1022-character
        ' table.
        For c = 1 To 511
            y = Dec2Hex(BigAAdder(c))
            y = Hex2Ascii(y)
            x = Dec2Hex(BigABanks(c))
            x = Hex2Ascii(x)
            BigABA += y
            BigABA += x
        Next

        ' A longer table means some value did not become exactly one character. The save stops
        ' here before the ROM is opened, so neither the table nor the text is written.
        If Len(BigABA) <> 1022 Then MsgBox("There was an unexpected exception.", MsgBoxStyle.OkOnly, "ROM not saved.") : Exit Sub
        FileOpen(1, theROM, OpenMode.Binary, OpenAccess.Write)
        ' FilePut positions are 1-based, so these write at file offsets 0x24102 and 0x24500. The
        ' text position must match the one LoadDictionary reads from.
        FilePut(1, BigABA, &H24103, False) ' address of bank/adder list
        FilePut(1, BigString, &H24501, False)
        FileClose(1)

    End Sub
    Public Sub LoadDictionary(ByVal SetMe As System.Windows.Forms.Form)
        Dim a As Integer = 1
        BigString = Space(15120)
        ' This reads 15120 characters starting at file offset 0x24500. Every routine here uses
        ' file number 1, so none may run while another holds it open.
        FileOpen(1, theROM, OpenMode.Binary, OpenAccess.Read, , 15120)
        FileGet(1, BigString, &H24501, False)
        FileClose(1)

        ' Split builds a new array on each call, so BigArrayMod can be edited while BigArray keeps
        ' the loaded text until SaveDictionary overwrites it.
        BigArray = Split(BigString, Chr(&H14))
        BigArrayMod = Split(BigString, Chr(&H14))

    End Sub
    Public Sub SaveDictionaryItemNames()
        Dim b As Integer
        Dim tbDict As String = "Data\dictlist.lcd"
        ' Encoding.ASCII writes any non-ASCII character as "?". Exactly 512 lines are written, one
        ' per dictionary entry, replacing the file.
        Dim fsTextDICT = New System.IO.StreamWriter(tbDict, False, System.Text.Encoding.ASCII)
        For b = 0 To 511
            fsTextDICT.WriteLine(DictListItems(b))
        Next
        fsTextDICT.Close()

    End Sub
    Public Sub SaveScriptNames()
        Dim b As Integer
        Dim tbDict As String = "Data\scriptlist.lcd"
        Dim tlDict As String = "Data\locationlist.lcd"
        Dim blDict As String = "Data\blocklist.lcd"
        System.IO.File.Delete(tbDict)
        System.IO.File.Delete(tlDict)
        System.IO.File.Delete(blDict)
        ' The three files are written line for line in step, so line n of each belongs to script
        ' n. A RealLineNumber of 0 leaves all three empty.
        Dim fsTextDICT = New System.IO.StreamWriter(tbDict, False, System.Text.Encoding.ASCII)
        Dim flTextDICT = New System.IO.StreamWriter(tlDict, False, System.Text.Encoding.ASCII)
        Dim fbTextDICT = New System.IO.StreamWriter(blDict, False, System.Text.Encoding.ASCII)
        'start processing of saving script name lists
        For b = 0 To RealLineNumber - 1
            fsTextDICT.WriteLine(ScriptListNames(b))
            flTextDICT.WriteLine(ScriptLocations(b))
            fbTextDICT.WriteLine(BlockNumbers(b))
        Next
        fsTextDICT.Close()
        flTextDICT.Close()
        fbTextDICT.Close()
        'end processing of saving script name lists
    End Sub
    Public Sub LoadScriptNames()
        Dim b As Integer
        ' The three lists SaveScriptNames writes, read back line for line.
        Dim tbDict() As String = System.IO.File.ReadAllLines("Data\scriptlist.lcd")
        Dim tlDict() As String = System.IO.File.ReadAllLines("Data\locationlist.lcd")
        Dim blDict() As String = System.IO.File.ReadAllLines("Data\blocklist.lcd")
        RealLineNumber = tbDict.Length
        For b = 0 To RealLineNumber - 1
            ScriptListNames(b) = tbDict(b)
            ScriptLocations(b) = tlDict(b)
            BlockNumbers(b) = blDict(b)
        Next
    End Sub
    Public Sub LoadScriptBlocks(ByVal listbox As System.Windows.Forms.ListBox)
        ' A list item must be selected, because SelectedIndex is -1 otherwise and the lookup below
        ' fails.
        Dim Index As Integer = listbox.SelectedIndex
        Dim BlockString As String = Space(15200)
        Dim ScriptLoc As Long = CLng(ScriptLocations(Index))
        FileOpen(1, theROM, OpenMode.Binary, OpenAccess.Read)
        FileGet(1, BlockString, ScriptLoc, False)
        ' Blocks are split on 0x00 bytes, so the terminators are not part of any block or its
        ' length.
        ScriptBlocks = Split(BlockString, Hex2Ascii("00"))
        Dim Block As Integer
        ' Lengths are kept for blocks 0 to 130, or to the last block read, and the loop stops early
        ' only when block 0 is empty.
        For Block = 0 To Math.Min(130, UBound(ScriptBlocks))
            BlockLen(Block) = Len(ScriptBlocks(Block))
            If BlockLen(0) = 0 Then Exit For
        Next
        FileClose(1)
    End Sub
    Public Sub SaveBlock(ByVal BlockData As String, ByVal BlockLocation As Long, ByVal BlockLength As Integer)
        Dim _wait As Boolean
        Dim _return As Boolean
        Dim _slow As Boolean
        Dim a As Integer
        Dim retstr As String = "" 'temp variable
        Dim d As String = "" 'contains parameter data
        Dim CodeHex As String = "" 'temp variable
        Dim CodeCount As Integer = 0 'whether in code mode or text mode
        d = ""
        Dim TextLen As Integer = Len(BlockData)
        For a = 1 To TextLen
            retstr = Mid(BlockData, a, 1)
            Select Case retstr
                Case "&"
                    CodeCount = 2
                Case "*"
                    d += "ˆ" 'saves card names in parameter section
                Case "["
                    d += "\" 'saves item names in parameter section
                Case "}"
                    d += Hex2Ascii("1E") 'saves "+" in Pokéfreak slots in parameter section
                Case Else

                    If CodeCount <> 0 Then
                        If CodeCount = 2 Then
                            'form dialogue settings
                            Select Case retstr
                                Case "N"
                                    'No action
                                Case "'"
                                Case "."
                                    _return = True
                                Case "!"
                                    _wait = True
                                Case "_"
                                    _slow = True
                                Case Else
                                    CodeHex = retstr
                            End Select
                        Else
                            'form text hex replacements
                            Select Case retstr
                                Case "L"
                                    d += ChrW(&H90) 'subterm here (has no effect in Pokémon games)
                                Case "v"
                                    d += Hex2Ascii("8A") 'declension 1
                                Case "d"
                                    d += Hex2Ascii("8B")
                                Case "t"
                                    d += Hex2Ascii("8C")
                                Case "l"
                                    d += Hex2Ascii("8E")
                                Case "e"
                                    d += Hex2Ascii("8F")
                                Case "m"
                                    d += Hex2Ascii("93")
                                Case "r"
                                    d += Hex2Ascii("94")
                                Case "s"
                                    d += Hex2Ascii("5F") 'declension 7
                                Case "."
                                    d += Hex2Ascii("1C")
                                    _return = False
                                Case "!"
                                    d += Hex2Ascii("1B")
                                    _wait = False
                                Case "]"
                                    'close slow text control button here
                                    'There are three unique reset cases (return, 
                                    'wait, slow) due to the way Pokémon dialogue works.
                                    If _return Then d += Hex2Ascii("92")
                                    If _wait Then d += Hex2Ascii("1F")
                                    If _slow Then d += Hex2Ascii("8D")
                                    _return = False
                                    _wait = False
                                    _slow = False
                                    'end closing slow text control button
                                Case Else
                                    'We have a letter. Proceed with normal compilation here.
                                    CodeHex += retstr
                                    d += Hex2Ascii(CodeHex)
                            End Select
                        End If
                        CodeCount -= 1

                    Else

                        d += retstr

                    End If
            End Select

        Next
        Dim result As Integer = 0
        ' RTrim drops trailing spaces, including any the markup produced; leading ones stay.
        d = RTrim(d)
        ' Padding with spaces makes the block exactly fill its old slot, so the terminator after
        ' it and the later blocks keep their places. For example, a length of 40 with 35 converted
        ' characters gets 5 spaces.
        result = BlockLength - Len(d)
        If result > 0 Then d += Space(result)
        ' Text longer than its slot is not written at all, and no message is shown.
        If Len(d) > BlockLength Then Exit Sub
        FileOpen(1, theROM, OpenMode.Binary, OpenAccess.Write)
        FilePut(1, d, BlockLocation, False)
        FileClose(1)

    End Sub

End Module
