''' <summary>
''' Holds the shared state and the text-conversion helpers for editing script blocks and a 512-entry
''' dictionary table. Script text moves between a raw form, one character per byte, and an editable
''' markup form in which non-text bytes are written as "&amp;" followed by two characters.
''' SpecialDisplay turns raw bytes into markup. GetRealLength turns markup back into bytes to count
''' them. ShowPreview and showpre turn markup into readable rows that RenderText draws with a bitmap
''' font, while JapCheckCheck decodes the current block through a hex table file instead. The
''' routines share module-level arrays and counters with the forms: ScriptBlocks indexed by
''' BlockIndex - 1, BigArray for "&amp;0A"/"&amp;0B" lookups, and CurrentBlockLen and Specials as
''' outputs.
''' </summary>
Module ModGlobal
    Public BigString As String
    Public LocaleString As String
    Public BigABA As String
    Public DictListNames(511) As String
    Public DictListItems(511) As String
    Public BigALength(511) As Integer
    Public BigAAdder(511) As Integer
    Public BigABanks(511) As Integer
    Public LIntArray(511) As Long
    Public SIntArray(511) As Long
    Public LocaleArray(511) As String
    Public SecArray(511) As String
    Public ActualLenArray(511) As Long
    ''' <summary>
    ''' ShowPreview and showpre read this array for "&amp;0A" and "&amp;0B" codes, at slot 0 + byte
    ''' or 256 + byte. Its 512 slots therefore cover every pair: "&amp;0B&amp;FF" reads slot 256 +
    ''' 255 = 511, the last one.
    ''' </summary>
    Public BigArray(511) As String
    ''' <summary>
    ''' SearchDictionary scans this array over slots 0 to 511, and a matching slot's index is also
    ''' the index it selects in DictList, so the two must stay in the same order.
    ''' </summary>
    Public BigArrayMod(511) As String
    Public ScriptListNames(2024) As String
    Public ScriptLocations(2024) As String
    Public BlockNumbers(2024) As String
    ''' <summary>
    ''' Blocks are read as ScriptBlocks(BlockIndex - 1) by GetRealLength and JapCheckCheck, so with
    ''' 2025 slots BlockIndex runs from 1 to 2025.
    ''' </summary>
    Public ScriptBlocks(2024) As String
    Public DictChanged As Boolean
    Public DictAutoSave As Boolean
    ''' <summary>
    ''' Counts from 1. A value of 0 makes GetRealLength and JapCheckCheck index slot -1 and fail.
    ''' </summary>
    Public BlockIndex As Integer
    ''' <summary>
    ''' GetRealLength sets this to the number of bytes that the markup in Script.ScriptRTB stands
    ''' for.
    ''' </summary>
    Public CurrentBlockLen As Long
    Public DTEListPos As String
    Public ListPosLen As Integer
    Public RealListPosLen As Long
    Public ListPosDec As Integer
    Public BlockLen(2024) As Integer
    Public RealLineNumber As Long
    ''' <summary>
    ''' SpecialDisplay resets this to 0 and then counts the escapes it writes. ShowPreview also adds
    ''' one for each 94 byte it shows, so the count can change when a preview is drawn.
    ''' </summary>
    Public Specials As Integer
    Public Preview As Integer
    Private NextPos As Integer
    ''' <summary>
    ''' Array2String and String2Array separate elements with this character, so an element that
    ''' itself contains Chr(20) comes back from String2Array as two elements.
    ''' </summary>
    Public Const DELIMITER = Chr(20)
    ''' <summary>
    ''' Each of these holds two hex digits in the form Hex2Ascii takes. 1E, for example, is the byte
    ''' that GetRealLength writes for "}" and that ShowPreview shows as "[cry]".
    ''' </summary>
    Public TownCrier As String = "1E"
    Public TownAss As String = "88"
    Public TripleEx As String = "1B"
    Public DotDot As String = "1C"
    Public PeriodQuote As String = "9C"
    Public OpenQuote As String = "5B"
    Public CloseQuote As String = "5D"

    ''' <summary>
    ''' Each character is taken as one digit of weight 2 ^ (places to its right). "101" gives 1*4 +
    ''' 0*2 + 1*1 = 5, and an empty string gives 0.
    ''' </summary>
    Public Function Bin2Dec(ByVal sIn As String) As Double
        Dim i As Short
        Dim temp As Double
        temp = 0
        For i = 1 To Len(sIn)
            ' CShort parses the single character. A non-digit raises InvalidCastException, and a
            ' digit such as 2 is not rejected but weighted like a 1.
            temp = temp + CShort((Mid$(sIn, i, 1))) * 2 ^ (Len(sIn) - i)
        Next
        ' Return the final result
        Bin2Dec = temp
    End Function
    ''' <summary>
    ''' Hex gives upper-case digits, and only a one-digit result is padded. 10 gives "0A", 255 gives
    ''' "FF", and 300 gives "12C", which is three digits.
    ''' </summary>
    Public Function Dec2Hex(ByRef TheDec As Long) As String
        Dim TheValue As String
        TheValue = Hex(TheDec)
        If Len(TheValue) = 1 Then TheValue = "0" & TheValue
        Dec2Hex = TheValue
    End Function
    ''' <summary>
    ''' Reads the text two hex digits at a time and makes one character from each pair: "4142" gives
    ''' "AB". With an odd length the last digit is read alone, so "414" gives "A" followed by
    ''' Chr(4).
    ''' </summary>
    Public Function Hex2Ascii(ByVal HexText As String) As String
        Dim Count As Long
        Dim TheText As String = ""
        Dim HexPair As String
        For Count = 1 To Len(HexText) Step 2
            HexPair = Mid(HexText, Count, 2)
            ' Chr maps values 128 to 255 through the ANSI code page, which mirrors the Asc call in
            ' Ascii2Hex. A pair that Val cannot read as hex gives 0 and so Chr(0).
            TheText = TheText & Chr(Val("&h" & HexPair))
        Next
        Hex2Ascii = TheText
    End Function
    ''' <summary>
    ''' Builds the binary digits by repeated division by 2 and pads them to eight characters. 5
    ''' gives "00000101" and 255 gives "11111111".
    ''' </summary>
    Public Function Dec2Bin(ByVal n As Byte) As String
        Dim leftdigits As Integer
        leftdigits = n

        ' The first remainder is taken before the loop, so that an input of 0 still yields the
        ' digit "0", which the padding then widens to "00000000".
        Dim BinRep As String = Trim$(CStr(leftdigits Mod 2))
        ' Keep dividing 
        leftdigits = leftdigits \ 2
        Do While leftdigits <> 0
            BinRep = Trim$(CStr(leftdigits Mod 2)) & BinRep
            leftdigits = leftdigits \ 2
        Loop

        'pad bin
        Do While Len(BinRep) < 8
            BinRep = "0" & BinRep
        Loop

        Dec2Bin = BinRep
    End Function
    ''' <summary>
    ''' Val reads the text as a hex literal: "1E" gives 30 and "0B" gives 11. The preview code adds
    ''' the result to 0 or 256 to index BigArray.
    ''' </summary>
    Public Function Hex2Dec(ByVal TheHex As String) As Long
        Hex2Dec = Val("&H" & TheHex)
    End Function
    ''' <summary>
    ''' Writes two hex digits per character and pads single-digit values: "A" gives "41" and Chr(10)
    ''' gives "0A". Asc gives the byte that the code page holds for the character, so "‚", read
    ''' from byte 82, gives "82".
    ''' </summary>
    Public Function Ascii2Hex(ByVal AsciiText As String) As String
        Dim Count, AsciiCode As Integer
        Dim AsciiBlock, TempHex As String
        Dim TempHex2 As String = "0"
        Dim TheHex As String
        TheHex = ""

        For Count = 1 To Len(AsciiText)
            TempHex = ""
            AsciiBlock = Mid(AsciiText, Count, 1)
            AsciiCode = Asc(AsciiBlock)
            ' Asc goes through the ANSI code page, so it gives the byte the character stands for.
            TempHex = TempHex & Hex(AsciiCode)

            If Len(TempHex) = 1 Then
                TheHex = TheHex & TempHex2 & Hex(AsciiCode)
            Else
                TheHex = TheHex & Hex(AsciiCode)
            End If

        Next

        Ascii2Hex = TheHex
    End Function
    ''' <summary>
    ''' Joins every element with DELIMITER. String2Array undoes this as long as no element contains
    ''' that character.
    ''' </summary>
    Public Sub Array2String(TheArray() As String, ByRef TheString As String)
        TheString = Join(TheArray, DELIMITER)
    End Sub
    ''' <summary>
    ''' The Split result replaces the caller's array, so the caller's array is rebuilt rather than
    ''' refilled.
    ''' </summary>
    Public Sub String2Array(ByVal TheString As String, ByRef TheArray() As String)
        TheArray = Split(TheString, DELIMITER)
    End Sub
    ''' <summary>
    ''' Rewrites the first LengthOfEntry characters of PreEntryText as editable markup in
    ''' TheTextbox, and leaves the number of escapes written in Specials. The markup is the same
    ''' form that GetRealLength turns back into bytes.
    ''' </summary>
    Public Sub SpecialDisplay(ByRef PreEntryText As String, ByRef TheTextbox As RichTextBox, ByRef LengthOfEntry As Integer) 'add this to forms
        Dim theString As String
        Dim i As Integer
        Dim theCommand As Integer
        ' The array is sized from LengthOfEntry. At 0 it is empty, the loop does not run, and the
        ' text box is cleared.
        Dim TextArray(LengthOfEntry - 1) As String
        Dim ThisArgument As String

        theString = ""
        ' Specials is reset here, so it holds only the count from this call.
        Specials = 0

        For i = 0 To LengthOfEntry - 1
            TextArray(i) = Mid(PreEntryText, i + 1, 1)
            'Special Codes
            If TextArray(i) = "ÿ" Then
                Specials = Specials + 1
                theCommand = 2
                theString = theString & "&FF"
            ElseIf TextArray(i) = Hex2Ascii("10") Then
                theString = theString & "&10"
            ElseIf TextArray(i) = Hex2Ascii("11") Then
                theString = theString & "&11"
            ElseIf TextArray(i) = Hex2Ascii("12") Then
                theString = theString & "&12"
            ElseIf TextArray(i) = Hex2Ascii("13") Then
                theString = theString & "&13"
            ElseIf TextArray(i) = Hex2Ascii("14") Then
                theString = theString & "&14"
            ElseIf TextArray(i) = Hex2Ascii("15") Then
                theString = theString & "&15"
            ElseIf TextArray(i) = Hex2Ascii("16") Then
                theString = theString & "&16"
            ElseIf TextArray(i) = Hex2Ascii("17") Then
                theString = theString & "&17"
            ElseIf TextArray(i) = Hex2Ascii("18") Then
                theString = theString & "&18"

            ElseIf TextArray(i) = "" Then
            Else
                ' theCommand counts how many of the following characters are still arguments. Each
                ' argument is written as hex and lowers the count by one, until Case 0 resumes
                ' normal translation.
                Select Case theCommand
                    Case 2
                        ' Asc gives the byte value and Dec2Hex pads it to two digits, so Chr(5)
                        ' becomes "&05".
                        ThisArgument = Asc(TextArray(i))
                        ThisArgument = Dec2Hex(ThisArgument)
                        Specials = Specials + 1
                        theString = theString & "&" & ThisArgument
                        theCommand = theCommand - 1
                    Case 1
                        ThisArgument = Asc(TextArray(i))
                        ThisArgument = Dec2Hex(ThisArgument)
                        Specials = Specials + 1
                        theString = theString & "&" & ThisArgument
                        theCommand = theCommand - 1
                    Case 0
                        Select Case TextArray(i)

                            ' ChrW(144) is shown as "&NL". GetRealLength writes ChrW(144) back for
                            ' "&NL", so the line-break byte survives the round trip.
                            Case ChrW(144)
                                Specials = Specials + 1
                                theString = theString & "&NL"
                            ' 0A and 0B each take one argument byte. Byte 0A followed by 05
                            ' becomes "&0A&05", which ShowPreview later reads as BigArray(5).
                            Case Hex2Ascii("0A")
                                Specials = Specials + 1
                                theCommand = 1
                                theString = theString & "&0A"
                            Case Hex2Ascii("0B")
                                Specials = Specials + 1
                                theCommand = 1
                                theString = theString & "&0B"
                            ' 0D is shown as a plain space. GetRealLength counts that space as one
                            ' byte, the same length as the 0D it stands for.
                            Case Hex2Ascii("0D")
                                theString = theString & " "

                            ' These characters have one-character markup that GetRealLength maps
                            ' back: "*" returns "ˆ", "[" returns "\", and "}" (used for 1E below)
                            ' returns byte 1E.
                            Case "ˆ"
                                theString = theString & "*"
                            Case "…"
                                theString = theString & "&'e"
                            Case "Ž"
                                theString = theString & "&'l"
                            Case "]"
                                theString = theString & "]"
                            Case "\"
                                theString = theString & "["
                            ' Each of these bytes becomes a three-character escape that
                            ' GetRealLength turns back into the same byte. 8A gives "&'v" and then
                            ' 8A again, 8D gives "&_]", 92 gives "&.]", 1B gives "&!!" and 1C
                            ' gives "&..".
                            Case Hex2Ascii("8A")
                                Specials = Specials + 1
                                theString = theString & "&'v"
                            Case Hex2Ascii("8B")
                                Specials = Specials + 1
                                theString = theString & "&'d"
                            Case Hex2Ascii("8C")
                                Specials = Specials + 1
                                theString = theString & "&'t"
                            Case Hex2Ascii("8D")
                                Specials = Specials + 1
                                theString = theString & "&_]"
                            Case Hex2Ascii("92")
                                Specials = Specials + 1
                                theString = theString & "&.]"
                            Case Hex2Ascii("93")
                                Specials = Specials + 1
                                theString = theString & "&'m"
                            Case Hex2Ascii("94")
                                Specials = Specials + 1
                                theString = theString & "&'r"
                            Case Hex2Ascii("5F")
                                Specials = Specials + 1
                                theString = theString & "&'s"
                            Case Hex2Ascii("1F")
                                Specials = Specials + 1
                                theString = theString & "&!]"
                            Case Hex2Ascii("1E")
                                theString = theString & "}"
                            Case Hex2Ascii("1B")
                                Specials = Specials + 1
                                theString = theString & "&!!"
                            Case Hex2Ascii("1C")
                                Specials = Specials + 1
                                theString = theString & "&.."
                            ' Every other character is copied unchanged.
                            Case Else
                                theString = theString & TextArray(i)
                        End Select
                End Select
            End If
        Next
        ' The whole content of the box is replaced, not appended to.
        TheTextbox.Text = theString
    End Sub
    ''' <summary>
    ''' Turns the markup in sourceRTB into readable text in two passes, wraps it into five rows of
    ''' 27 characters for RenderText, and puts the unwrapped text into previewbox. Nothing happens
    ''' while Dictionary is hidden or Script.JPreCheck is checked, since JapCheckCheck fills its own
    ''' preview in that mode.
    ''' </summary>
    Public Sub ShowPreview(sourceRTB As ScriptRTB, previewbox As TextBox)
        Dim CheckSpecialMode As Integer
        Dim CheckSpecialItems As String = ""
        Dim MarkupText As String
        Dim TheRealString, ThisCharString As String
        Dim StoredSpecial As Boolean
        Dim PausesDots As Boolean
        Dim PausesExcess As Boolean
        Dim PausesUs As Boolean
        Dim CounterI As Integer
        Dim MyArray() As String
        Dim NumberOfStrings As Integer
        Dim StringOne As String
        Dim StringTwo As String
        Dim StringThree As String
        Dim StringFour As String
        Dim StringFive As String
        Dim Final2 As String

        Dim counteris As Integer
        Dim ByteValue As Long

        If Dictionary.Visible = False Then Exit Sub
        If Script.JPreCheck.Checked = True Then
            Exit Sub
        Else
            CheckSpecialMode = 0
            TheRealString = ""
            ThisCharString = ""

            StoredSpecial = False
            PausesDots = False
            PausesExcess = False
            PausesUs = False
            ByteValue = 0

            ' In the first pass, "&" sets CheckSpecialMode to 2. The character after it is read in
            ' mode 2 and the one after that in mode 1, and plain text is copied only in mode 0.
            MarkupText = sourceRTB.Text
            For CounterI = 1 To Len(MarkupText)
                ThisCharString = Mid$(MarkupText, CounterI, 1)
                Select Case ThisCharString
                    Case "&"
                        CheckSpecialMode = 2
                    Case Else
                        If CheckSpecialMode = 2 Then
                            Select Case ThisCharString
                                ' A marker in the first position is not stored as a hex digit. "N"
                                ' and "'" only wait for the letter that follows, while ".", "!"
                                ' and "_" set the flags that a closing "]" reads.
                                Case "N"
                                Case "'"
                                Case "."
                                    PausesDots = True
                                Case "!"
                                    PausesExcess = True
                                Case "_"
                                    PausesUs = True
                                Case Else
                                    ' Any other first character is kept as the first hex digit of
                                    ' a pair.
                                    CheckSpecialItems = ThisCharString
                            End Select
                            CheckSpecialMode = CheckSpecialMode - 1
                        Else

                            If CheckSpecialMode = 1 Then
                                Select Case ThisCharString
                                    Case "L"
                                        ' "&NL" becomes byte 90, which the second pass turns into
                                        ' a line break and so starts a new source line.
                                        TheRealString = TheRealString & Hex2Ascii("90")
                                    Case "v"
                                        ' The apostrophe escapes stay as two-character text, so
                                        ' "&'v" shows as "'v".
                                        TheRealString = TheRealString & "'v"
                                    Case "d"
                                        TheRealString = TheRealString & "'d"
                                    Case "t"
                                        TheRealString = TheRealString & "'t"
                                    Case "l"
                                        TheRealString = TheRealString & "'l"
                                    Case "e"
                                        TheRealString = TheRealString & "'e"
                                    Case "m"
                                        TheRealString = TheRealString & "'m"
                                    Case "r"
                                        TheRealString = TheRealString & "'r"
                                    Case "s"
                                        TheRealString = TheRealString & "'s"
                                    ' "&.." gives ".." and clears the flag that its first "." set,
                                    ' so the flag does not carry over to a later "]". "&!!" works
                                    ' the same way.
                                    Case "."

                                        TheRealString = TheRealString & ".."
                                        PausesDots = False
                                    Case "!"

                                        TheRealString = TheRealString & "!!"
                                        PausesExcess = False
                                    ' A closing "]" turns the flag into a quoted ending: "&.]"
                                    ' gives `."`, "&!]" gives `!"` and "&_]" gives `.."`.
                                    Case "]"
                                        If PausesDots = True Then TheRealString = TheRealString & "."""
                                        If PausesExcess = True Then TheRealString = TheRealString & "!"""
                                        If PausesUs = True Then TheRealString = TheRealString & ".."""
                                        PausesDots = False
                                        PausesExcess = False
                                        PausesUs = False
                                    Case Else

                                        ' Markers are tested first, so a second hex digit written
                                        ' as lower-case d or e is taken as a marker, and hex pairs
                                        ' work only in upper case.
                                        CheckSpecialItems = CheckSpecialItems & ThisCharString
                                        ' After a "&0A" or "&0B" pair, the next pair is an index
                                        ' instead of a character: "&0A&05" appends BigArray(0 + 5)
                                        ' and "&0B&05" appends BigArray(256 + 5 = 261).
                                        If StoredSpecial = True Then
                                            StoredSpecial = False
                                            ByteValue = ByteValue + Hex2Dec(CheckSpecialItems)
                                            TheRealString = TheRealString & BigArray(ByteValue)
                                        Else
                                            If CheckSpecialItems = "0A" Then
                                                StoredSpecial = True
                                                ByteValue = 0
                                            ElseIf CheckSpecialItems = "0B" Then
                                                StoredSpecial = True
                                                ByteValue = 256
                                            Else
                                                ' Only a complete two-digit pair becomes a
                                                ' character; anything shorter adds nothing.
                                                If Len(CheckSpecialItems) = 2 Then
                                                    TheRealString = TheRealString & Hex2Ascii(CheckSpecialItems)
                                                End If
                                            End If
                                        End If
                                End Select
                                CheckSpecialMode = CheckSpecialMode - 1
                            Else

                                ' Text is copied only outside an escape. A second "&" inside an
                                ' escape simply starts a new one.
                                If CheckSpecialMode = 0 Then
                                    TheRealString = TheRealString & ThisCharString
                                End If
                            End If
                        End If
                End Select
            Next CounterI
            ' The second pass maps the bytes produced by the first pass to readable text for the
            ' preview.
            Final2 = ""
            For counteris = 1 To Len(TheRealString)
                ThisCharString = Mid(TheRealString, counteris, 1)
                'control codes
                Select Case ThisCharString
                    ' "\", "[" and "]" are all shown as a double quote.
                    Case "\"
                        Final2 = Final2 & Chr(34)
                    Case "["
                        Final2 = Final2 & Chr(34)
                    Case "]"
                        Final2 = Final2 & Chr(34)
                    Case "ˆ"
                        Final2 = Final2 & "*"
                    Case Hex2Ascii("FF")
                        ' FF, F2 and the byte after them form a pause. "&FF&F2&1E" shows
                        ' "[Pause.30ms]", because 1E is 30. An FF not followed by F2 and a byte
                        ' adds nothing, and the bytes after it are handled on their own.
                        If Mid(TheRealString, counteris + 1, 1) = Hex2Ascii("F2") And Len(TheRealString) > counteris + 1 Then
                            Final2 = Final2 & "[Pause." & CStr(Asc(Mid(TheRealString, counteris + 2, 1))) & "ms]"
                            counteris = counteris + 2
                        End If
                    ' The line-break byte becomes vbCrLf, which the split below uses to separate
                    ' source lines.
                    Case Hex2Ascii("90")
                        Final2 = Final2 & vbCrLf
                    Case "…"
                        Final2 = Final2 & "'e"
                    Case "Ž"
                        Final2 = Final2 & "'l"
                    Case Hex2Ascii("8A")
                        Final2 = Final2 & "'v"
                    Case Hex2Ascii("8B")
                        Final2 = Final2 & "'d"
                    Case Hex2Ascii("8C")
                        Final2 = Final2 & "'t"
                    Case Hex2Ascii("8D")
                        Final2 = Final2 & ".."""
                    Case Hex2Ascii("92")
                        Final2 = Final2 & "."""
                    Case Hex2Ascii("93")
                        Final2 = Final2 & "'m"
                    Case Hex2Ascii("94")
                        Specials = Specials + 1
                        Final2 = Final2 & "'r"
                    Case Hex2Ascii("5F")
                        Final2 = Final2 & "'s"
                    Case Hex2Ascii("1F")
                        Final2 = Final2 & "!"""
                    Case Hex2Ascii("1E")
                        Final2 = Final2 & "[cry]"
                    Case Hex2Ascii("1B")
                        Final2 = Final2 & "!!"
                    Case Hex2Ascii("1C")
                        Final2 = Final2 & ".."
                    Case Else
                        Final2 = Final2 & ThisCharString
                End Select
            Next
            ' Each CRLF starts a new source line. The Select below fills up to five rows of at
            ' most 27 characters, and rows that are not used are set to a single space.
            MyArray = Split(Final2, vbCrLf)
            NumberOfStrings = MyArray.Length
            Select Case NumberOfStrings
                Case 1
                    ' One source line is cut into 27-character rows, so 60 characters give rows of
                    ' 27, 27 and 6. Row five keeps whatever remains, with no limit.
                    StringOne = MyArray(0)
                    StringTwo = " "
                    StringThree = " "
                    StringFour = " "
                    StringFive = " "
                    If Len(StringOne) > 27 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    If Len(StringTwo) > 27 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    If Len(StringThree) > 27 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                    If Len(StringFour) > 27 Then
                        StringFive = Mid(StringFour, 28)
                        StringFour = Mid(StringFour, 1, 27)
                    End If
                Case 2
                    ' Overflow from a row is put in front of the next source line on the following
                    ' row. A 30-character first line and a second line "Hello" give a 27-character
                    ' row one and a row two of 3 + 5 = 8 characters.
                    StringOne = MyArray(0)
                    StringTwo = ""
                    StringThree = " "
                    StringFour = " "
                    StringFive = " "
                    If Len(StringOne) > 27 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    StringTwo = StringTwo & MyArray(1)
                    If Len(StringTwo) > 27 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    If Len(StringThree) > 27 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                Case 3
                    StringOne = MyArray(0)
                    StringTwo = ""
                    StringThree = ""
                    StringFour = " "
                    StringFive = " "
                    If Len(StringOne) > 27 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    StringTwo = StringTwo & MyArray(1)
                    If Len(StringTwo) > 27 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    StringThree = StringThree & MyArray(2)
                    If Len(StringThree) > 27 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                    If Len(StringFour) > 27 Then
                        StringFive = Mid(StringFour, 28)
                        StringFour = Mid(StringFour, 1, 27)
                    End If
                Case 4
                    StringOne = MyArray(0)
                    StringTwo = ""
                    StringThree = ""
                    StringFour = ""
                    StringFive = " "
                    If Len(StringOne) > 27 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    StringTwo = StringTwo & MyArray(1)
                    If Len(StringTwo) > 27 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    StringThree = StringThree & MyArray(2)
                    If Len(StringThree) > 27 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                    StringFour = StringFour & MyArray(3)
                    If Len(StringFour) > 27 Then
                        StringFive = Mid(StringFour, 28)
                        StringFour = Mid(StringFour, 1, 27)
                    End If
                Case Else
                    ' Only the first five source lines are used and any later lines are dropped.
                    ' If row five still ends up longer than 27 characters, it is replaced by "Too
                    ' long!".
                    StringOne = MyArray(0)
                    StringTwo = ""
                    StringThree = ""
                    StringFour = ""
                    StringFive = ""
                    If Len(StringOne) > 27 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    StringTwo = StringTwo & MyArray(1)
                    If Len(StringTwo) > 27 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    StringThree = StringThree & MyArray(2)
                    If Len(StringThree) > 27 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                    StringFour = StringFour & MyArray(3)
                    If Len(StringFour) > 27 Then
                        StringFive = Mid(StringFour, 28)
                        StringFour = Mid(StringFour, 1, 27)
                    End If
                    StringFive = StringFive & MyArray(4)
                    If Len(StringFive) > 27 Then
                        StringFive = "Too long!"
                    End If
            End Select

            ' RenderText draws the wrapped rows, but previewbox gets Final2 with its original line
            ' breaks and no wrapping.
            Call RenderText(Script, StringOne, StringTwo, StringThree, StringFour, StringFive, Script.Render)
            previewbox.Text = Final2
        End If
    End Sub

    ''' <summary>
    ''' Counts the bytes that the markup in Script.ScriptRTB stands for and stores the count in
    ''' CurrentBlockLen, by rebuilding the raw text with the reverse of SpecialDisplay's rules.
    ''' "Hi&amp;NL!" becomes H, i, ChrW(144) and "!", so the count is 4.
    ''' </summary>
    Sub GetRealLength()
        Dim CounterI As Integer
        Dim ThisCharString As String
        Dim TheRealString As String
        Dim CheckSpecialMode As Integer
        ' BlockIndex must be 1 or more even though this routine measures the editor text, because
        ' ScriptBlocks(BlockIndex - 1) is read on entry.
        Dim StoredCharLen As Integer = Len(ScriptBlocks(BlockIndex - 1))
        Dim CheckSpecialItems As String = ""
        Dim haveDots As Boolean
        Dim haveExcess As Boolean
        Dim haveUs As Boolean

        ThisCharString = ""
        TheRealString = ""

        For CounterI = 1 To Len(Script.ScriptRTB.Text)
            ThisCharString = Mid(Script.ScriptRTB.Text, CounterI, 1)
            Select Case ThisCharString
                Case "&"
                    CheckSpecialMode = 2
                ' "*", "[" and "}" are tested before the escape state, so each one always stands
                ' for a single byte and never takes up one of an escape's two positions.
                Case "*"
                    TheRealString = TheRealString & "ˆ"
                Case "["
                    TheRealString = TheRealString & "\"
                Case "}"
                    TheRealString = TheRealString & Hex2Ascii("1E")
                Case Else
                    If CheckSpecialMode <> 0 Then
                        Select Case CheckSpecialMode
                            Case 2
                                Select Case ThisCharString
                                    Case "N"
                                    Case "'"

                                    Case "."
                                        haveDots = True
                                    Case "!"
                                        haveExcess = True
                                    Case "_"
                                        haveUs = True
                                    Case Else

                                        ' A first character that is not a marker is kept as the
                                        ' first hex digit.
                                        CheckSpecialItems = ThisCharString

                                End Select
                                CheckSpecialMode = CheckSpecialMode - 1
                            Case Else

                                Select Case ThisCharString
                                    Case "L"
                                        ' "&NL" writes ChrW(144), the same character that
                                        ' SpecialDisplay shows as "&NL".
                                        TheRealString = TheRealString & ChrW(144)
                                    Case "v"
                                        TheRealString = TheRealString & Hex2Ascii("8A")
                                    Case "d"
                                        TheRealString = TheRealString & Hex2Ascii("8B")
                                    Case "t"
                                        TheRealString = TheRealString & Hex2Ascii("8C")
                                    Case "l"
                                        ' The letters after "&'" each give one byte. "l" and "e"
                                        ' give 8E and 8F, unlike the preview, which keeps them as
                                        ' two characters of text.
                                        TheRealString = TheRealString & Hex2Ascii("8E")
                                    Case "e"
                                        TheRealString = TheRealString & Hex2Ascii("8F")
                                    Case "m"
                                        TheRealString = TheRealString & Hex2Ascii("93")
                                    Case "r"
                                        TheRealString = TheRealString & Hex2Ascii("94")
                                    Case "s"
                                        TheRealString = TheRealString & Hex2Ascii("5F")
                                    Case "."
                                        TheRealString = TheRealString & Hex2Ascii("1C")
                                        haveDots = False
                                    Case "!"
                                        TheRealString = TheRealString & Hex2Ascii("1B")
                                        haveExcess = False
                                    Case "]"
                                        ' A closing "]" writes one byte chosen by the flag from
                                        ' the first position: "&.]" gives 92, "&!]" gives 1F and
                                        ' "&_]" gives 8D. All three flags are then cleared.
                                        If haveDots = True Then TheRealString = TheRealString & Hex2Ascii("92")
                                        If haveExcess = True Then TheRealString = TheRealString & Hex2Ascii("1F")
                                        If haveUs = True Then TheRealString = TheRealString & Hex2Ascii("8D")

                                        haveDots = False
                                        haveExcess = False
                                        haveUs = False

                                    Case Else
                                        ' The second digit completes the pair, which Hex2Ascii
                                        ' turns into one character. "&41" therefore counts as one
                                        ' byte, and "&0A&05" counts as two.
                                        CheckSpecialItems = CheckSpecialItems & ThisCharString
                                        TheRealString = TheRealString & Hex2Ascii(CheckSpecialItems)
                                End Select
                                CheckSpecialMode = CheckSpecialMode - 1
                        End Select
                    Else
                        ' Plain text outside an escape is one byte per character.
                        TheRealString = TheRealString & ThisCharString
                    End If
            End Select
        Next
        ' Every character added above stands for one byte, so the string length is the byte count.
        CurrentBlockLen = Len(TheRealString)
    End Sub

    ''' <summary>
    ''' While Script.JPreCheck is checked, this decodes the current block through the lm3jk.tbl
    ''' table and writes the result to Script.PreBox. The table file is read again on every call.
    ''' </summary>
    Sub JapCheckCheck()
        If Script.JPreCheck.Checked = False Then
            Exit Sub
        Else
            ' The table is looked up next to the executable, while RenderText looks for font.png
            ' relative to the current directory.
            Dim TablePath As String = Application.StartupPath & "\lm3jk.tbl"

            Dim sr As New IO.StreamReader(TablePath)
            ' Read the first line.
            Dim TableLine As String = sr.ReadLine
            Dim TableKeys(2225) As String
            Dim TableTexts(2225) As String
            Dim KeyAndText(1) As String
            Dim ThisByteString1 As String
            Dim ThisByteString2 As String
            Dim OneByteHex As String
            Dim TwoByteHex As String
            Dim counteris As Integer

            ' Each line must have the form KEY=TEXT. The key's hex value picks the slot, so "41=A"
            ' fills slot 65 with key "41" and text "A".
            While TableLine IsNot Nothing
                TableLine = TableLine.Trim

                KeyAndText = Split(TableLine, "=")
                ' Keys are stored exactly as written and compared with Ascii2Hex output, so they
                ' match only if they are written with upper-case digits, two per byte. Their value
                ' must also lie between 0 and 2225 to fit the arrays.
                TableKeys(Hex2Dec(KeyAndText(0))) = KeyAndText(0)
                TableTexts(Hex2Dec(KeyAndText(0))) = KeyAndText(1)

                ' Read the next line.
                TableLine = sr.ReadLine
            End While
            ' The reader is closed before decoding starts, because the whole table is already in
            ' memory.
            sr.Close()

            Dim ThisString, ThisByteString As String
            ' The block decoded is ScriptBlocks(BlockIndex - 1), not the text in the editor.
            ThisString = ScriptBlocks(BlockIndex - 1)
            ThisByteString1 = ""
            ThisByteString2 = ""
            OneByteHex = ""
            TwoByteHex = ""
            ThisByteString = ""
            Dim StoredCharLen1 As Integer = Len(ScriptBlocks(BlockIndex - 1))
            Dim StoredCharPos As Integer

            For StoredCharPos = 1 To StoredCharLen1

                ThisByteString1 = Mid(ThisString, StoredCharPos, 1)
                ' At the last position Mid returns only one character, so the two-character key is
                ' then the same as the one-character key.
                ThisByteString2 = Mid(ThisString, StoredCharPos, 2)

                ' The one-character hex has two digits and the two-character hex has four, so each
                ' is compared against table keys of that length.
                OneByteHex = Ascii2Hex(ThisByteString1)
                TwoByteHex = Ascii2Hex(ThisByteString2)
                counteris = 0

                ' Slots are scanned from 0 upward, and the first slot matching either the
                ' one-character or the two-character hex wins; a two-character match uses up the
                ' next byte too. Setting counteris to 2225 ends the loop after the increment. A
                ' position with no match adds nothing.
                Do Until counteris > 2225
                    If OneByteHex = TableKeys(counteris) Then
                        ThisByteString = ThisByteString & TableTexts(counteris)
                        counteris = 2225
                    ElseIf TwoByteHex = TableKeys(counteris) Then
                        ThisByteString = ThisByteString & TableTexts(counteris)
                        StoredCharPos = StoredCharPos + 1
                        counteris = 2225
                    End If
                    counteris = counteris + 1
                Loop
            Next

            ' The decoded text replaces PreBox's content, and no BigArray lookups or markup rules
            ' are applied.
            Script.PreBox.Text = ThisByteString
        End If
    End Sub

    ''' <summary>
    ''' Searches BigArrayMod from SearchStartIndex through 511 and selects the first entry
    ''' containing SearchString. NextPos holds the 1-based place after the match between calls, so
    ''' that a call with StartNew False finds the next match, and StartNew sets it back to 1. Each
    ''' later entry is searched from its start. A start index above 511 goes straight to the
    ''' not-found message.
    ''' </summary>
    Sub SearchDictionary(ByVal SearchStartIndex As Integer, ByVal SearchString As String, ByVal StartNew As Boolean)
        If StartNew Then
            NextPos = 1
        End If

        ' Example for an entry "abab" searched for "b": the first call finds position 2 and leaves
        ' NextPos at 3. A next call with StartNew False from the same index finds position 4, and
        ' the call after that moves on to later entries.
        For CounterI As Integer = SearchStartIndex To 511

            Dim TheString As String = BigArrayMod(CounterI)
            ' InStr returns 0 when NextPos is past the end of the entry, so a saved NextPos longer
            ' than the entry simply counts as no match there.
            Dim PosOfMatch As Integer = InStr(NextPos, TheString, SearchString)

            If PosOfMatch > 0 Then

                ' The place after the match is kept for the next call made with StartNew False.
                NextPos = PosOfMatch + 1
                Vice_Quatelor.Dictionary.DictList.SelectedIndex = CounterI

                Exit Sub

            End If
            NextPos = 1

        Next

        ' When no entry from SearchStartIndex to 511 matches, NextPos is left at 1, so the next
        ' search begins at the start of an entry.
        MsgBox("No Match Found.", MsgBoxStyle.Information, "Not Found")

    End Sub

    ''' <summary>
    ''' Draws up to five rows of text through Script.loadnewImage, using font.png as a grid of 16 by
    ''' 16 glyph cells. It stops with a message if the file is missing or cannot be loaded as a
    ''' bitmap.
    ''' </summary>
    Sub RenderText(ByVal theform As System.Windows.Forms.Form, ByVal string1 As String, ByVal string2 As String, ByVal string3 As String, ByVal string4 As String, ByVal string5 As String, ByVal thepicturebox As System.Windows.Forms.PictureBox)
        Dim grafont As cGraphicFont = Nothing
        Dim FontImage As Bitmap
        Dim filepath As String

        ' The relative path is resolved against the current directory, not the folder of the
        ' executable.
        If IO.File.Exists("font.png") Then
            filepath = "font.png"
        Else
            MsgBox("Font file not found", MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End If
        Try
            FontImage = New System.Drawing.Bitmap(filepath)
        Catch ex As Exception
            MsgBox("Not a valid bitmap", MsgBoxStyle.OkOnly)
            Exit Sub
        End Try
        ' An empty first row draws nothing: the bitmap is released and Script.loadnewImage is not
        ' called. An empty preview text gives an empty first row after the split.
        If string1 = "" Then FontImage.Dispose() : Exit Sub

        grafont = New cGraphicFont(FontImage, Color.Black)
        grafont.LetterSpacing = 5
        grafont.CellsAcross = 16
        grafont.CellsDown = 16
        grafont.Offset = 0
        grafont.Shadow = False
        grafont.ShadowOffset = 0
        grafont.SpaceSize = 4
        grafont.LeftPadding = 5
        grafont.RightPadding = 5
        ' Rows get a white background while Dictionary.CheckBox1 is checked, and a transparent one
        ' otherwise.
        grafont.Background = If(Dictionary.CheckBox1.Checked, Color.White, Color.Transparent)
        grafont.FirstLetter = " "c
        grafont.RenderSize = 1

        'now that we have our font loaded, we will use it to display some text
        Script.loadnewImage(grafont.getString(string1), grafont.getString(string2), grafont.getString(string3), grafont.getString(string4), grafont.getString(string5))

        'make sure to destroy the font objects when you are done using them
        grafont.Dispose()
        ' Both the font object and the bitmap it was built from are disposed on every path that
        ' loaded them.
        FontImage.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the same first pass as ShowPreview and sends the rows to RenderText only, without
    ''' filling a text box. The second pass here keeps only letters, digits, space and a few
    ''' punctuation marks, and maps bytes 10 to 18 to symbols.
    ''' </summary>
    Sub showpre(sourceRTB As ScriptRTB)
        Dim CheckSpecialMode As Integer
        Dim CheckSpecialItems As String = ""
        Dim MarkupText As String
        Dim TheRealString, ThisCharString As String
        Dim StoredSpecial As Boolean
        Dim PausesDots As Boolean
        Dim PausesExcess As Boolean
        Dim PausesUs As Boolean
        Dim CounterI As Integer
        Dim MyArray() As String
        Dim NumberOfStrings As Integer
        Dim StringOne As String
        Dim StringTwo As String
        Dim StringThree As String
        Dim StringFour As String
        Dim StringFive As String

        Dim counteris As Integer
        Dim ByteValue As Long

        If Dictionary.Visible = False Then Exit Sub
        If Script.JPreCheck.Checked = True Then
            Exit Sub
        Else
            CheckSpecialMode = 0
            TheRealString = ""
            ThisCharString = ""

            StoredSpecial = False
            PausesDots = False
            PausesExcess = False
            PausesUs = False
            ByteValue = 0

            MarkupText = sourceRTB.Text


            For CounterI = 1 To Len(MarkupText)
                ThisCharString = Mid$(MarkupText, CounterI, 1)
                Select Case ThisCharString
                    Case "&"
                        CheckSpecialMode = 2
                    Case Else
                        If CheckSpecialMode = 2 Then
                            Select Case ThisCharString
                                Case "N"
                                Case "'"
                                Case "."
                                    PausesDots = True
                                Case "!"
                                    PausesExcess = True
                                Case "_"
                                    PausesUs = True
                                Case Else
                                    CheckSpecialItems = ThisCharString
                            End Select
                            CheckSpecialMode = CheckSpecialMode - 1
                        Else

                            If CheckSpecialMode = 1 Then
                                Select Case ThisCharString
                                    Case "L"
                                        TheRealString = TheRealString & Hex2Ascii("90")
                                    Case "v"
                                        TheRealString = TheRealString & "'v"
                                    Case "d"
                                        TheRealString = TheRealString & "'d"
                                    Case "t"
                                        TheRealString = TheRealString & "'t"
                                    Case "l"
                                        TheRealString = TheRealString & "'l"
                                    Case "e"
                                        TheRealString = TheRealString & "'e"
                                    Case "m"
                                        TheRealString = TheRealString & "'m"
                                    Case "r"
                                        TheRealString = TheRealString & "'r"
                                    Case "s"
                                        TheRealString = TheRealString & "'s"
                                    Case "."

                                        TheRealString = TheRealString & ".."
                                        PausesDots = False
                                    Case "!"

                                        TheRealString = TheRealString & "!!"
                                        PausesExcess = False
                                    Case "]"
                                        If PausesDots = True Then TheRealString = TheRealString & "."""
                                        If PausesExcess = True Then TheRealString = TheRealString & "!"""
                                        If PausesUs = True Then TheRealString = TheRealString & ".."""
                                        PausesDots = False
                                        PausesExcess = False
                                        PausesUs = False
                                    Case Else

                                        CheckSpecialItems = CheckSpecialItems & ThisCharString
                                        If StoredSpecial = True Then
                                            StoredSpecial = False
                                            ByteValue = ByteValue + Hex2Dec(CheckSpecialItems)
                                            TheRealString = TheRealString & BigArray(ByteValue)
                                        Else
                                            If CheckSpecialItems = "0A" Then
                                                StoredSpecial = True
                                                ByteValue = 0
                                            ElseIf CheckSpecialItems = "0B" Then
                                                StoredSpecial = True
                                                ByteValue = 256
                                            Else
                                                If Len(CheckSpecialItems) = 2 Then
                                                    TheRealString = TheRealString & Hex2Ascii(CheckSpecialItems)
                                                End If
                                            End If
                                        End If
                                End Select
                                CheckSpecialMode = CheckSpecialMode - 1
                            Else

                                If CheckSpecialMode = 0 Then
                                    TheRealString = TheRealString & ThisCharString
                                End If
                            End If
                        End If
                End Select
            Next CounterI
            Dim Final2 As String = ""
            For counteris = 1 To Len(TheRealString)
                ThisCharString = Mid(TheRealString, counteris, 1)
                'control codes
                Select Case ThisCharString
                    Case "\"
                        Final2 = Final2 & Chr(34)
                    Case "["
                        Final2 = Final2 & Chr(34)
                    Case "]"
                        Final2 = Final2 & Chr(34)
                    ' Double quotes, including those produced from "\", "[" and "]" and from the
                    ' `."` style endings, are kept.
                    Case Chr(34)
                        Final2 = Final2 & Chr(34)
                    Case "*"
                        Final2 = Final2 & "*"
                    Case Hex2Ascii("FF")
                        ' FF followed by F2 drops those two and the byte after them, so
                        ' "&FF&F2&1E" shows nothing here, where ShowPreview shows a pause. An FF
                        ' that is not followed by F2 shows nothing either.
                        If Mid(TheRealString, counteris + 1, 1) = Hex2Ascii("F2") Then
                            Final2 = Final2 & ""
                            counteris = counteris + 2
                        End If
                    Case Hex2Ascii("90")
                        Final2 = Final2 & vbCrLf
                    Case Hex2Ascii("8D")
                        Final2 = Final2 & ".."""
                    Case Hex2Ascii("92")
                        Final2 = Final2 & "."""
                    ' Bytes 10 to 18 become the nine symbols # $ % & { | ^ _ ` in order.
                    Case Hex2Ascii("10")
                        Final2 = Final2 & "#"
                    Case Hex2Ascii("11")
                        Final2 = Final2 & "$"
                    Case Hex2Ascii("12")
                        Final2 = Final2 & "%"
                    Case Hex2Ascii("13")
                        Final2 = Final2 & "&"
                    Case Hex2Ascii("14")
                        Final2 = Final2 & "{"
                    Case Hex2Ascii("15")
                        Final2 = Final2 & "|"
                    Case Hex2Ascii("16")
                        Final2 = Final2 & "^"
                    Case Hex2Ascii("17")
                        Final2 = Final2 & "_"
                    Case Hex2Ascii("18")
                        Final2 = Final2 & "`"
                    Case Hex2Ascii("1F")
                        Final2 = Final2 & "!"""
                    Case "}"
                        Final2 = Final2 & "}"
                    Case Hex2Ascii("1B")
                        Final2 = Final2 & "!!"
                    Case Hex2Ascii("1C")
                        Final2 = Final2 & ".."
                    ' Only the characters listed from here on are kept. Anything else, for example
                    ' a byte from "&1E" or a parenthesis, is dropped by Case Else.
                    Case "A" To "Z"
                        Final2 = Final2 & ThisCharString
                    Case "a" To "z"
                        Final2 = Final2 & ThisCharString
                    Case "0" To "9"
                        Final2 = Final2 & ThisCharString
                    Case " "
                        Final2 = Final2 & ThisCharString
                    Case "!"
                        Final2 = Final2 & ThisCharString
                    Case "."
                        Final2 = Final2 & ThisCharString
                    Case ","
                        Final2 = Final2 & ThisCharString
                    Case "'"
                        Final2 = Final2 & ThisCharString
                    Case "?"
                        Final2 = Final2 & ThisCharString
                    Case Else
                        Final2 = Final2 & ""
                End Select
            Next
            MyArray = Split(Final2, vbCrLf)
            NumberOfStrings = MyArray.Length

            ' Here a row is split only when it is longer than 28 characters, but the cut is still
            ' at 27. A 28-character line stays whole, and a 29-character line gives rows of 27 and
            ' 2.
            Select Case NumberOfStrings
                Case 1
                    StringOne = MyArray(0)
                    StringTwo = " "
                    StringThree = " "
                    StringFour = " "
                    StringFive = " "
                    If Len(StringOne) > 28 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    If Len(StringTwo) > 28 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    If Len(StringThree) > 28 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                    If Len(StringFour) > 28 Then
                        StringFive = Mid(StringFour, 28)
                        StringFour = Mid(StringFour, 1, 27)
                    End If
                Case 2
                    StringOne = MyArray(0)
                    StringTwo = ""
                    StringThree = " "
                    StringFour = " "
                    StringFive = " "
                    If Len(StringOne) > 28 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    StringTwo = StringTwo & MyArray(1)
                    If Len(StringTwo) > 28 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    If Len(StringThree) > 28 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                Case 3
                    StringOne = MyArray(0)
                    StringTwo = ""
                    StringThree = ""
                    StringFour = " "
                    StringFive = " "
                    If Len(StringOne) > 28 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    StringTwo = StringTwo & MyArray(1)
                    If Len(StringTwo) > 28 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    StringThree = StringThree & MyArray(2)
                    If Len(StringThree) > 28 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                    If Len(StringFour) > 28 Then
                        StringFive = Mid(StringFour, 28)
                        StringFour = Mid(StringFour, 1, 27)
                    End If
                Case 4
                    StringOne = MyArray(0)
                    StringTwo = ""
                    StringThree = ""
                    StringFour = ""
                    StringFive = " "
                    If Len(StringOne) > 28 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    StringTwo = StringTwo & MyArray(1)
                    If Len(StringTwo) > 28 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    StringThree = StringThree & MyArray(2)
                    If Len(StringThree) > 28 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                    StringFour = StringFour & MyArray(3)
                    If Len(StringFour) > 28 Then
                        StringFive = Mid(StringFour, 28)
                        StringFour = Mid(StringFour, 1, 27)
                    End If
                ' In the five-line case, only row one uses the 28 test; rows two to five are split
                ' at more than 27, as in ShowPreview.
                Case Else
                    StringOne = MyArray(0)
                    StringTwo = ""
                    StringThree = ""
                    StringFour = ""
                    StringFive = ""
                    If Len(StringOne) > 28 Then
                        StringTwo = Mid(StringOne, 28)
                        StringOne = Mid(StringOne, 1, 27)
                    End If
                    StringTwo = StringTwo & MyArray(1)
                    If Len(StringTwo) > 27 Then
                        StringThree = Mid(StringTwo, 28)
                        StringTwo = Mid(StringTwo, 1, 27)
                    End If
                    StringThree = StringThree & MyArray(2)
                    If Len(StringThree) > 27 Then
                        StringFour = Mid(StringThree, 28)
                        StringThree = Mid(StringThree, 1, 27)
                    End If
                    StringFour = StringFour & MyArray(3)
                    If Len(StringFour) > 27 Then
                        StringFive = Mid(StringFour, 28)
                        StringFour = Mid(StringFour, 1, 27)
                    End If
                    StringFive = StringFive & MyArray(4)
                    If Len(StringFive) > 27 Then
                        StringFive = "Too long!"
                    End If
            End Select

            ' The rows go straight to RenderText, which draws into Script through
            ' Script.loadnewImage, and no preview text box is updated.
            Call RenderText(Script, StringOne, StringTwo, StringThree, StringFour, StringFive, Script.Render)

        End If
    End Sub


End Module
