Option Explicit On
Option Strict On

Namespace Controls
    ''' <summary>
    ''' Replaces Win API calls with Win Forms calls, centralizes the control calls
    ''' </summary>
    Public NotInheritable Class WindowsExtendedLayout

#Region " SuspendLayout/ReusmeLayout "

        ''' <summary>
        ''' Suspends drawing on the target control
        ''' </summary>
        ''' <param name="control">The target control.</param>
        Public Shared Sub SuspendLayout(ByVal control As Control)
            ' Non-recursive: child controls are not affected.
            WindowsExtendedLayout.SuspendLayout(control, False)
        End Sub

        ''' <summary>
        ''' Suspends drawing on the target control
        ''' </summary>
        ''' <param name="control">The target control.</param>
        ''' <param name="recurse">If true, suspends layout on contained controls.</param>
        Public Shared Sub SuspendLayout(ByVal control As Control, ByVal recurse As Boolean)
            ' Children are suspended depth first before the parent, so every descendant is reached
            ' through each Controls collection.
            If (recurse) Then
                Dim childControl As Control
                For Each childControl In control.Controls
                    WindowsExtendedLayout.SuspendLayout(childControl, recurse)
                Next
            End If
            ' Suspensions nest; each call must be matched by a ResumeLayout on the same control
            ' with the same recurse flag before layout runs again.
            control.SuspendLayout()
        End Sub

        ''' <summary>
        ''' Resume drawing on the target control.
        ''' </summary>
        ''' <param name="control">The target control.</param>
        Public Shared Sub ResumeLayout(ByVal control As Control)
            WindowsExtendedLayout.ResumeLayout(control, False)
        End Sub

        ''' <summary>
        ''' Resume drawing on the target control.
        ''' </summary>
        ''' <param name="control">The target control.</param>
        ''' <param name="recurse">If true, resumes layout on contained controls.</param>
        Public Shared Sub ResumeLayout(ByVal control As Control, ByVal recurse As Boolean)
            ' Defaults to performing a layout pass on resume.
            ResumeLayout(control, recurse, True)
        End Sub

        ''' <summary>
        ''' Resume drawing on the target control.
        ''' </summary>
        ''' <param name="control">The target control.</param>
        ''' <param name="recurse">If true, resumes layout on contained controls.</param>
        ''' <param name="performLayout">If true, performs a layout pass during resume.</param>
        Public Shared Sub ResumeLayout(ByVal control As Control, ByVal recurse As Boolean, ByVal performLayout As Boolean)
            ' Children resume before the parent, so when performLayout is true the parent's pass
            ' runs after all its descendants have been resumed.
            If (recurse) Then
                Dim childControl As Control
                For Each childControl In control.Controls
                    WindowsExtendedLayout.ResumeLayout(childControl, recurse, performLayout)
                Next
            End If
            control.ResumeLayout(performLayout)
        End Sub
#End Region

    End Class
End Namespace
