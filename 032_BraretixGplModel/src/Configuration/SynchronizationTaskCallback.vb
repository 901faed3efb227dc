' Signature of a routine that receives the manager and one task's information.
Namespace Configuration
Public Delegate Sub SynchronizationTaskCallback(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
End Namespace
