''' <summary>
''' Defines the position of the binding source indicator inside a property editor.
''' </summary>
Public Enum PropertyEditorBindingSourceIndicatorPosition

  ''' <summary>
  ''' Binding source indicator will not be displayed.
  ''' </summary>
  ''' <remarks></remarks>
  DoNotDisplay

  ''' <summary>
  ''' Binding source indicator is displayed at the left side of the property editor, just after the label column.
  ''' </summary>
  ''' <remarks></remarks>
  Left

  ''' <summary>
  ''' Binding source indicator is docked at the right side of the property editor.
  ''' </summary>
  ''' <remarks></remarks>
  Right

End Enum
