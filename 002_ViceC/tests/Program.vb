''' <summary>
''' What the tests shared with ViceQuatelor need to know of ViceC: where LoadROM reads the
''' signature, its registry key, where it keeps its lists and reads its font, and the variable holding the
''' ROM path.
''' </summary>
Module Program
    Public Const SignatureAt As Integer = &H20004
    Public Const KeyName As String = "SOFTWARE\GalbeFen\Scrip"
    Public ReadOnly ListFolder As String = "Data"
    Public Const FontFile As String = "Data/font.png"

    Public Property RomPath As String
        Get
            Return theROM
        End Get
        Set(ByVal value As String)
            theROM = value
        End Set
    End Property
End Module
