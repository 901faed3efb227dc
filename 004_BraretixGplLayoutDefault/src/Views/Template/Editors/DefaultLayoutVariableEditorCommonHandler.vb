Imports Braretix.Network.Win
Imports Braretix.Shared.Bindings

Namespace Views.Template.Editors

    '===============================================================================
    ''' <summary>
    ''' Behaviour shared by the default layout variable editors: runs the model object's OnChange
    ''' function once the user has written a new value, and shows on the editor when the bound
    ''' variable's value does not comply with the configurations it is bound to.
    ''' </summary>
    Public Class DefaultLayoutVariableEditorCommonHandler

        Private m_Editor As PropertyEditor
        Private m_Writing As Boolean
        Private m_ValueWritten As Boolean

        Public Sub New(editor As PropertyEditor)
            m_Editor = editor
        End Sub

        Private ReadOnly Property VariableEditor As IDefaultLayoutVariableEditor
            Get
                Return DirectCast(m_Editor, IDefaultLayoutVariableEditor)
            End Get
        End Property

        ''' <summary>
        ''' The bound value was (re)loaded: shows the variable's current sync state.
        ''' </summary>
        Public Sub OnBoundPropertyLoaded()
            ApplyInSyncState()
        End Sub

        ''' <summary>
        ''' Only a change raised while the editor writes its own value counts as a user change.
        ''' </summary>
        Public Sub OnBoundPropertyChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            If m_Writing Then m_ValueWritten = True
        End Sub

        Public Sub OnWritingBoundProperty()
            m_Writing = True
            m_ValueWritten = False
        End Sub

        ''' <summary>
        ''' Runs the OnChange function when the write changed the value, outside design mode.
        ''' </summary>
        Public Sub OnBoundPropertyWritten()
            m_Writing = False
            If Not m_ValueWritten Then Return
            m_ValueWritten = False

            Dim editor As IDefaultLayoutVariableEditor = Me.VariableEditor
            If editor.ModelObject Is Nothing OrElse editor.LayoutTemplate Is Nothing Then Return
            If editor.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then Return
            If editor.ModelObject.OnChange.Expression Is Nothing Then Return

            Try
                editor.ModelObject.OnChange.ExecuteExpression()
            Catch ex As Exception
                m_Editor.CustomError = ex.Message
            End Try
        End Sub

        Public Sub OnVariableOutgoingBindingAreInSyncChanged(sender As Object, e As BindingSourceEventArgs)
            ' A variable the editor no longer shows (replaced or disposed editor) is ignored.
            If sender IsNot Me.VariableEditor.Variable Then Return
            ApplyInSyncState()
        End Sub

        Private Sub ApplyInSyncState()
            Dim variable As Braretix.Gpl.Model.Configuration.Variables.Variable = Me.VariableEditor.Variable
            If variable Is Nothing Then Return

            If variable.IsInSync Then
                m_Editor.CustomError = String.Empty
            Else
                m_Editor.CustomError = $"Variable '{variable.FullName.Value}' specified value does not comply with all referred configurations."
            End If
        End Sub

    End Class

End Namespace
