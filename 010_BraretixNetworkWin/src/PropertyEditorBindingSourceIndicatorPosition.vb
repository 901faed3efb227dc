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

  ''' <summary>
  ''' The same as DoNotDisplay.
  ''' </summary>
  Hidden = DoNotDisplay

  ''' <summary>
  ''' Binding source indicator will be displayed outside the editor, in its container component.
  ''' </summary>
  OutsideInComponent = 3

  ''' <summary>
  ''' Binding source indicator will be displayed centered on the editor.
  ''' </summary>
  Center = 4

End Enum
