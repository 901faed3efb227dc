''' <summary>
''' Interface that manages the layout of a <see cref="PropertyEditor"/>.
''' </summary>
''' <remarks></remarks>
Public Interface IPropertyEditorLayoutService
  Inherits IPropertyEditorService

  ''' <summary>
  ''' Adjusts the name label width to fit the text of all visible <see cref="PropertyEditor"/> items.
  ''' </summary>
  ''' <returns>True if the name label was updated; false otherwise.</returns>
  ''' <remarks></remarks>
  Function AdjustNameLabelWidth(editor As PropertyEditor) As Boolean

End Interface
