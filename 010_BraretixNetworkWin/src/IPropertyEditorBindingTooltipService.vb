''' <summary>
''' Interface used to display tooltip for <see cref="PropertyEditorBindingProvider"/>.
''' </summary>
''' <remarks></remarks>
Public Interface IPropertyEditorBindingTooltipService

  ''' <summary>
  ''' Sets a tooltip to the specified editor, associated with the specified control.
  ''' </summary>
  ''' <param name="editor">Reference to the "Owner" <see cref="PropertyEditor"/>, which provide the "binding".</param>
  ''' <param name="control">Tooltip target <see cref="Windows.Forms.Control"/>.</param>
  ''' <remarks></remarks>
  Sub SetTooltip(editor As PropertyEditor, control As Windows.Forms.Control)

  ''' <summary>
  ''' Removes the tooltip from the editor.
  ''' </summary>
  ''' <param name="editor">Reference to the "Owner" <see cref="PropertyEditor"/>, which provide the "binding".</param>
  ''' <param name="control">Associated <see cref="Windows.Forms.Control"/>.</param>
  ''' <remarks></remarks>
  Sub RemoveTooltip(editor As PropertyEditor, control As Windows.Forms.Control)

End Interface
