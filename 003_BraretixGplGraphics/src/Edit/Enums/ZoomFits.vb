Namespace Edit.Enums
''' <summary>Zoom type method</summary>
<Flags()>
Public Enum ZoomFits
    ''' <summary>In width zoom mode</summary>
    Width = 1
    ''' <summary>In height zoom mode</summary>
    Height = 2
    ''' <summary>In width and height zoom mode</summary>
    Both = 3
    ''' <summary>Centre the window in screen</summary>
    CenterScreen = 4
End Enum
End Namespace
