' Stand-in for the few WPF types (PresentationCore/PresentationFramework) that Actipro's WPF
' SyntaxEditor takes in its highlighting styles and scroll-bar settings; WPF does not run under
' Mono, so the editor stand-in maps them to Windows Forms colours and scroll bars.

Namespace System.Windows.Media

    Public Structure Color
        Public A As Byte
        Public R As Byte
        Public G As Byte
        Public B As Byte

        Public Shared Function FromArgb(a As Byte, r As Byte, g As Byte, b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function
    End Structure

    Public MustInherit Class Brush
    End Class

    Public Class SolidColorBrush
        Inherits Brush

        Public Sub New(color As Color)
            Me.Color = color
        End Sub

        Public Property Color As Color
    End Class

End Namespace

Namespace System.Windows.Controls

    Public Enum ScrollBarVisibility
        Disabled
        Auto
        Hidden
        Visible
    End Enum

End Namespace
