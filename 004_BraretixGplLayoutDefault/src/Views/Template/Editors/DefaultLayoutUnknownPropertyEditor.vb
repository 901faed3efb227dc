' Provides the read-only placeholder editor for an editor node whose variable cannot be found.
' SetupLayout stores the template and the node and forces read-only display; each
' LoadPropertyValue then sets the shown name and the error from the node's VariableName after the
' base load. Dispose raises EditorDisposing before clearing both references, so handlers can still
' read them.
Imports Braretix.Gpl.Layout.[Default].Documents.LayoutTree
Imports Braretix.Network.Win

Namespace Views.Template.Editors

    '===============================================================================
    ''' <summary>
    ''' Stands in the layout for a node whose variable is not in the project: shows the node's
    ''' variable name, read-only, with the "not found" error next to it.
    ''' </summary>
    Public Class DefaultLayoutUnknownPropertyEditor
        Inherits TextPropertyEditor
        Implements IDefaultLayoutPropertyEditor

        Private m_LayoutTemplate As DefaultLayoutTemplate
        Private m_ModelObject As DefaultLayoutEditorNode

        Public ReadOnly Property LayoutTemplate As DefaultLayoutTemplate Implements IDefaultLayoutPropertyEditor.LayoutTemplate
            Get
                Return m_LayoutTemplate
            End Get
        End Property

        Public ReadOnly Property ModelObject As DefaultLayoutEditorNode Implements IDefaultLayoutPropertyEditor.ModelObject
            Get
                Return m_ModelObject
            End Get
        End Property

        Public Event EditorDisposing(sender As Object, e As EventArgs) Implements IDefaultLayoutPropertyEditor.EditorDisposing

        Public Sub SetupLayout(layoutTemplate As DefaultLayoutTemplate, modelObject As DefaultLayoutEditorNode) Implements IDefaultLayoutPropertyEditor.SetupLayout
            m_LayoutTemplate = layoutTemplate
            m_ModelObject = modelObject
            Me.DisplayMode = PropertyEditorDisplayMode.Readonly
        End Sub

        Protected Overrides Sub LoadPropertyValue()
            ' The base load runs first, so the name and error set below are the values left
            ' showing.
            MyBase.LoadPropertyValue()
            ' Before SetupLayout there is no node, and only the base load takes place.
            If m_ModelObject IsNot Nothing Then
                Me.PropertyName = m_ModelObject.VariableName.Value
                Me.CustomError = $"Variable '{m_ModelObject.VariableName.Value}' was not found."
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' Try/Finally ensures the base Dispose runs even if an EditorDisposing handler throws.
            Try
                RaiseEvent EditorDisposing(Me, EventArgs.Empty)
                m_ModelObject = Nothing
                m_LayoutTemplate = Nothing
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class

End Namespace
