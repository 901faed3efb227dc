Namespace Compilation
   ''' ============================================================
   ''' <summary>
   ''' Defines the condition to run a posttask.
   ''' </summary>
   ''' ============================================================
   Public Enum PostTaskRunMode
      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' the posttask is always run
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Always = 1
      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' the posttask is man only if compilation succeeded
      ''' </summary>
      ''' ----------------------------------------------------------------------
      OnSuccess = 2
   End Enum
End Namespace
