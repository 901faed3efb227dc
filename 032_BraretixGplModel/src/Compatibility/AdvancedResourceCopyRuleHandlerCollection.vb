' Holds copy handlers for one pair of resource types, and AddHandler wraps a name and callback
' into a handler appended in call order.
Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility

    Public Class AdvancedResourceCopyRuleHandlerCollection(Of FromT As AdvancedConfigurableResource, ToT As AdvancedConfigurableResource)
        Inherits List(Of AdvancedResourceCopyRuleHandler(Of FromT, ToT))

        Public Sub [AddHandler](name As String, callback As Action(Of FromT, ToT))
            Me.Add(New AdvancedResourceCopyRuleHandler(Of FromT, ToT)(name, callback))
        End Sub
    End Class

End Namespace
