''' <summary>
''' The Script window's text box, which ShowPreview, showpre and GetRealLength read. Compiled into
''' both programs.
''' </summary>
Public Class ScriptRTB
    Inherits RichTextBox
End Class
