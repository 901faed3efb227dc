' Callbacks for resource grid context menu actions on the selected wrappers: a Boolean query, and
' the action itself.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Infragistics.Win
Namespace UIPlatforms.ResourceViewers
Public Delegate Function ResourceViewGridActionQueryCallBack(ByVal action As ContextMenuToolActionInfo, ByVal resourceWrapper() As ResourceWrapper) As Boolean
Public Delegate Sub ResourceViewGridActionCallBack(ByVal action As ContextMenuToolActionInfo, ByVal resourceWrapper() As ResourceWrapper)


End Namespace
