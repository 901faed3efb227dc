Namespace Edit.Enums
''' <summary>Images used by the graphic editor</summary>
Public Enum Images
    ''' <summary>Base image</summary>
    Base = 0
    ''' <summary>Moving image</summary>
    Move = 1
    ''' <summary>Background image</summary>
    BackGround = 2
    ''' <summary>Editor image</summary>
    EditorImage = 3
End Enum
End Namespace
