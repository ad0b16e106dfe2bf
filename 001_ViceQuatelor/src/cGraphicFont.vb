' Renders text to a bitmap from a font sheet laid out as a grid of glyph cells. getString turns
' each character into a cell index, getCell cuts that cell out, and copyRect uses returnTrim to
' crop blank side columns so letters take only their own width. The glyphs are joined with
' LetterSpacing, optionally tinted with Foreground and shadowed, then padded, scaled by RenderSize
' and drawn over Background. CellsAcross, CellsDown and RenderSize must be set before getString,
' because the constructor leaves them at zero. Errors in the cutting and drawing steps go to On
' Error handlers, which leave Nothing as the result.
Imports System.Drawing
Public Class cGraphicFont : Implements IDisposable
    Private debug As Boolean
    ''' <summary>
    ''' The font sheet itself, stored without a copy and disposed by Dispose, so this class owns the
    ''' bitmap passed to the constructor.
    ''' </summary>
    Private grfFont As Bitmap
    ''' <summary>
    ''' Holds cell counts, not pixel sizes: Width is CellsAcross and Height is CellsDown.
    ''' </summary>
    Private grfCell As System.Drawing.SizeF
    ''' <summary>
    ''' Number of sampling steps per column in returnTrim; it stays zero until CellsDown is set.
    ''' </summary>
    Private ScanLines As Integer

    Public Sub Dispose() Implements IDisposable.Dispose
        grfFont.Dispose()
    End Sub
    ''' <summary>
    ''' Scans one column from each edge per pass, moving inward, until both sides reach a column
    ''' with ink or the middle is reached. It then writes a map of the columns and crops the cell to
    ''' the span from the first to the last inked column.
    ''' </summary>
    Private Function returnTrim(ByRef image As Bitmap, ByVal srcRect As RectangleF) As RectangleF
        Dim diff As Integer = 0
        ' Untyped array: True marks a scanned blank column and False an inked one. Columns the
        ' scan never reaches stay Nothing, which prints as x below.
        Dim uncolumn(srcRect.Width)
        Dim count As Integer
        Dim found As Boolean = False
        Dim backwardCount As Integer
        Dim backwardFound As Boolean = False
        Dim i As Integer = 0
        diff = 0
        ' On any error, control jumps to skip and returns returnRect unset, which is an empty
        ' rectangle.
        On Error GoTo skip
        Do
            Dim right As Integer = srcRect.Width - 1 - diff
            uncolumn(right) = True
            uncolumn(diff) = True

            ' With ScanLines equal to the cell height minus 1, the step is 1; an 8-pixel cell
            ' gives (8-1)/7.
            For count = 0 To srcRect.Height - 1 Step (srcRect.Height - 1) / ScanLines
                If Not found Then
                    i += 1
                    ' Only a fully transparent black pixel counts as background, so a transparent
                    ' pixel holding other colour values counts as ink.
                    If image.GetPixel(diff + srcRect.X, count + srcRect.Y).ToString <> "Color [A=0, R=0, G=0, B=0]" Then
                        uncolumn(diff) = False
                        found = True
                    End If

                End If
                If Not backwardFound Then
                    backwardCount += 1
                    If image.GetPixel(right + srcRect.X, count + srcRect.Y).ToString <> "Color [A=0, R=0, G=0, B=0]" Then
                        uncolumn(right) = False
                        backwardFound = True
                    End If
                End If
            Next

            diff += 1
        Loop While diff < (srcRect.Width - 1) / 2 And Not (found And backwardFound)
        If debug Then Console.WriteLine("Forward Quick Scan: " & found & " Backward Quick Scan: " & backwardFound & ", (" & i & ", " & backwardCount & ")")
        Dim str As String = ""
        ' Only the first and last x set the crop, so marks between them don't change the result.
        For count = 0 To srcRect.Width - 1
            If uncolumn(count) Then
                str &= "."
            Else
                str &= "x"
            End If
        Next
        ' InStr and InStrRev are 1-based, so "..xxxx.." gives 2 and 6, a rect starting at
        ' srcRect.X + 2 with width 4.
        Dim trimLen As Point = New Point(InStr(str, "x") - 1, InStrRev(str, "x"))
        ' When the map has no x, the rect is SpaceSize wide at the cell's left edge, which gives
        ' blank glyphs a width.
        If trimLen.Y = 0 Then trimLen.X = 0 : trimLen.Y = SpaceSize ' Handles spaces
        Dim returnRect As New RectangleF(trimLen.X + srcRect.X, srcRect.Y, trimLen.Y - trimLen.X, srcRect.Height)
        If debug Then Console.WriteLine("")
        If debug Then Console.WriteLine("Trim results " & str)

skip:

        Return returnRect

    End Function
    Private Function copyRect(ByVal src As Bitmap, ByVal sentRect As RectangleF) As Bitmap
        Dim g As Graphics
        g = Graphics.FromImage(src)
        Dim srcRect As RectangleF = returnTrim(src, sentRect)
        Dim bmp As Bitmap
        Dim bg As Graphics
        On Error GoTo skip
        ' A zero width or height from returnTrim makes this throw, so copyRect returns Nothing.
        bmp = New Bitmap(srcRect.Width, srcRect.Height, Imaging.PixelFormat.Format32bppPArgb)
        bg = Graphics.FromImage(bmp)
        bg.DrawImage(src, New RectangleF(0, 0, srcRect.Width, srcRect.Height), srcRect, GraphicsUnit.Pixel)
        ' The clone is returned so that bmp can be disposed here.
        copyRect = bmp.Clone
        g.Dispose()
        bmp.Dispose()
        bg.Dispose()
skip:
    End Function

    ''' <summary>
    ''' The colour is the text's: each letter is recoloured with it.
    ''' </summary>
    Public Sub New(ByVal FontImage As Bitmap, ByVal TextColor As Color)
        grfFont = FontImage
        Foreground = TextColor
        Recolor = True
    End Sub

    ''' <summary>
    ''' Number of cell columns in the sheet, not a pixel width.
    ''' </summary>
    Public Property CellsAcross() As Integer
        Get
            CellsAcross = grfCell.Width
        End Get
        Set(ByVal value As Integer)
            grfCell.Width = value
        End Set
    End Property
    ''' <summary>
    ''' Also sets ScanLines so that returnTrim samples every row of a cell.
    ''' </summary>
    Public Property CellsDown() As Integer
        Get
            CellsDown = grfCell.Height
        End Get
        Set(ByVal value As Integer)
            grfCell.Height = value
            ScanLines = grfFont.Height \ value - 1
        End Set
    End Property
    Public Function getCell(ByVal cellNumber As Integer) As Bitmap
        ' Pixel size of one cell. Cells are numbered row by row from the top left.
        Dim cellSize As SizeF = New SizeF(grfFont.Width / grfCell.Width, grfFont.Height / grfCell.Height)
        ' With 16 cells across, cell 35 is row 2, column 3; with 8-pixel cells its rect starts at
        ' (24, 16).
        Dim cellY = Int(cellNumber / grfCell.Width)
        Dim cellX = cellNumber - (cellY * grfCell.Width)
        Dim sentRect As RectangleF = New RectangleF(cellX * cellSize.Width, cellY * cellSize.Height, cellSize.Width, cellSize.Height)
        If debug Then Console.WriteLine("Cell at X: " & cellX & " Y: " & cellY & "(" & sentRect.X & "," & sentRect.Y & ")")
        On Error GoTo skip
        getCell = copyRect(grfFont, sentRect)
