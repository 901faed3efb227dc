Namespace Documents.Views
''' <summary>
''' Represent the fit of a window in a Rectangle
''' </summary>
<Flags()>
Public Enum WindowFitType
    ''' <summary>
    ''' Flags: Both equals 3, and adding CenterScreen gives 7.
    ''' </summary>
    Width = 1
    Height = 2
    Both = Width Or Height
    CenterScreen = 4
End Enum

End Namespace
