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
      ''' An error which blocks sending the output to the device
      ''' </summary>
      ''' ----------------------------------------------------------------------
      [Error] = 3

      ''' <summary>
      ''' An error after which the block's code cannot be generated. No file settles the value: the next one.
      ''' </summary>
      CanNotContinueError = 4
   End Enum
End Namespace
