' Defines editors for a default layout template's properties, each set up with a template and a
' model node, exposed again as read-only properties.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree

Namespace Views.Template.Editors

    '===============================================================================
    Public Interface IDefaultLayoutPropertyEditor

        ReadOnly Property LayoutTemplate() As DefaultLayoutTemplate

        ReadOnly Property ModelObject() As DefaultLayoutEditorNode

        ''' <summary>
        ''' Uses the standard sender and EventArgs signature, so any EventHandler-shaped method can
        ''' handle it.
        ''' </summary>
        Event EditorDisposing(sender As Object, e As EventArgs)

        ''' <summary>
        ''' The parameter types match the LayoutTemplate and ModelObject property types.
        ''' </summary>
        Sub SetupLayout(layoutTemplate As DefaultLayoutTemplate, modelObject As DefaultLayoutEditorNode)

    End Interface

    '===============================================================================
    Public Interface IDefaultLayoutVariableEditor

        Inherits IDefaultLayoutPropertyEditor

        ''' <summary>
        ''' A variable editor also carries every property editor member, so it fits wherever an
        ''' IDefaultLayoutPropertyEditor is expected.
        ''' </summary>
        ReadOnly Property Variable() As Braretix.Gpl.Model.Configuration.Variables.Variable

    End Interface

End Namespace
