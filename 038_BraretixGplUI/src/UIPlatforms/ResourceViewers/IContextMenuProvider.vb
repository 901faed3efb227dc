' Lets a resource viewer supply a context menu: whether it is visible, tool visibility updates,
' and click handling.
Imports Infragistics.Win.UltraWinToolbars

Namespace UIPlatforms.ResourceViewers
Public Interface IContextMenuProvider
    Function IsContextMenuVisible() As Boolean
    Sub UpdateToolsVisibility()
    Sub HandleToolClicked(ByVal tool As ToolBase)
End Interface
End Namespace
