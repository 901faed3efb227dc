' Plain Dictionary(Of String, Object) with default case-sensitive keys, passed to Resolve as named
' parameters.
Namespace Expressions
    Public Class ExpressionParameterCollection
        Inherits Dictionary(Of String, Object)

#Region " Constructor "

        Public Sub New()
        End Sub

#End Region

    End Class
End Namespace
