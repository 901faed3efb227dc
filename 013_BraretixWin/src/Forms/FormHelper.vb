Option Explicit On
Option Strict On

Namespace Forms
    ''' <summary>
    ''' Represents a FormHelper module to provide helper methods related to <see cref="Form"/>.
    ''' </summary>
    <HideModuleName>
    Public Module FormHelper

        ''' <summary>
        ''' Determines whether a <see cref="Form"/> is on any of the available screens.
        ''' </summary>
        ''' <param name="form">The <see cref="Form"/> to be checked.</param>
        ''' <returns>True if <see cref="Form"/> is on any of the available screens. Otherwise, False.</returns>
        ''' <remarks>https://stackoverflow.com/questions/982975/how-to-tell-if-a-window-is-visible-on-the-screen</remarks>
        Public Function IsOnScreen(form As Form) As Boolean
            ' Any overlap with a screen's working area counts, even a single pixel; a form lying
            ' only over the taskbar area, which WorkingArea excludes, counts as off screen.
            Dim formRectangle = New Rectangle(form.Left, form.Top, form.Width, form.Height)
            'Returns true if any item returns true in the comparison.
            Return System.Windows.Forms.Screen.AllScreens.Any(Function(s) s.WorkingArea.IntersectsWith(formRectangle))
        End Function

    End Module

End Namespace
