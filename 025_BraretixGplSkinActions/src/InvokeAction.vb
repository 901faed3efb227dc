' Wraps a WindowAppearancesManager. When the value is a visible control with a created handle, the
' wrapped action runs between LayoutLogic.SuspendLayout and ResumeLayout. Any other value goes
' straight to the wrapped action.
Imports Braretix.Win.Controls
Imports System.Windows.Forms

Public Class InvokeAction
    Inherits Actions.Action

    Private Property WindowsAction As WindowAppearancesManager

    Public Sub New(ByVal value As WindowAppearancesManager)

        WindowsAction = value

    End Sub

    Public Overrides Sub Execute(ByVal value As Object,
                                 ByVal ParamArray params() As Object)

        ' Hidden controls, controls without a handle, and non-controls skip the suspend/resume
        ' pair but still receive the same call.
        If TypeOf value Is Windows.Forms.Control AndAlso
            DirectCast(value, Control).IsHandleCreated AndAlso
            DirectCast(value, Control).Visible Then

            LayoutLogic.SuspendLayout(DirectCast(value, Windows.Forms.Control))

            WindowsAction.Execute(value, params)

            LayoutLogic.ResumeLayout(DirectCast(value, Windows.Forms.Control))

        Else

            WindowsAction.Execute(value, params)

        End If

    End Sub

End Class
