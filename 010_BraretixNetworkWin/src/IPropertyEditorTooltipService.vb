''' <summary>
''' Manages the tooltip associated with a <see cref="PropertyEditor"/>.
''' </summary>
''' <remarks></remarks>
Public Interface IPropertyEditorTooltipService
  Inherits IPropertyEditorService

  ''' <summary>
  ''' Sets the tooltip associated with the specified <see cref="PropertyEditor"/> instance.
  ''' </summary>
  ''' <param name="editor"></param>
  ''' <remarks></remarks>
  Sub SetTooltip(editor As PropertyEditor)

  ''' <summary>
  ''' Removes the tooltip associated with the specified <see cref="PropertyEditor"/> instance.
  ''' </summary>
  ''' <param name="editor"></param>
  ''' <remarks></remarks>
  Sub RemoveTooltip(editor As PropertyEditor)

End Interface
