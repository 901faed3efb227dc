' Shows a boolean expression property as lower-case "true" or "false", converting the value with
' CBool, and as empty text when no property or value is attached.
Imports Braretix.Shared.Properties

Namespace PropertyGrid
Public Class BooleanExpressionLook
    Inherits BaseExpressionLook

    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property DisplayString() As String
        Get
            If Me.ExpressionProperty Is Nothing Then Return String.Empty
            If Me.ExpressionProperty.Value Is Nothing Then Return String.Empty
            If CBool(Me.ExpressionProperty.Value) Then Return "true"

            Return "false"
        End Get
    End Property

End Class
End Namespace
