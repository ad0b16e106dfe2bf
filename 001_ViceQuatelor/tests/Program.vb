''' <summary>
''' What the tests shared with ViceC need to know of ViceQuatelor: where LoadROM reads the
''' signature, its registry key, where it keeps its lists and reads its font, and the variable holding the
''' ROM path.
''' </summary>
Module Program
    Public Const SignatureAt As Integer = &H200918
    Public Const KeyName As String = "SOFTWARE\GalbeFen\LinarkCastle"
    Public ReadOnly ListFolder As String = Application.StartupPath
    Public Const FontFile As String = "font.png"

    Public Property RomPath As String
        Get
            Return LittleMasterROM
        End Get
        Set(ByVal value As String)
            LittleMasterROM = value
        End Set
    End Property
End Module
