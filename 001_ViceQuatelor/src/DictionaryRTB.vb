''' <summary>
''' The Dictionary window's text box. Compiled into both programs.
''' </summary>
Public Class DictionaryRTB
    Inherits RichTextBox

    Public Property CaseSensitive As Boolean
End Class
