Namespace Configuration.Common
    Public Interface ISmartVueSceneConfigurationResource


        ''' <summary>
        ''' Gets the resource synchronization object used to obtain an exlusive lock prior to 
        ''' </summary>
        ReadOnly Property SyncRoot As Object

        ''' <summary>
        ''' Creates the compilation output to use for the SmartVue shape
        ''' </summary>
        ''' <remarks>
        ''' This function creates a new compilation output each time it is called, so;
        ''' 1. Store the return value to keep a hold on an instantiated compilation output and prevent
        '''    several compilation output from being created each time the resource's shape is compiled.
        ''' 2. Use a SyncLock block when calling the CreateCompilationOutput if SyncRoot is different
        '''    than Nothing.
        ''' </remarks>
        Function CreateCompilationOutput() As SmartVueCompilationOutput

        ''' <summary>
        ''' Obsolete members of this format are replaced by Time or Date combined with GetTimeFormat
        ''' or GetDateFormat.
        ''' </summary>
        Function GetDateTimeFormat() As SmartVueDateTimeFormat

        ''' <summary>
        ''' Applies when the date-time format is Date (6); Time (5) uses GetTimeFormat instead.
        ''' </summary>
        Function GetDateFormat() As SmartVueDateFormat

        Function GetTimeFormat() As SmartVueTimeFormat

        Function GetModuleResourceType() As Type

        Sub ResetConfiguration()
    End Interface
End Namespace
