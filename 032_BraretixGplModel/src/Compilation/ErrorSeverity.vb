Namespace Compilation
   ''' ============================================================
   ''' <summary>
   ''' Severity levels for compilation errors and messages
   ''' </summary>
   ''' ============================================================
   Public Enum ErrorSeverity
      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' An error which prevents the creation of the exectuable code
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Critical = 0

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' An error which indicates that there is a possible malfunction in the
      ''' generated code.
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Warning = 1

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' A simple message
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Message = 2

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' An error which blocks sending the output to the device: a Critical error
      ''' </summary>
      ''' ----------------------------------------------------------------------
      [Error] = Critical

      ''' <summary>
      ''' An error after which the block's code cannot be generated: a Critical error.
      ''' </summary>
      CanNotContinueError = Critical
   End Enum
End Namespace
