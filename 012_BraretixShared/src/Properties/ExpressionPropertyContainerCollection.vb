' Typed PowerList of expression property containers, adding only a parameterless constructor.
Imports Braretix.Shared.Collections

Namespace Properties
    Public Class ExpressionPropertyContainerCollection
        Inherits PowerList(Of IExpressionPropertyContainer)

#Region "Constructors"
        Public Sub New()
        End Sub
#End Region
    End Class
End Namespace
