' Exposes the configurable resource behind an item shown in the object tree.
Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.Common.Configuration.ObjectTree
Public Interface IDisplayableResource
    ReadOnly Property Resource As AdvancedConfigurableResource
End Interface
End Namespace
