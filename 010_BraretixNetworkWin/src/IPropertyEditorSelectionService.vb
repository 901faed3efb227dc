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

End Interface
