Imports System.Windows.Forms
Imports System

''' <summary>
''' <see cref="IPropertyEditorService"/> which exposes services to
''' monitor <see cref="PropertyEditor"/> mouse behavior.
''' </summary>
Public Interface IPropertyEditorMouseEventsService
  Inherits IPropertyEditorService

  ''' <summary>
  ''' Occurs when the mouse pointer enters into the <see cref="PropertyEditor"/>.
  ''' </summary>
  ''' <param name="editor">Origin of the event.</param>
  ''' <param name="e">Provides data for the <see cref="PropertyEditor.MouseEnter"/> event.</param>
  ''' <remarks></remarks>
  Sub OnPropertyMouseEnter(editor As PropertyEditor, e As EventArgs)

  ''' <summary>
  ''' Occurs when the mouse pressed in the <see cref="PropertyEditor"/>.
  ''' </summary>
  ''' <param name="editor">Origin of the event.</param>
  ''' <param name="e">Provides data for the <see cref="PropertyEditor.MouseDown"/> event.</param>
  ''' <remarks></remarks>
  Sub OnPropertyMouseDown(editor As PropertyEditor, e As EventArgs)

  ''' <summary>
  ''' Occurs when the mouse pointer is over the <see cref="PropertyEditor"/> and a
  ''' mouse button is pressed.
  ''' </summary>
  ''' <param name="editor">Origin of the event.</param>
  ''' <param name="e">Provides data for the <see cref="PropertyEditor.MouseUp"/> event.</param>
  ''' <remarks></remarks>
  Sub OnPropertyMouseUp(editor As PropertyEditor, e As MouseEventArgs)

  ''' <summary>
  ''' Occurs when the mouse pointer leaves the <see cref="PropertyEditor"/>.
  ''' </summary>
  ''' <param name="editor">Origin of the event.</param>
  ''' <param name="e">Provides data for the <see cref="PropertyEditor.MouseLeave"/> event.</param>
  ''' <remarks></remarks>
  Sub OnPropertyMouseLeave(editor As PropertyEditor, e As EventArgs)
End Interface
