' Declares a callback that receives one resource wrapper and returns nothing.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers

Public Delegate Sub DynamicResourceViewGridActionCallBack(ByVal resourceWrapper As ResourceWrapper)
