' Declares a callback that inspects one resource wrapper and answers with a Boolean.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers

Public Delegate Function DynamicResourceViewGridActionQueryCallBack(ByVal resourceWrapper As ResourceWrapper) As Boolean
