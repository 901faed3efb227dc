''' <summary>
''' If the <see cref="Program.ProgramState"/> property of the Program object has the value HALTED, then the reason
''' for this state change is given by this enumeration.
''' </summary>
Public Enum ProgramError

    ''' <summary>
    ''' Normal.
    ''' </summary>
    ''' <remarks>The program has entered the Halted state due to some controlled activity, 
    ''' not prompted by the occurrence of an error condition (e.g., in response to ProgramState of RUN 
    ''' with <see cref="Program.ProgramChange"/> of HALT in the normal sequence of operation).
    ''' </remarks>
    Normal


    ''' <summary>
    ''' Load Failed.
    ''' </summary>
    ''' <remarks>Unable to load the program because of a missing resource or an object mapping error.</remarks>
    LoadFailed

    ''' <summary>
    ''' Internal.
    ''' </summary>
    ''' <remarks>An internal error has occurred that is not covered under one of the other error conditions. An example could include a 
    ''' failure to allocate some needed dynamic storage.</remarks>
    Internal


    ''' <summary>
    ''' Program.
    ''' </summary>
    ''' <remarks>The program has aborted due to programmatic action, which could include a change of program state (e.g., to UNLOADING)</remarks>
    [Program]



    ''' <summary>
    ''' Other.
    ''' </summary>
    ''' <remarks>The program has halted for a reason other than one of the errors included above.</remarks>
    Other
End Enum
