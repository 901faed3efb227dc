''' <summary>
''' Interface which provides the "Select" feature.
''' </summary>
''' <remarks></remarks>
Public Interface IPropertyEditorSelectionService
  Inherits IPropertyEditorService

  ''' <summary>
  ''' Selects the specified <see cref="PropertyEditor"/> instance.
  ''' </summary>
  ''' <param name="editor"></param>
  ''' <remarks></remarks>
  Sub SelectEditor(editor As PropertyEditor)

  ''' <summary>
  ''' Gets the selected editors.
  ''' </summary>
  ReadOnly Property SelectedEditors As IEnumerable(Of PropertyEditor)

  ''' <summary>
  ''' Empties the selection.
  ''' </summary>
  Sub ClearSelection()

  ''' <summary>
  ''' Makes the specified editor the only selected one.
  ''' </summary>
  Sub SetSelection(editor As PropertyEditor)

  ''' <summary>
  ''' Makes the specified editors the selection.
  ''' </summary>
  Sub SetSelection(editors As IList(Of PropertyEditor))

  ''' <summary>
  ''' Adds the specified editor to the selection.
  ''' </summary>
  Sub AddToSelection(editor As PropertyEditor)

  ''' <summary>
  ''' Removes the specified editor from the selection.
  ''' </summary>
  Sub RemoveFromSelection(editor As PropertyEditor)

  ''' <summary>
  ''' Selects the specified editor when it is not selected, otherwise unselects it.
  ''' </summary>
  Sub ToggleSelection(editor As PropertyEditor)

  ''' <summary>
  ''' Returns whether the specified editor is selected.
  ''' </summary>
  Function IsSelected(editor As PropertyEditor) As Boolean

End Interface