skip:

    End Function

    Private Function getChar(ByVal letter As Char) As Bitmap
        ' With FirstLetter " " (code 32) and Offset 0, "A" (code 65) maps to cell 33.
        getChar = getCell(Offset + Asc(letter) - Asc(FirstLetter))
    End Function
    Private Function colorImage(ByVal bmp As Bitmap, ByVal recolor As Color) As Bitmap
        Dim ia As New System.Drawing.Imaging.ImageAttributes
        Dim rect As New Rectangle(0, 0, bmp.Width, bmp.Height)
        Dim retval As New System.Drawing.Bitmap(bmp.Width, bmp.Height, Imaging.PixelFormat.Format32bppPArgb)
        Dim g As Graphics = Graphics.FromImage(retval)

        Dim cm As System.Drawing.Imaging.ColorMatrix
        ' The alpha column sums all four source channels, so the glyph shape survives; the last
        ' row sets the new colour, each channel as a fraction of 255.
        cm = New System.Drawing.Imaging.ColorMatrix(New Single()() _
         {New Single() {0, 0, 0, 1, 0}, _
          New Single() {0, 0, 0, 1, 0}, _
          New Single() {0, 0, 0, 1, 0}, _
          New Single() {0, 0, 0, 1, 0}, _
          New Single() {recolor.R / 255.0F, recolor.G / 255.0F, recolor.B / 255.0F, 0, 1}})

        ' The alpha of recolor is not used. A transparent black pixel stays at alpha 0, while
        ' opaque white sums to 4 and is clamped to fully opaque.
        ia.SetColorMatrix(cm)

        g.DrawImage(bmp, rect, 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, ia)
        g.Dispose()
        ia.Dispose()
        Return retval
    End Function
    Public Function getString(ByVal fntText As String) As Bitmap
        ' Filled from index 1 to match Mid, so bmp(0) stays unused.
        Dim bmp(Len(fntText)) As Bitmap
        Dim width As Integer = 0
        Dim height As Integer = 0
        Dim i As Integer = 0
        For i = 1 To Len(fntText)
            bmp(i) = getChar(Mid(fntText, i, 1))
            ' getCell returns Nothing on its own errors; reading Width on Nothing then throws and
            ' jumps to skip.
            On Error GoTo skip
            ' LetterSpacing goes only between letters: widths 5, 3 and 4 with spacing 1 give 14.
            ' The height comes from the last letter alone.
            If i <> Len(fntText) Then
                width += bmp(i).Width + LetterSpacing
            Else
                width += bmp(i).Width
                height = bmp(i).Height
            End If
        Next i
        On Error GoTo skip
        ' An empty string leaves width and height at 0, the Bitmap constructor fails, and Nothing
        ' is returned.
        Dim render As New Bitmap(width, height, Imaging.PixelFormat.Format32bppPArgb)
        Dim gg As Graphics = Graphics.FromImage(render)
        Dim right As Integer = 0
        For i = 1 To Len(fntText)
            If Recolor Then
                Dim colored As Bitmap = colorImage(bmp(i), Foreground)
                gg.DrawImage(colored, New Point(right, 0))
                colored.Dispose()
            Else
                gg.DrawImage(bmp(i), New Point(right, 0))
            End If
            right += bmp(i).Width + LetterSpacing
            ' Each cropped glyph is disposed as soon as it has been drawn.
            bmp(i).Dispose()
        Next i
        gg.Dispose()

        If Shadow Then
            ' The shadow is a black silhouette of the whole line, drawn ShadowOffset right and
            ' down on a canvas grown by that amount, with the line drawn over it.
            Dim shadowChar = colorImage(render, Color.Black)
            Dim shadowDest As New Bitmap(render.Width + ShadowOffset, render.Height + ShadowOffset, Imaging.PixelFormat.Format32bppPArgb)
            Dim shadowGraphic As Graphics = Graphics.FromImage(shadowDest)
            shadowGraphic.DrawImage(shadowChar, New Point(ShadowOffset, ShadowOffset))
            shadowGraphic.DrawImage(render, New Point(0, 0))
            render.Dispose()
            render = shadowDest.Clone
            shadowChar.dispose()
            shadowDest.Dispose()
            shadowGraphic.Dispose()
        End If

        ' Padding is added before scaling: a 14-pixel line with pads of 2 and 2 at RenderSize 2 is
        ' 36 pixels wide. A RenderSize of 0 gives a zero size, so the result is Nothing.
        Dim result As New Bitmap(((render.Width + LeftPadding + RightPadding) * RenderSize), render.Height * RenderSize, Imaging.PixelFormat.Format32bppPArgb)
        Dim resultGraphics As Graphics = Graphics.FromImage(result)
        Dim backBrush As New SolidBrush(Background)
        resultGraphics.FillRectangle(backBrush, 0.0F, 0.0F, (render.Width + LeftPadding + RightPadding) * RenderSize, render.Height * RenderSize)
        resultGraphics.DrawImage(render, New RectangleF(LeftPadding * RenderSize, 0, render.Width * RenderSize, render.Height * RenderSize))
        backBrush.Dispose()
        resultGraphics.Dispose()
        render.Dispose()

        getString = result
skip:
    End Function

    ''' <summary>
    ''' Gap between letters in unscaled sheet pixels.
    ''' </summary>
    Public LetterSpacing As Integer
    ''' <summary>
    ''' Cell index of FirstLetter in the sheet.
    ''' </summary>
    Public Offset As Integer
    Public RenderSize As Single ' Renders String at the set size
    Public ShadowOffset As Integer
    Public Shadow As Boolean ' Draws shadow of image beneath
    Public Recolor As Boolean
    Public Foreground As Color
    Public Background As Color
    ''' <summary>
    ''' Width in unscaled pixels given to a cell whose trim map has no inked column.
    ''' </summary>
    Public SpaceSize As Integer
    Public LeftPadding As Integer
    Public RightPadding As Integer
    Public FirstLetter As Char
End Class
