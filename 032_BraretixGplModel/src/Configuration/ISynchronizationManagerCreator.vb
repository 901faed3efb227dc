' Creates a SynchronizationManager for a given platform.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms

Namespace Configuration
Public Interface ISynchronizationManagerCreator
    Function CreateSynchronizationManager(platform As Platform) As SynchronizationManager
End Interface
End Namespace
