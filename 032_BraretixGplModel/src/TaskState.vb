''' ============================================================
''' <summary>
''' States of a task
''' </summary>
''' ============================================================
Public Enum TaskState
   ''' <summary>
   ''' Each state carries an explicit number from 0 to 6.
   ''' </summary>
   WaitingForExecute = 0
   WaitingForNetworkAccess = 1
   WaitingForServerConnection = 2
   Running = 3
   Succeeded = 4
   ErrorOccured = 5
   Cancelled = 6
End Enum
