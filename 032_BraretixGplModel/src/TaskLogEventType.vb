''' ============================================================
''' <summary>
''' Types of task log events
''' </summary>
''' ============================================================
Public Enum TaskLogEventType
   Information = 0
   ''' <summary>
   ''' Error is bracketed because it is a Visual Basic keyword.
   ''' </summary>
   [Error] = 1
End Enum
