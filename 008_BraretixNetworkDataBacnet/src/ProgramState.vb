''' <summary> This enumeration defines all possible values of the State property </summary>
Public Enum ProgramState

    ''' <summary>
    ''' Idle
    ''' </summary>
    ''' <remarks> This value is provided for the case when a program encounters an error condition, and the error in this case is not fatal, e.g.,
    ''' communication is lost with a remote device. If after an unspecified period of time the error goes away, then the program enters LOADING and will 
    ''' eventually arrive at the HALTED state. If the program halted with a <see cref="Program.Change"/> value of RESTART or RUN and the loading 
    ''' completes, then the program enters the RUNNING state. The program may also enter the IDLE state when it resumes after a power failure in which 
    ''' case it transitions from LOADING to RUNNING automatically
    ''' </remarks>
    Idle

    ''' <summary>
    ''' Loading
    ''' </summary>
    ''' <remarks>This state is typical of a program that is part of a creation or restart process. It may also be entered under anomalous conditions
    ''' such as having been IDLE.</remarks>
    Loading

    ''' <summary>
    ''' Running
    ''' </summary>
    ''' <remarks>This state indicates that the program is being executed. It cannot be entered from the Halted state, but it can be entered from the 
    ''' Idle or Loading states. Error conditions detected during LOADING may result in entering the IDLE state instead of completing the process and 
    ''' transiting from LOADING to HALTED. There may be a transient visit to LOADING or IDLE when the warm start operation occurs.</remarks>
    Running

    ''' <summary>
    ''' Waiting
    ''' </summary>
    ''' <remarks>This state is a sub-state of RUNNING when the program waits while another program or object performs an action, or provides the 
    ''' required information or state to the PROGRAM object. It indicates all such conditions including synchronization events and allows additional 
    ''' I/O or other capabilities to be available.
    '''
    ''' Circumstances that could trigger entry to the WAIT state:
    '''
    ''' • A request from another BACnet device to start, load, restart, unhalt, or unload takes time before concluding.
    '''
    ''' • The program execution accesses an object currently in use by another program. When the lock on that object is relinquished, the program
    '''   can proceed.
    '''
    ''' • The program has requested an I/O operation and has to WAIT until the I/O operation completes.
    '''
    ''' • The program has requested special mathematical functions (e.g., trigonometric or logarithmic functions) from an auxiliary off-chip 
    '''   processor that has not yet returned with the result.
    ''' </remarks>
    Waiting

    ''' <summary>
    ''' Halted
    ''' </summary>
    ''' <remarks>This state indicates that the program is incapable of being run until it is loaded. It is the state in which the program resides 
    ''' immediately after it is created. In some implementations it is also the state for long term suspension (e.g., during a major production change) 
    ''' particularly if <see cref="Program.Unload"/> is False. This state can be
    ''' reached only with a <see cref="Program.ProgramError"/> that is Normal or some other error unless the program loaded successfully and then normal 
    ''' or some other errors occur in which case the value of this property is Load Failed.</remarks>
    Halted

    ''' <summary>
    ''' Unloading
    ''' </summary>
    ''' <remarks>This state occurs after the program was halted with fatal errors, or externally commanded to UNLOAD, and releases its resources 
    ''' before entering either the Idle or the Ready state (depending upon fatal or intended unloading actions, respectively).</remarks>
    Unloading
    ' Not yet read from the device; matches no BACnet value.
    Unknown = -1
End Enum
