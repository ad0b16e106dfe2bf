' Keeps the shared state and helpers for editing a script of text blocks with a 512-entry
' dictionary, where raw control bytes appear in the editor as "&" codes. SpecialDisplay turns raw
' entry text into that markup. GetRealLength turns the edited markup back into raw characters to
' measure it. ShowPreview and showpre decode the markup, expand dictionary references from
' BigArray, wrap the result into five rows and draw them through RenderText. When Script.JPreCheck
' is checked those two routines do nothing, and JapCheckCheck builds a preview from the raw block
' through a table file. All of them share data through the public arrays and fields below and
' through the Script and Dictionary forms.
Imports System.IO

Module ModGlobal

'Global variables

    Public ScriptListNames(2024) As String
    Public ScriptLocations(2024) As String
    Public BlockNumbers(2024) As String
    Public ScriptBlocks(2024) As String    'Holds all blocks of script in memory for editing
    ''' <summary>
    ''' The arrays with upper bound 511 hold 512 slots, matching the dictionary range:
    ''' SearchDictionary scans BigArrayMod up to index 511, and the &amp;0A and &amp;0B codes in the
    ''' preview routines address BigArray slots 0 to 511.
    ''' </summary>
    Public DictListNames(511) As String
    Public DictListItems(511) As String
    Public BigALength(511) As Integer 'By block
    Public BigAAdder(511) As Integer 'By block
    Public BigABanks(511) As Integer 'By block
    Public LIntArray(511) As Long
    Public SIntArray(511) As Long
    Public LocaleArray(511) As String
    Public SecArray(511) As String
    Public ActualLenArray(511) As Long
    Public BigArray(511) As String 'Contains entries, one for each  byte in file
    ''' <summary>
    ''' SearchDictionary searches BigArrayMod, while ShowPreview and showpre expand dictionary codes
    ''' from BigArray, so text changed in only one of the two is seen only by the routines that read
    ''' it.
    ''' </summary>
    Public BigArrayMod(511) As String
    Public BlockLen(2024) As Integer
    Public BigString, LocaleString, BigABA, DTEListPos As String
    Public ListPosLen As Integer
    Public RealListPosLen As Long
    Public ListPosDec As Integer
    Public DictChanged As Boolean
    Public DictAutoSave As Boolean
    Public RealLineNumber As Long
    ''' <summary>
    ''' Used as a one-based block number: GetRealLength and JapCheckCheck read
    ''' ScriptBlocks(BlockIndex - 1), so a value of 0 would index below the start of the array.
    ''' </summary>
    Public BlockIndex As Integer
    ''' <summary>
    ''' Receives the raw character count that GetRealLength computes for the editor text.
    ''' </summary>
    Public CurrentBlockLen As Long
    ''' <summary>
    ''' TownCrier through CloseQuote hold two-digit hex strings in the form Hex2Ascii accepts. The
    ''' values 1E, 1B and 1C also appear as literals in SpecialDisplay, ShowPreview and
    ''' GetRealLength, which do not read these fields.
    ''' </summary>
    Public TownCrier As String = "1E"
    Public TownAss As String = "88"
    Public TripleEx As String = "1B"
    Public DotDot As String = "1C"
    Public PeriodQuote As String = "9C"
    Public OpenQuote As String = "5B"
    Public CloseQuote As String = "5D"
    ''' <summary>
    ''' Separates elements in Array2String and String2Array, so an element that itself contains
    ''' Chr(20) comes back split into two.
    ''' </summary>
    Public Const DELIMITER As String = Chr(20)
    ''' <summary>
    ''' SpecialDisplay resets this and counts the characters it turns into escape codes; ShowPreview
    ''' also adds one each time it meets byte 94.
    ''' </summary>
    Public Specials As Integer
    ''' <summary>
    ''' Character position inside a dictionary entry where SearchDictionary resumes. It keeps its
    ''' value between calls and is reset when a new search starts or moves on to the next entry.
    ''' </summary>
    Private NextPos As Integer
    Public Preview As Integer

    ''' <summary>
    ''' Reads the digits left to right, weighting the I-th digit by 2 raised to (digit count minus
    ''' I), so "101" gives 4 + 0 + 1 = 5 and an empty string gives 0. Each character goes through
    ''' CShort, so a character that is not a number raises a conversion error.
    ''' </summary>
    Function Bin2Dec(ByVal sIn As String) As Double
        'Convert binary to decimal
        'using method: (right to left)
        'converts to decimal 2^0 + 2^1 + ... + 2^n
        ' for any '1' in the nth position
        Dim total As Double
        Dim I As Short, maxdigits As Short

        'init accumulator
        total = 0

        'get # of digits
        maxdigits = Len(sIn)

        'loop thru each digit in passed string
        'starting with the last
        For I = 1 To maxdigits

            'if resulting bit is a '1'
            'add power of 2 to total
            total = total + (CShort(Mid(sIn, I, 1)) _
                            * (2.0 ^ (maxdigits - I)))

        Next

        'return result
        Bin2Dec = total

    End Function


    ''' <summary>
    ''' Hex gives uppercase digits without padding, so only a single digit gets a leading zero: 10
    ''' gives "0A", 255 gives "FF" and 300 gives "12C" unchanged.
    ''' </summary>
    Function Dec2Hex(ByRef TheDec As Long) As String 'Convert decimal value to ASCII hex
        Dim temp As String
        temp = Hex(TheDec)
        If Len(temp) = 1 Then
            temp = "0" + temp
        End If
        Dec2Hex = temp
    End Function


    ''' <summary>
    ''' Turns each pair of hex digits into one character through Chr, so "414A" gives "AJ". With an
    ''' odd length the last digit is read alone, so "414" gives "A" followed by Chr(4).
    ''' </summary>
    Function Hex2Ascii(ByVal HexText As String) As String
        'Convert hexidecimal to ASCII string
        Dim HexSubString As String   'This will hold each 2-character remnant of HexText
        Dim Output As String  'Return string this holds it all and gives it back
        Dim I As Long
        Output = ""

        For I = 1 To Len(HexText)
            HexSubString = Mid(HexText, I, 2)
            Output = Output & Chr(Val("&h" & HexSubString))
            I = I + 1
        Next I

        Hex2Ascii = Output   'Return the results
    End Function

    ''' <summary>
    ''' Builds the digits from least to most significant by repeated division by 2 and then
    ''' left-pads to eight, so 5 gives "101" and then "00000101", and 0 gives "00000000".
    ''' </summary>
    Public Function Dec2Bin(ByVal n As Byte) As String
        Dim x As Integer

        Dim temp2 As String
        x = n
        temp2 = Trim$(x Mod 2)
        x = x \ 2
        Do While x
            temp2 = Trim$(x Mod 2) & temp2
            x = x \ 2
        Loop
        Do While Len(temp2) < 8
            temp2 = "0" & temp2
        Loop
        Dec2Bin = temp2

    End Function

    ''' <summary>
    ''' Val reads the "&amp;H" prefix as hexadecimal, so "1F" gives 31 and "05" gives 5; the preview
    ''' routines add this to the dictionary bank offset.
    ''' </summary>
    Function Hex2Dec(ByVal TheHex As String) As Long 'Convert a hex values to decimal value
        Return Val("&H" & TheHex)
    End Function

    ''' <summary>
    ''' Each character becomes the byte that the code page holds for it, in hex, padded to two
    ''' digits, so "Az" gives "417A" and "‚", read from byte 82, gives "82".
    ''' </summary>
    Function Ascii2Hex(ByVal AsciiText As String) As String
        'Convert an ASCII string to hexidecimal strings
        Dim AsciiSubString As String
        Dim AsciiNumeric As Integer
        Dim OutputText As String
        Dim TheNumber As String
        Dim NewZero As String
        Dim I As Integer
        NewZero = "0"
        OutputText = ""
        For I = 1 To Len(AsciiText)
            TheNumber = ""
            AsciiSubString = Mid(AsciiText, I, 1)
            AsciiNumeric = Asc(AsciiSubString)
            TheNumber = TheNumber & Hex(AsciiNumeric)
            If Len(TheNumber) = 1 Then
                OutputText = OutputText & NewZero & Hex(AsciiNumeric)
            Else
                OutputText = OutputText & Hex(AsciiNumeric)
            End If
        Next
        Ascii2Hex = OutputText 'Return the results

    End Function

    ''' <summary>
    ''' Joins with DELIMITER. String2Array is the inverse and returns a zero-based array, including
    ''' an empty last element when the string ends with the delimiter.
    ''' </summary>
    Sub Array2String(ByVal TheArray() As String, ByRef TheString As String)
        'Convert an array to a single string
        TheString = Join(TheArray, DELIMITER)
    End Sub

    Sub String2Array(ByVal TheString As String, ByRef TheArray() As String)
        'Convert a string to an array
        TheArray = Split(TheString, DELIMITER)
    End Sub

    ''' <summary>
    ''' Writes a markup form of the raw entry into TheTextbox: ordinary characters pass through, and
    ''' control bytes become &amp;-codes that ShowPreview, showpre and GetRealLength read back.
    ''' LengthOfEntry sets how many characters are read. Positions past the end of PreEntryText give
    ''' an empty string, which the Case "" branch skips.
    ''' </summary>
    Sub SpecialDisplay(ByRef PreEntryText As String, ByRef TheTextbox As RichTextBox, ByRef LengthOfEntry As Integer)
        'Takes incoming string of text, parses it, and maps it to screen

        Dim LastValue As Integer
        ' With LengthOfEntry 0 the bound is -1, giving an empty array and a loop that does not
        ' run, so the box is set to an empty string.
        Dim TheArray(LengthOfEntry - 1) As String
        Dim ReturnText As String
        Dim I As Integer
        Dim c As String
        ReturnText = ""
        ' Reset here so the count covers only this entry.
        Specials = 0

        For I = 0 To LengthOfEntry - 1
            TheArray(I) = Mid(PreEntryText, I + 1, 1)
            Select Case TheArray(I)
                ' Byte FF opens a sequence: it is written as "&FF", and the next two characters
                ' that reach the Case Else branch are written as hex, so FF, F2 and a length byte
                ' become "&FF&F2&xx". A second FF inside that window starts the count at two
                ' again.
                Case "ÿ"
                    Specials = Specials + 1
                    LastValue = 2 'Enable special character converstion for two more characters
                    ReturnText = ReturnText + "&FF"
                ' Bytes 10 through 18 are tested before the pending-hex branch, so they are always
                ' written as their own code and never use up a pending hex slot.
                Case Hex2Ascii("10")
                    ReturnText = ReturnText + "&10"
                Case Hex2Ascii("11")
                    ReturnText = ReturnText + "&11"
                Case Hex2Ascii("12")
                    ReturnText = ReturnText + "&12"
                Case Hex2Ascii("13")
                    ReturnText = ReturnText + "&13"
                Case Hex2Ascii("14")
                    ReturnText = ReturnText + "&14"
                Case Hex2Ascii("15")
                    ReturnText = ReturnText + "&15"
                Case Hex2Ascii("16")
                    ReturnText = ReturnText + "&16"
                Case Hex2Ascii("17")
                    ReturnText = ReturnText + "&17"
                Case Hex2Ascii("18")
                    ReturnText = ReturnText + "&18"
                Case ""
                Case Else

                    ' LastValue counts how many following characters are still written as raw hex.
                    ' Each one lowers it by one, and at 0 the normal mapping below applies.
                    Select Case LastValue
                        Case 2
                            Specials = Specials + 1
                            ReturnText = ReturnText + "&" + Dec2Hex(Asc(TheArray(I)))
                            LastValue = LastValue - 1
                        Case 1
                            Specials = Specials + 1
                            ReturnText = ReturnText + "&" + Dec2Hex(Asc(TheArray(I)))
                            LastValue = LastValue - 1
                        Case 0
                            c = TheArray(I)
                            Select Case c
                                ' Character U+0090 becomes "&NL", which the preview routines read
                                ' as a line break and GetRealLength writes back as that character.
                                Case ChrW(&H90)
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&NL"

                                ' 0A and 0B each make the next character be written as hex, so 0A
                                ' followed by byte 05 becomes "&0A&05". ShowPreview reads that as
                                ' dictionary slot 5, and the same pair after 0B as slot 261.
                                Case Hex2Ascii("0A")
                                    Specials = Specials + 1
                                    LastValue = 1
                                    ReturnText = ReturnText + "&0A"

                                Case Hex2Ascii("0B")
                                    Specials = Specials + 1
                                    LastValue = 1
                                    ReturnText = ReturnText + "&0B"

                                ' Byte 0D becomes a plain space, so GetRealLength counts it as an
                                ' ordinary character and it is not restored as 0D.
                                Case Hex2Ascii("0D")
                                    ReturnText = ReturnText + " "

                                ' "*", "[" and "}" are the forms GetRealLength turns back into the
                                ' raw characters; "]" is written unchanged.
                                Case "ˆ"
                                    ReturnText = ReturnText + "*"

                                Case "…"
                                    ReturnText = ReturnText + "&'e"

                                Case "Ž"
                                    ReturnText = ReturnText + "&'l"

                                Case "]"
                                    ReturnText = ReturnText + "]"
                                Case "\"
                                    ReturnText = ReturnText + "["

                                ' The apostrophe, period, exclamation and "_]" codes are
                                ' two-character forms whose second character ShowPreview and
                                ' GetRealLength match by name rather than as hex.
                                Case Hex2Ascii("8A")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&'v"

                                Case Hex2Ascii("8B")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&'d"

                                Case Hex2Ascii("8C")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&'t"

                                Case Hex2Ascii("8D")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&_]"

                                Case Hex2Ascii("92")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&.]"

                                Case Hex2Ascii("93")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&'m"

                                Case Hex2Ascii("94")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&'r"

                                Case Hex2Ascii("5F")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&'s"

                                Case Hex2Ascii("1F")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&!]"

                                Case Hex2Ascii("1E")
                                    ReturnText = ReturnText + "}"

                                Case Hex2Ascii("1B")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&!!"

                                Case Hex2Ascii("1C")
                                    Specials = Specials + 1
                                    ReturnText = ReturnText + "&.."

                                Case Else
                                    ReturnText = ReturnText + TheArray(I)
                            End Select
                    End Select

            End Select

        Next I

        TheTextbox.Text = ReturnText
    End Sub

    ''' <summary>
    ''' Builds the preview in two passes and then lays it out. The first pass turns the editor's
    ''' &amp;-codes back into characters and expands dictionary references. The second maps those
    ''' characters to readable text. The result is wrapped into five rows for RenderText, and the
    ''' unwrapped text goes to previewbox.
    ''' </summary>
    Sub ShowPreview(ByVal sourceRTB As ScriptRTB, ByVal previewbox As TextBox)

        ' Nothing happens while the Dictionary form is hidden or while the JPreCheck box is
        ' checked; in the second case JapCheckCheck fills the preview instead.
        If Dictionary.Visible = False Then
            Exit Sub
        End If

        If Script.JPreCheck.Checked = True Then
            Exit Sub
        End If
        Dim TempText As String = ""
        Dim AsciiText As String
        Dim tempbyte, curvalue As String
        Dim TheArray(), sreal As String
        Dim items As Integer
        Dim Special As Boolean
        Dim curchar1, curchar, sa, sh As String
        Dim sc, sd, se As String
        Dim EntryIndex As Long
        Dim c As Integer
        Dim Period As Boolean
        Dim Exclamation As Boolean
        Dim parentheses As Boolean
        Dim SearchByte As Integer

        SearchByte = 0
        AsciiText = ""
        curchar1 = ""
        curvalue = ""
        Special = False

        EntryIndex = 0
        sreal = sourceRTB.Text

        ' SearchByte is a small state machine: "&" sets it to 2, the next character is the first
        ' half of a code, the one after that is the second half, and at 0 characters are copied as
        ' text. Because "&" always starts a code, the editor text cannot carry a literal "&".
        For c = 1 To Len(sreal)
            TempText = Mid(sreal, c, 1)

            Select Case TempText
                Case "&"
                    SearchByte = 2
                Case Else
                    ' First half of a code. N, the apostrophe and the three flag characters only
                    ' prepare for the second half; any other character is kept in curchar1 as the
                    ' first hex digit.
                    If SearchByte = 2 Then
                        Select Case TempText
                            Case "N"

                            Case "'"
                            Case "."
                                Period = True
                            Case "!"
                                Exclamation = True
                            Case "_"
                                parentheses = True

                            Case Else
                                curchar1 = TempText
                        End Select
                        SearchByte = SearchByte - 1
                    Else
                        ' Second half of a code. The named letters are checked before the hex
                        ' case, so a second digit written as lowercase d or e gives "'d" or "'e"
                        ' instead of a hex byte; uppercase hex digits reach Case Else.
                        If SearchByte = 1 Then
                            Select Case TempText
                                Case "L"
                                    AsciiText = AsciiText + Hex2Ascii("90")
                                Case "v"
                                    AsciiText = AsciiText + "'v"
                                Case "d"
                                    AsciiText = AsciiText + "'d"
                                Case "t"
                                    AsciiText = AsciiText + "'t"
                                Case "l"
                                    AsciiText = AsciiText + "'l"
                                Case "e"
                                    AsciiText = AsciiText + "'e"
                                Case "m"
                                    AsciiText = AsciiText + "'m"
                                Case "r"
                                    AsciiText = AsciiText + "'r"
                                Case "s"
                                    AsciiText = AsciiText + "'s"
                                ' "&.." and "&!!" produce doubled punctuation. "]" closes
                                ' whichever of the period, exclamation or "_" flags the first half
                                ' set, so "&.]" gives a period followed by a quote mark.
                                Case "."
                                    AsciiText = AsciiText + ".."
                                    Period = False
                                Case "!"
                                    AsciiText = AsciiText + "!!"
                                    Exclamation = False
                                Case "]"
                                    If Period = True Then
                                        AsciiText = AsciiText + "."""
                                    End If
                                    If Exclamation = True Then
                                        AsciiText = AsciiText + "!"""
                                    End If
                                    If parentheses = True Then
                                        AsciiText = AsciiText + ".."""
                                    End If
                                    Period = False
                                    Exclamation = False
                                    parentheses = False
                                Case Else
                                    curchar = TempText
                                    curchar1 = curchar1 + curchar
                                    ' A preceding &0A or &0B sets Special, which marks this pair
                                    ' as the entry number; the bank code itself adds nothing to
                                    ' the text.
                                    If Special = True Then
                                        Special = False
                                        EntryIndex = EntryIndex + Hex2Dec(curchar1)
                                        ' EntryIndex ends up as the dictionary index. &0A&xx
                                        ' selects entry xx and &0B&xx selects entry 256 plus xx,
                                        ' so &0B&05 reads BigArray(261). The two banks together
                                        ' cover BigArray's 512 slots.
                                        AsciiText = AsciiText + BigArray(EntryIndex)
                                    Else
                                        If curchar1 = "0A" Then
                                            Special = True
                                            EntryIndex = 0
                                        Else
                                            If curchar1 = "0B" Then
                                                Special = True
                                                EntryIndex = 256
                                            Else
                                                ' Any other complete pair becomes the single
                                                ' character it names, so "&41" adds "A".
                                                If Len(curchar1) = 2 Then
                                                    AsciiText = AsciiText + Hex2Ascii(curchar1)
                                                End If
                                            End If
                                        End If
                                    End If
                            End Select

                            SearchByte = SearchByte - 1
                        Else
                            If SearchByte = 0 Then
                                AsciiText = AsciiText + TempText
                            End If
                        End If
                    End If

            End Select
        Next c

        tempbyte = ""

        ' Second pass: each decoded character maps to display text. The backslash and both bracket
        ' forms all show as a double quote, and byte 90 starts a new line.
        For c = 1 To Len(AsciiText)


            TempText = Mid(AsciiText, c, 1)

            Select Case TempText
                Case "\"
                    tempbyte = tempbyte + """"
                Case "["
                    tempbyte = tempbyte + """"
                Case "]"
                    tempbyte = tempbyte + """"
                Case "ˆ"
                    tempbyte = tempbyte + "*"
                Case Hex2Ascii("FF")
                    ' FF F2 xx is a pause. Its length byte is shown in decimal and both following
                    ' bytes are skipped. An FF not followed by F2 and a byte is dropped, and the
                    ' bytes after it are read as ordinary text.
                    If Mid(AsciiText, c + 1, 1) = Hex2Ascii("F2") And Len(AsciiText) > c + 1 Then
                        tempbyte = tempbyte + "[Pause." + CStr(Asc(Mid(AsciiText, c + 2, 1))) + "ms]"
                        c = c + 2
                    End If
                Case Hex2Ascii("90")
                    tempbyte = tempbyte + vbNewLine
                Case "…"
                    tempbyte = tempbyte + "'e"
                Case "Ž"
                    tempbyte = tempbyte + "'l"
                Case Hex2Ascii("8A")
                    tempbyte = tempbyte + "'v"
                Case Hex2Ascii("8B")
                    tempbyte = tempbyte + "'d"
                Case Hex2Ascii("8C")
                    tempbyte = tempbyte + "'t"
                Case Hex2Ascii("8D")
                    tempbyte = tempbyte + ".."""
                Case Hex2Ascii("92")
                    tempbyte = tempbyte + "."""
                Case Hex2Ascii("93")
                    tempbyte = tempbyte + "'m"
                Case Hex2Ascii("94")
                    Specials = Specials + 1
                    tempbyte = tempbyte + "'r"
                Case Hex2Ascii("5F")
                    tempbyte = tempbyte + "'s"
                Case Hex2Ascii("1F")
                    tempbyte = tempbyte + "!"""
                Case Hex2Ascii("1E")
                    tempbyte = tempbyte + "[cry]"
                Case Hex2Ascii("1B")
                    tempbyte = tempbyte + "!!"
                Case Hex2Ascii("1C")
                    tempbyte = tempbyte + ".."
                Case Else
                    tempbyte = tempbyte + TempText
            End Select

        Next c

        ' Split always returns at least one element, so items is 1 for text without line breaks,
        ' and every branch below can read TheArray(0).
        items = Split(tempbyte, vbNewLine).Length()
        TheArray = Split(tempbyte, vbNewLine)
        ' Rows are 27 characters. A longer line keeps its first 27 and passes the rest to the
        ' front of the next row, which then has its own line appended. A single 60-character line
        ' gives rows of 27, 27 and 6 characters.
        Select Case items
            Case 1
                sh = TheArray(0)
                ' Rows that receive nothing hold a single space rather than an empty string.
                sa = " "
                sc = " "
                sd = " "
                se = " "
                If Len(sh) > 27 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If

                If Len(sa) > 27 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                If Len(sc) > 27 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If
                If Len(sd) > 27 Then
                    se = Mid(sd, 28)
                    sd = Mid(sd, 1, 27)
                End If
            Case 2
                sh = TheArray(0)
                sa = ""
                sc = " "
                sd = " "
                se = " "
                If Len(sh) > 27 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If
                sa = sa + TheArray(1)
                If Len(sa) > 27 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                If Len(sc) > 27 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If

            Case 3
                sh = TheArray(0)
                sa = ""
                sc = ""
                sd = " "
                se = " "
                If Len(sh) > 27 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If
                sa = sa + TheArray(1)
                If Len(sa) > 27 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                sc = sc + TheArray(2)
                If Len(sc) > 27 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If
                If Len(sd) > 27 Then
                    se = Mid(sd, 28)
                    sd = Mid(sd, 1, 27)
                End If

            Case 4
                sh = TheArray(0)
                sa = ""
                sc = ""
                sd = ""
                se = " "
                If Len(sh) > 27 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If
                sa = sa + TheArray(1)
                If Len(sa) > 27 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                sc = sc + TheArray(2)
                If Len(sc) > 27 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If
                sd = sd + TheArray(3)
                If Len(sd) > 27 Then
                    se = Mid(sd, 28)
                    sd = Mid(sd, 1, 27)
                End If


            ' From five lines on only the first five are used. The fifth row shows "Too long!" if
            ' it passes 27 characters, and a sixth line is not drawn.
            Case Else
                sh = TheArray(0)
                sa = ""
                sc = ""
                sd = ""
                se = ""
                If Len(sh) > 27 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If
                sa = sa + TheArray(1)
                If Len(sa) > 27 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                sc = sc + TheArray(2)
                If Len(sc) > 27 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If
                sd = sd + TheArray(3)
                If Len(sd) > 27 Then
                    se = Mid(sd, 28)
                    sd = Mid(sd, 1, 27)
                End If
                se = se + TheArray(4)
                If Len(se) > 27 Then
                    se = "Too long!"
                End If

        End Select
        ' RenderText draws the five wrapped rows, while previewbox receives the full converted
        ' text with its line breaks.
        RenderText(Script, sh, sa, sc, sd, se, Script.Render)
        previewbox.Text = tempbyte
    End Sub

    ''' <summary>
    ''' Converts the editor text back to raw characters under the same &amp;-code rules ShowPreview
    ''' reads, and keeps only the resulting count. For example "Hi&amp;NL&amp;0A&amp;05" becomes H,
    ''' i, U+0090, byte 0A and byte 05, a length of 5.
    ''' </summary>
    Sub GetRealLength()
        Dim LastValue As Integer
        Dim TempText As String
        Dim AsciiText As String
        Dim BlockIndexLenCheck As Integer
        Dim disp As String
        Dim lastvaluemanip As String
        Dim ExclamationL As Boolean
        Dim ParenthesesL As Boolean
        Dim PeriodL As Boolean
        Dim c As Integer

        ' BlockIndex must be at least 1 here, since the block is read at BlockIndex - 1.
        BlockIndexLenCheck = Len(ScriptBlocks(BlockIndex - 1))
        LastValue = 0
        disp = ""
        lastvaluemanip = ""
        AsciiText = ""
        For c = 1 To Len(Script.ScriptRTB.Text)
            TempText = Mid(Script.ScriptRTB.Text, c, 1)

            ' "*", "[" and "}" are converted even right after "&". In that position they do not
            ' advance the code state, so the next character is still read as part of the code.
            Select Case TempText
                Case "&"
                    LastValue = 2
                Case "*"
                    disp = disp & "ˆ"
                Case "["
                    disp = disp & "\"
                Case "}"
                    disp = disp & Hex2Ascii("1E")
                Case Else
                    ' LastValue 2 takes the first half of a code and 1 the second, as SearchByte
                    ' does in ShowPreview; at 0 the character is copied unchanged.
                    If LastValue <> 0 Then
                        Select Case LastValue
                            Case 2
                                Select Case TempText
                                    'Special Char Codes
                                    Case "N"
                                    Case "'"
                                    Case "."
                                        PeriodL = True
                                    Case "!"
                                        ExclamationL = True
                                    Case "_"
                                        ParenthesesL = True

                                    Case Else
                                        lastvaluemanip = TempText
                                End Select
                            Case Else
                                Select Case TempText 'Typed character
                                    Case "L"
                                        disp = disp & ChrW(&H90)
                                    Case "v"
                                        disp = disp & Hex2Ascii("8A")
                                    Case "d"
                                        disp = disp & Hex2Ascii("8B")
                                    Case "t"
                                        disp = disp & Hex2Ascii("8C")
                                    Case "l"
                                        ' The codes l and e become bytes 8E and 8F here. v, d, t,
                                        ' m, r and s become the same bytes SpecialDisplay turns
                                        ' into those codes.
                                        disp = disp & Hex2Ascii("8E")
                                    Case "e"
                                        disp = disp & Hex2Ascii("8F")
                                    Case "m"
                                        disp = disp & Hex2Ascii("93")
                                    Case "r"
                                        disp = disp & Hex2Ascii("94")
                                    Case "s"
                                        disp = disp & Hex2Ascii("5F")
                                    Case "."
                                        disp = disp & Hex2Ascii("1C")
                                        PeriodL = False
                                    Case "!"
                                        disp = disp & Hex2Ascii("1B")
                                        ExclamationL = False
                                    Case "]"
                                        If PeriodL = True Then
                                            disp = disp & Hex2Ascii("92")
                                        End If
                                        If ExclamationL = True Then
                                            disp = disp & Hex2Ascii("1F")
                                        End If
                                        If ParenthesesL = True Then
                                            disp = disp & Hex2Ascii("8D")
                                        End If
                                        PeriodL = False
                                        ExclamationL = False
                                        ParenthesesL = False
                                    ' Any other second character completes a hex pair with the
                                    ' first digit held in lastvaluemanip, and the pair adds one
                                    ' raw character.
                                    Case Else
                                        lastvaluemanip = lastvaluemanip + TempText
                                        disp = disp + Hex2Ascii(lastvaluemanip)
                                End Select
                        End Select
                        LastValue = LastValue - 1
                    Else
                        disp = disp + TempText
                    End If
            End Select

        Next

        ' Only the length is kept and disp is discarded, so callers read the result from
        ' CurrentBlockLen.
        CurrentBlockLen = Len(disp)

    End Sub

    ''' <summary>
    ''' Builds the JPreCheck preview from the raw current block rather than from the markup. On
    ''' every call it loads a table of hex keys and text from lm3jk.tbl in the startup folder, looks
    ''' up each one- or two-character sequence, and writes the joined text to Script.PreBox.
    ''' </summary>
    Sub JapCheckCheck()
        Dim c As Integer
        Dim SLen As Integer
        Dim currentblock As String
        Dim DTEVals(), DTEReals() As String
        Dim TheBlock As String
        Dim TempText As String
        Dim counter As Integer
        Dim counter2 As Integer
        Dim disp As String

        If Script.JPreCheck.Checked = False Then
            Exit Sub
        End If
        Dim TablePath As String = Application.StartupPath + "\lm3jk.tbl"
        Dim objReader As StreamReader
        objReader = New StreamReader(TablePath)
        Dim sLine As String
        Dim KeyAndText() As String
        Dim firsttwo, secondtwo As String


        sLine = objReader.ReadLine()
        ' Entries are stored at the decimal value of their key, so only keys from 0 to 8B1 fit the
        ' 2226 slots. A later line with the same key overwrites the earlier one.
        ReDim DTEReals(2225)
        ReDim DTEVals(2225)
        ReDim KeyAndText(1)

        Do Until sLine Is Nothing

            sLine = sLine.Trim
            ' Each line is read as KEY=text. Text after a second "=" is dropped, because only the
            ' first two parts of the split are used.
            KeyAndText = Split(sLine, "=", -1)

            ' DTEReals keeps the key as written, and the lookup below compares it with Ascii2Hex
            ' output, which is uppercase with two digits per character. A key written as 8a or 041
            ' therefore never matches, even though it is stored at the same index.
            DTEReals(Hex2Dec(KeyAndText(0))) = KeyAndText(0)
            DTEVals(Hex2Dec(KeyAndText(0))) = KeyAndText(1)

            sLine = objReader.ReadLine
        Loop
        objReader.Close()

        currentblock = ScriptBlocks(BlockIndex - 1)
        TempText = ""
        TheBlock = ""
        secondtwo = ""
        firsttwo = ""
        disp = ""
        SLen = Len(ScriptBlocks(BlockIndex - 1))
        counter2 = 0
        For c = 1 To SLen
            TempText = Mid(currentblock, c, 1)
            ' At the last character Mid returns one character for both reads, so both lookups then
            ' use the same hex.
            TheBlock = Mid(currentblock, c, 2)
            firsttwo = Ascii2Hex(TempText)
            secondtwo = Ascii2Hex(TheBlock)


            ' The first table index whose key equals either the one-character hex or the
            ' two-character hex wins; a two-character match uses up the next byte too. Setting
            ' counter to the last index ends the loop after this pass. A character with no entry
            ' adds nothing.
            For counter = 0 To 2225
                If firsttwo = DTEReals(counter) Then
                    disp = disp + DTEVals(counter)
                    counter = 2225
                Else
                    If secondtwo = DTEReals(counter) Then
                        disp = disp + DTEVals(counter)
                        c = c + 1
                        counter = 2225
                    End If
                End If
            Next counter

        Next c

        Script.PreBox.Text = disp
    End Sub

    ''' <summary>
    ''' Searches BigArrayMod entries from SearchStartIndex through 511, case-sensitively. It selects
    ''' the first entry containing SearchString at or after NextPos. StartNew resets NextPos to 1.
    ''' On a hit NextPos is left just past the start of the match, so that a call with StartNew
    ''' False finds the next one. Each later entry the loop moves on to is searched from its start.
    ''' An empty SearchString matches the first non-empty entry.
    ''' </summary>
    Sub SearchDictionary(ByVal SearchStartIndex As Integer, ByVal SearchString As String, ByVal StartNew As Boolean)

        Dim c, MatchPos As Integer
        Dim EntryText As String

        If StartNew = True Then
            NextPos = 1
        End If

        ' A SearchStartIndex above 511 skips the loop and goes straight to the not-found message.
        For c = SearchStartIndex To 511
            EntryText = BigArrayMod(c)
            MatchPos = InStr(NextPos, EntryText, SearchString)
            If MatchPos > 0 Then
                NextPos = MatchPos + 1
                ' Selecting the entry in Dictionary.DictList is the only way a match is reported.
                Dictionary.DictList.SelectedIndex = c
                Exit Sub
            End If
            NextPos = 1
        Next c

        MsgBox("No Match Found.", MsgBoxStyle.Information, "Not Found")
    End Sub

    ''' <summary>
    ''' Draws up to five rows with the bitmap font through Script.loadnewImage. The font sheet is
    ''' loaded from Data/font.png, relative to the working directory rather than the startup folder,
    ''' on every call.
    ''' </summary>
    Sub RenderText(ByVal theform As Form, ByVal string1 As String, ByVal string2 As String, ByVal string3 As String, ByVal string4 As String, ByVal string5 As String, ByVal thepicturebox As PictureBox)
        Dim myFont As cGraphicFont
        Dim rBitmap As Bitmap
        If File.Exists("Data/font.png") Then
            Try
                rBitmap = New Bitmap("Data/font.png")
            Catch
                MsgBox("Not a valid bitmap")
                Exit Sub
            End Try
        Else
            MsgBox("Font file not found", MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End If

        ' An empty first row means there is nothing to draw, so the bitmap is released and
        ' loadnewImage is not called.
        If string1 = "" Then
            rBitmap.Dispose()
            Exit Sub
        End If


        ' Load the font
        myFont = New cGraphicFont(rBitmap, Color.Black)
        myFont.LetterSpacing = 5
        myFont.CellsAcross = 16
        myFont.CellsDown = 16
        myFont.Offset = 0
        myFont.Shadow = False
        myFont.ShadowOffset = 0
        myFont.SpaceSize = 4
        myFont.LeftPadding = 5
        myFont.RightPadding = 5
        myFont.Background = If(Dictionary.CheckBox1.Checked, Color.White, Color.Transparent)
        myFont.FirstLetter = " "c
        myFont.RenderSize = 1

        'Put the lines on graphic form
        Script.loadnewImage(myFont.getString(string1), myFont.getString(string2), myFont.getString(string3), myFont.getString(string4), myFont.getString(string5))

        'Dispose of the font object
        myFont.Dispose()
        ' The font is built on rBitmap, so the bitmap is disposed only after the rows are drawn
        ' and the font is released.
        rBitmap.Dispose()

    End Sub

    ''' <summary>
    ''' Decodes the markup exactly as ShowPreview does, but the second pass is stricter and the
    ''' routine only draws, writing nothing to a text box. Besides the mapped codes it keeps
    ''' letters, digits, the space and ! . , ' ?, and drops every other character.
    ''' </summary>
    Sub showpre(ByVal sourceRTB As ScriptRTB)

        If Dictionary.Visible = False Then
            Exit Sub
        End If

        If Script.JPreCheck.Checked = True Then
            Exit Sub
        End If
        Dim TempText As String = ""
        Dim AsciiText As String
        Dim tempbyte, curvalue As String
        Dim TheArray(), sreal As String
        Dim items As Integer
        Dim Special As Boolean
        Dim curchar1, curchar, sa, sh As String
        Dim sc, sd, se As String
        Dim EntryIndex As Long
        Dim c As Integer
        Dim Period As Boolean
        Dim Exclamation As Boolean
        Dim parentheses As Boolean
        Dim SearchByte As Integer

        SearchByte = 0
        AsciiText = ""
        curchar1 = ""
        curvalue = ""
        Special = False

        EntryIndex = 0
        sreal = sourceRTB.Text

        For c = 1 To Len(sreal)
            TempText = Mid(sreal, c, 1)

            Select Case TempText
                Case "&"
                    SearchByte = 2
                Case Else
                    If SearchByte = 2 Then
                        Select Case TempText
                            Case "N"

                            Case "'"
                            Case "."
                                Period = True
                            Case "!"
                                Exclamation = True
                            Case "_"
                                parentheses = True

                            Case Else
                                curchar1 = TempText
                        End Select
                        SearchByte = SearchByte - 1
                    Else
                        If SearchByte = 1 Then
                            Select Case TempText
                                Case "L"
                                    AsciiText = AsciiText + Hex2Ascii("90")
                                Case "v"
                                    AsciiText = AsciiText + "'v"
                                Case "d"
                                    AsciiText = AsciiText + "'d"
                                Case "t"
                                    AsciiText = AsciiText + "'t"
                                Case "l"
                                    AsciiText = AsciiText + "'l"
                                Case "e"
                                    AsciiText = AsciiText + "'e"
                                Case "m"
                                    AsciiText = AsciiText + "'m"
                                Case "r"
                                    AsciiText = AsciiText + "'r"
                                Case "s"
                                    AsciiText = AsciiText + "'s"
                                Case "."
                                    AsciiText = AsciiText + ".."
                                    Period = False
                                Case "!"
                                    AsciiText = AsciiText + "!!"
                                    Exclamation = False
                                Case "]"
                                    If Period = True Then
                                        AsciiText = AsciiText + "."""
                                    End If
                                    If Exclamation = True Then
                                        AsciiText = AsciiText + "!"""
                                    End If
                                    If parentheses = True Then
                                        AsciiText = AsciiText + ".."""
                                    End If
                                    Period = False
                                    Exclamation = False
                                    parentheses = False
                                Case Else
                                    curchar = TempText
                                    curchar1 = curchar1 + curchar
                                    If Special = True Then
                                        Special = False
                                        EntryIndex = EntryIndex + Hex2Dec(curchar1)
                                        AsciiText = AsciiText + BigArray(EntryIndex)
                                    Else
                                        If curchar1 = "0A" Then
                                            Special = True
                                            EntryIndex = 0
                                        Else
                                            If curchar1 = "0B" Then
                                                Special = True
                                                EntryIndex = 256
                                            Else
                                                If Len(curchar1) = 2 Then
                                                    AsciiText = AsciiText + Hex2Ascii(curchar1)
                                                End If
                                            End If
                                        End If
                                    End If
                            End Select

                            SearchByte = SearchByte - 1
                        Else
                            If SearchByte = 0 Then
                                AsciiText = AsciiText + TempText
                            End If
                        End If
                    End If

            End Select
        Next c

        tempbyte = ""

        For c = 1 To Len(AsciiText)


            TempText = Mid(AsciiText, c, 1)

            Select Case TempText
                Case "\"
                    tempbyte = tempbyte + """"
                Case "["
                    tempbyte = tempbyte + """"
                Case "]"
                    tempbyte = tempbyte + """"
                Case """"
                    tempbyte = tempbyte + """"
                Case "*"
                    tempbyte = tempbyte + "*"
                ' FF F2 and the byte after it are skipped without any pause text, and an FF not
                ' followed by F2 is dropped on its own.
                Case Hex2Ascii("FF")
                    If Mid(AsciiText, c + 1, 1) = Hex2Ascii("F2") Then
                        tempbyte = tempbyte + ""
                        c = c + 2
                    End If
                Case Hex2Ascii("90")
                    tempbyte = tempbyte + vbNewLine
                Case Hex2Ascii("8D")
                    tempbyte = tempbyte + ".."""
                Case Hex2Ascii("92")
                    tempbyte = tempbyte + "."""
                ' Bytes 10 through 18 become # $ % & { | ^ _ and a backquote, the same set
                ' SpecialDisplay writes as &10 to &18.
                Case Hex2Ascii("10")
                    tempbyte = tempbyte + "#"
                Case Hex2Ascii("11")
                    tempbyte = tempbyte + "$"
                Case Hex2Ascii("12")
                    tempbyte = tempbyte + "%"
                Case Hex2Ascii("13")
                    tempbyte = tempbyte + "&"
                Case Hex2Ascii("14")
                    tempbyte = tempbyte + "{"
                Case Hex2Ascii("15")
                    tempbyte = tempbyte + "|"
                Case Hex2Ascii("16")
                    tempbyte = tempbyte + "^"
                Case Hex2Ascii("17")
                    tempbyte = tempbyte + "_"
                Case Hex2Ascii("18")
                    tempbyte = tempbyte + "`"
                Case Hex2Ascii("1F")
                    tempbyte = tempbyte + "!"""
                Case "}"
                    tempbyte = tempbyte + "}"

                Case Hex2Ascii("1B")
                    tempbyte = tempbyte + "!!"
                Case Hex2Ascii("1C")
                    tempbyte = tempbyte + ".."

                Case Else
                    ' Characters not matched above pass through only if they fall in these ranges
                    ' or are one of the listed punctuation marks, so bytes such as 8A, 93 or 5F
                    ' are dropped here.
                    If TempText >= "A" And TempText <= "Z" Then
                        tempbyte = tempbyte + TempText
                    Else
                        If TempText >= "a" And TempText <= "z" Then
                            tempbyte = tempbyte + TempText
                        Else
                            If TempText >= "0" And TempText <= "9" Then
                                tempbyte = tempbyte + TempText
                            Else

                                If TempText = " " Then
                                    tempbyte = tempbyte + TempText
                                Else
                                    If TempText = "!" Then
                                        tempbyte = tempbyte + TempText
                                    Else
                                        If TempText = "." Then
                                            tempbyte = tempbyte + TempText
                                        Else

                                            If TempText = "," Then
                                                tempbyte = tempbyte + TempText
                                            Else

                                                If TempText = "'" Then
                                                    tempbyte = tempbyte + TempText
                                                Else

                                                    If TempText = "?" Then
                                                        tempbyte = tempbyte + TempText
                                                    Else

                                                        tempbyte = tempbyte + ""
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
            End Select

        Next c

        ' Wrapping follows ShowPreview, except that a row is split only when it passes 28
        ' characters while the cut still keeps 27. A row of exactly 28 stays whole, and a
        ' 29-character line gives rows of 27 and 2.
        items = Split(tempbyte, vbNewLine).Length()
        TheArray = Split(tempbyte, vbNewLine)
        Select Case items
            Case 1
                sh = TheArray(0)
                sa = " "
                sc = " "
                sd = " "
                se = " "
                If Len(sh) > 28 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If

                If Len(sa) > 28 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                If Len(sc) > 28 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If
                If Len(sd) > 28 Then
                    se = Mid(sd, 28)
                    sd = Mid(sd, 1, 27)
                End If
            Case 2
                sh = TheArray(0)
                sa = ""
                sc = " "
                sd = " "
                se = " "
                If Len(sh) > 28 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If
                sa = sa + TheArray(1)
                If Len(sa) > 28 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                If Len(sc) > 28 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If

            Case 3
                sh = TheArray(0)
                sa = ""
                sc = ""
                sd = " "
                se = " "
                If Len(sh) > 28 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If
                sa = sa + TheArray(1)
                If Len(sa) > 28 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                sc = sc + TheArray(2)
                If Len(sc) > 28 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If
                If Len(sd) > 28 Then
                    se = Mid(sd, 28)
                    sd = Mid(sd, 1, 27)
                End If

            Case 4
                sh = TheArray(0)
                sa = ""
                sc = ""
                sd = ""
                se = " "
                If Len(sh) > 28 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If
                sa = sa + TheArray(1)
                If Len(sa) > 28 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                sc = sc + TheArray(2)
                If Len(sc) > 28 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If
                sd = sd + TheArray(3)
                If Len(sd) > 28 Then
                    se = Mid(sd, 28)
                    sd = Mid(sd, 1, 27)
                End If


            ' With five or more lines the first row still uses the 28-character test and the later
            ' rows use 27, as in ShowPreview.
            Case Else
                sh = TheArray(0)
                sa = ""
                sc = ""
                sd = ""
                se = ""
                If Len(sh) > 28 Then
                    sa = Mid(sh, 28)
                    sh = Mid(sh, 1, 27)
                End If
                sa = sa + TheArray(1)
                If Len(sa) > 27 Then
                    sc = Mid(sa, 28)
                    sa = Mid(sa, 1, 27)
                End If
                sc = sc + TheArray(2)
                If Len(sc) > 27 Then
                    sd = Mid(sc, 28)
                    sc = Mid(sc, 1, 27)
                End If
                sd = sd + TheArray(3)
                If Len(sd) > 27 Then
                    se = Mid(sd, 28)
                    sd = Mid(sd, 1, 27)
                End If
                se = se + TheArray(4)
                If Len(se) > 27 Then
                    se = "Too long!"
                End If

        End Select
        RenderText(Script, sh, sa, sc, sd, se, Script.Render)

    End Sub

End Module
