' The contract for text document views: clipboard, undo, redo and selection commands, each action
' paired with a Can query.
Namespace Documents.Views
Public Interface ITextDocumentView : Inherits IDocumentView
    Function CanCut() As Boolean
    Function CanCopy() As Boolean
    Function CanPaste() As Boolean
    Function CanDelete() As Boolean
    Function CanUndo() As Boolean
    Function CanRedo() As Boolean
    Sub Copy()
    Sub Cut()
    Sub Paste()
    Sub Undo()
    Sub Redo()
    Sub SelectAll()
    Sub DeleteSelection()
End Interface
End Namespace
