Imports System.Windows.Forms



''' <summary>
''' Interface that manages <see cref="PropertyEditor.ContextMenuStrip"/>.
''' </summary>
Public Interface IPropertyEditorMenuService

  ''' <summary>
  ''' Defines if the specified <paramref name="editor"/> has a <see cref="PropertyEditor.ContextMenuStrip"/>.
  ''' </summary>
  ''' <param name="editor"></param>
  ''' <returns></returns>
  Function HasContextMenu(editor As PropertyEditor) As Boolean

  ''' <summary>
  ''' Shows the <see cref="ContextMenuStrip"/>  of the specified <see cref="PropertyEditor"/> instance,
  ''' at the specified location.
  ''' </summary>
  ''' <param name="editor"></param>
  ''' <param name="screenLocation"></param>
  Sub ShowContextMenu(editor As PropertyEditor, screenLocation As Point)

End Interface
