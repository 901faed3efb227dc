' Answers three separate yes/no questions about an AutoIncrementMode through shared functions that
' keep no state, so callers may ask them in any order.
Imports Braretix.Gpl.Model.Shapes.Blocks


Namespace CodeLibrary
    Public Class AutoIncrementModeHelper

        Public Shared Function AllowsAutoIncrement(ByVal mode As AutoIncrementMode) As Boolean
            ' Any value other than None counts, so an enum value added later is allowed by
            ' default.
            Return mode <> AutoIncrementMode.None
        End Function

        ''' <summary>
        ''' ToNew is the only auto-increment mode excluded here. Only ToNextResource prefers
        ''' preconfigured resources.
        ''' </summary>
        Public Shared Function AllowsAutoIncrementToPreconfiguredResources(ByVal mode As AutoIncrementMode) As Boolean
            ' Array membership test, so None gives False.
            Return {AutoIncrementMode.ToNextSlot, AutoIncrementMode.ToNextResource}.Contains(mode)
        End Function

        ''' <summary>
        ''' Any mode returning True here also returns True from
        ''' AllowsAutoIncrementToPreconfiguredResources.
        ''' </summary>
        Public Shared Function PrefersPreconfiguredResources(ByVal mode As AutoIncrementMode) As Boolean
            Return mode = AutoIncrementMode.ToNextResource
        End Function

    End Class
End Namespace
