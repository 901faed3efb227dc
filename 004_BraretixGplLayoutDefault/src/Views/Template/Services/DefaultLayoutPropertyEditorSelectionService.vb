' Tracks which property editors of a layout template are selected, and shows the selection by
' painting the nearest enclosing CompositePropertyEditor rather than the editor itself.
' SelectEditor is the click entry point: it chooses between toggling one editor and replacing the
' whole selection. The other public methods change the selection directly. Every mutator updates
' the shared m_SelectedEditors list and the ancestor colours first. It then raises
' SelectionChanged once, only if membership actually changed. The ancestor is found by
' FindParentPropertyEditor, which climbs the Parent chain.
Imports Braretix.Gpl.Layout.Default.Views.Template.Editors
Imports Braretix.Network.Win

Namespace Views.Template.Services
    Public Class DefaultLayoutPropertyEditorSelectionService
        Implements IPropertyEditorSelectionService

        ''' <summary>
        ''' Shared, so a change applies to every instance. It is written to the ancestor's
        ''' BackColor, and NoSelectionColor is written back when the ancestor stops being
        ''' highlighted.
        ''' </summary>
        Public Shared SelectionColor As Color = Color.FromArgb(179, 208, 250)
        Public Shared NoSelectionColor As Color = Color.White

        ''' <summary>
        ''' Raised at most once per mutating call, after the list and the colours are updated, so
        ''' handlers read the final selection.
        ''' </summary>
        Public Event SelectionChanged(sender As Object, e As EventArgs)

        Private m_LayoutTemplate As DefaultLayoutTemplate
        ''' <summary>
        ''' Kept in insertion order. AddToSelection moves a re-added editor to the end.
        ''' SelectedEditors returns this list itself, not a copy.
        ''' </summary>
        Private m_SelectedEditors As List(Of PropertyEditor) = New List(Of PropertyEditor)()

        Public ReadOnly Property LayoutTemplate As DefaultLayoutTemplate
            Get
                Return m_LayoutTemplate
            End Get
        End Property

        Public ReadOnly Property SelectedEditors As IEnumerable(Of PropertyEditor) Implements IPropertyEditorSelectionService.SelectedEditors
            Get
                Return m_SelectedEditors
            End Get
        End Property

        Public Sub New(layoutTemplate As DefaultLayoutTemplate)
            m_LayoutTemplate = layoutTemplate
        End Sub

        Private Sub OnSelectionChanged()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub SelectEditor(editor As PropertyEditor) Implements IPropertyEditorSelectionService.SelectEditor
            ' Clicks are ignored outside Design mode and for editors that do not implement
            ' IDefaultLayoutPropertyEditor.
            If TypeOf editor Is IDefaultLayoutPropertyEditor AndAlso m_LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then
                ' Equality means exactly one of Ctrl or Shift must be held. With both held,
                ' ModifierKeys is Keys.Control Or Keys.Shift, which matches neither, so the click
                ' replaces the selection. The same happens whenever AllowMultipleSelection is off.
                If (Control.ModifierKeys = Keys.Control OrElse Control.ModifierKeys = Keys.Shift) AndAlso m_LayoutTemplate.AllowMultipleSelection Then
                    ToggleSelection(editor)
                Else
                    SetSelection(editor)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Every editor leaves the selection, so each ancestor is reset without checking for
        ''' sharing. An empty selection raises no event.
        ''' </summary>
        Public Sub ClearSelection() Implements IPropertyEditorSelectionService.ClearSelection
            Dim hasSelectionChanged As Boolean = False

            For Each editor In m_SelectedEditors
                hasSelectionChanged = True
                Dim parentEditor As CompositePropertyEditor = FindParentPropertyEditor(Of CompositePropertyEditor)(editor)
                If parentEditor IsNot Nothing Then
                    parentEditor.BackColor = NoSelectionColor
                End If
            Next

            m_SelectedEditors.Clear()

            If hasSelectionChanged Then
                OnSelectionChanged()
            End If
        End Sub

        Public Sub SetSelection(editor As PropertyEditor) Implements IPropertyEditorSelectionService.SetSelection
            Dim hasSelectionChanged As Boolean = False
            Dim editorAlreadySelected As Boolean = False

            ' Editors leaving the selection lose their highlight. The kept editor is skipped here,
            ' and its ancestor is highlighted again below because a leaving editor may share it.
            For Each e In m_SelectedEditors
                ' If the editor is already selected, do not reset the selection.
                If e Is editor Then
                    editorAlreadySelected = True
                Else
                    hasSelectionChanged = True
                    Dim parentEditor As CompositePropertyEditor = FindParentPropertyEditor(Of CompositePropertyEditor)(e)
                    If parentEditor IsNot Nothing Then
                        parentEditor.BackColor = NoSelectionColor
                    End If
                End If
            Next

            m_SelectedEditors.Clear()
            m_SelectedEditors.Add(editor)

            ' Example: with {A, B} selected, SetSelection(B) resets A's ancestor and raises the
            ' event. With only {B} selected, nothing leaves and B was already in the list, so no
            ' event is raised. B's ancestor is still repainted either way.
            If Not editorAlreadySelected Then
                hasSelectionChanged = True
            End If
            Dim newSelectedEditor As CompositePropertyEditor = FindParentPropertyEditor(Of CompositePropertyEditor)(editor)
            If newSelectedEditor IsNot Nothing Then
                newSelectedEditor.BackColor = SelectionColor
            End If

            If hasSelectionChanged Then
                OnSelectionChanged()
            End If
        End Sub

        ''' <summary>
        ''' Works like the single-editor overload. Every editor of the new selection gets its
        ''' ancestor highlighted again, since a leaving editor may share it.
        ''' </summary>
        Public Sub SetSelection(ByVal editors As IList(Of PropertyEditor)) Implements IPropertyEditorSelectionService.SetSelection
            Dim hasSelectionChanged As Boolean = False
            Dim editorsAlreadySelected As New List(Of PropertyEditor)()

            For Each e In m_SelectedEditors
                ' If the editor is already selected, do not reset the selection.
                If editors.Contains(e) Then
                    editorsAlreadySelected.Add(e)
                Else
                    hasSelectionChanged = True
                    Dim parentEditor As CompositePropertyEditor = FindParentPropertyEditor(Of CompositePropertyEditor)(e)
                    If parentEditor IsNot Nothing Then
                        parentEditor.BackColor = NoSelectionColor
                    End If
                End If
            Next

            m_SelectedEditors.Clear()
            ' The new list takes the caller's order. Old editors that also appear in editors keep
            ' no special position.
            m_SelectedEditors.AddRange(editors)

            ' Example: old {A, B} and new {B, C}. A leaving already set the flag, and C also sets
            ' it because C is not in editorsAlreadySelected. For old {B} and new {B}, neither
            ' happens, so no event is raised.
            For Each e In editors
                If Not editorsAlreadySelected.Contains(e) Then
                    hasSelectionChanged = True
                End If
                Dim newSelectedEditor As CompositePropertyEditor = FindParentPropertyEditor(Of CompositePropertyEditor)(e)
                If newSelectedEditor IsNot Nothing Then
                    newSelectedEditor.BackColor = SelectionColor
                End If
            Next

            If hasSelectionChanged Then
                OnSelectionChanged()
            End If
        End Sub

        Public Sub AddToSelection(editor As PropertyEditor) Implements IPropertyEditorSelectionService.AddToSelection
            Dim hasSelectionChanged As Boolean = False

            ' Checked before the Remove below, so the flag reflects membership before this call.
            Dim editorAlreadySelected As Boolean = IsSelected(editor)

            'If editor is already selected, remove it first so we put it at the end of the list.
            m_SelectedEditors.Remove(editor)
            ' Re-adding an editor that is already selected only moves it to the end. No colour
            ' change or event follows.
            m_SelectedEditors.Add(editor)

            If Not editorAlreadySelected Then
                hasSelectionChanged = True
                Dim newSelectedEditor As CompositePropertyEditor = FindParentPropertyEditor(Of CompositePropertyEditor)(editor)
                If newSelectedEditor IsNot Nothing Then
                    newSelectedEditor.BackColor = SelectionColor
                End If
            End If

            If hasSelectionChanged Then
                OnSelectionChanged()
            End If
        End Sub

        Public Sub RemoveFromSelection(editor As PropertyEditor) Implements IPropertyEditorSelectionService.RemoveFromSelection
            Dim hasSelectionChanged As Boolean = False
            Dim editorAlreadySelected As Boolean = IsSelected(editor)

            m_SelectedEditors.Remove(editor)

            ' If the editor was not selected, the call changes nothing and raises no event.
            If editorAlreadySelected Then
                hasSelectionChanged = True
                ' The ancestor keeps its colour while another selected editor sits under it.
                Dim parentEditor As CompositePropertyEditor = FindParentPropertyEditor(Of CompositePropertyEditor)(editor)
                ' Any runs after the Remove, so the departing editor is not counted as still
                ' sitting under this ancestor.
                If parentEditor IsNot Nothing AndAlso Not m_SelectedEditors.Any(Function(s) FindParentPropertyEditor(Of CompositePropertyEditor)(s) Is parentEditor) Then
                    parentEditor.BackColor = NoSelectionColor
                End If
            End If

            If hasSelectionChanged Then
                OnSelectionChanged()
            End If
        End Sub

        ''' <summary>
        ''' Each branch raises SelectionChanged on its own when membership changes.
        ''' </summary>
        Public Sub ToggleSelection(ByVal editor As PropertyEditor) Implements IPropertyEditorSelectionService.ToggleSelection
            If IsSelected(editor) Then
                RemoveFromSelection(editor)
            Else
                AddToSelection(editor)
            End If
        End Sub

        Public Function IsSelected(editor As PropertyEditor) As Boolean Implements IPropertyEditorSelectionService.IsSelected
            Return m_SelectedEditors.Contains(editor)
        End Function

        ''' <summary>
        ''' Starts with ctrl itself, so an editor that is itself a CompositePropertyEditor is its
        ''' own highlight target. Otherwise it climbs Parent until a match is found, or returns
        ''' Nothing at the top of the chain.
        ''' </summary>
        Private Function FindParentPropertyEditor(Of T As PropertyEditor)(ctrl As Control) As T
            If ctrl Is Nothing Then
                Return Nothing
            ElseIf TypeOf ctrl Is T Then
                Return CType(ctrl, T)
            Else
                Return FindParentPropertyEditor(Of T)(ctrl.Parent)
            End If
        End Function
    End Class
End Namespace
