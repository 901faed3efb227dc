''' <summary>
''' <para>The ProgramRequest enumeration defines change of state requests that can be commanded to a Program object by modifying 
''' the <see cref="Program.ProgramChange"/> property. </para>
''' 
''' <para>An existing Program object can be assumed to be in, and requests are generated from, one of three states:</para>
''' 
''' <list type="bullet">
''' <item>the state referenced by the <see cref="Program.ProgramState"/> property,</item>
'''<item> the requesting state according to the remote BACnet device,</item>
'''<item> that determined internally by a program in accord with its execution.</item>
'''</list>
''' 
''' <para>These three states correspond to the semantics of request codes LOAD, RUN, RESTART, UNLOAD, and HALT, which are the result 
''' of writes to the <see cref="Program.ProgramChange"/> property, and codes IDLE, LOADING, RUNNING, WAITING, HALTED, and 
''' UNLOADING, reflected by reads of <see cref="Program.ProgramState"/>.</para>
''' 
''' <list type="bullet">
''' <item>
''' <term>READY</term>
''' <description>This request code is never a valid value to be written to the <see cref="Program.ProgramChange"/> property. 
''' When the program is in the Ready state, it is commanded to perform an action, and hence 
''' <see cref="Program.ProgramChange"/> takes on one of the values Load, Run, Restart, or Unload. When all such operations 
''' complete, a program in a non-Ready state will eventually return to the Ready state and set <see cref="Program.ProgramChange"/> 
''' to Ready to reflect its readiness to perform another action. Thus an external write of Ready to the <see cref="Program.ProgramChange"/>
''' property will not succeed. (There is one known exception to this convention, in which an external request to restart a program acts as a
''' “soft reset”. In this instance, sending a request to restart a program will cause the program to unload and then reload.</description>
''' </item>
'''
''' <item>
''' <term>LOAD</term>
''' <description>The externally requested action is to load a program. This request is received in the Ready state, the program loads and circumstances 
''' (e.g., resources or program defects) permitting, transits to the Halted state (when the primitive completes) or the Idle 
''' state (when anomalies arise). A program in a state other than Ready must not be commanded to Load.</description>
''' </item>
'''
''' <item>
''' <term>RUN</term>
''' <description>The externally requested action is to Load and then Run the program. This request is received in the Ready state. If the program is 
''' created with <see cref="Program.ProgramChange"/> RUN, then it enters the Running state after loading, otherwise it transitions to the
''' IDLE state and partially loads before transiting to Halted if and when the <see cref="Program.StartProgram"/> alarm is 
''' Normal and circumstances permit. The Halted or Idle states are resulting states under similar terms as when created with 
''' <see cref="Program.ProgramChange"/> LOAD. A Running program must not be commanded to load.</description>
''' </item>
'''
''' <item>
''' <term>RESTART</term>
''' <description>The externally requested action is to cease execution and Restart (i.e., Load and then Run) the program. This request is often received in the
''' Running state, in which case cessation of execution is immediate, but it can be received from other states, in which case the program completes its 
''' current transaction before restarting. As in the response to the RUN request, the Restart request is ignored by a program that has a Normal 
''' alarm value for its <see cref="Start"/> property.</description>
''' </item>
'''
'''<item>
''' <term>HALT</term>
''' <description>This externally requested action causes an orderly termination of a program’s execution. The program is expected to enter the Halted 
''' state, however in the event of an error, either temporary or permanent, it is possible for the program to enter the Idle state. HALT is an internal 
''' request during execution, resulting from a program instruction. HALT commands the program from any other state to an orderly halt such that when it
''' restarts later, it will not automatically load as the program is read. Note that this operation is possible only if a program has a Normal 
''' <see cref="Halt"/> alarm.</description>
''' </item>
'''
''' <item>
''' <term>UNLOAD</term>
''' <description>This externally requested action causes a Halted program with <see cref="Unload"/> alarm in Normal state to terminate and 
''' transit to the Unloading/Idle states, eventually to the Ready state. An external request must not encounter the Running state. Like Halt, 
''' Unload is an internal instruction to a program under execution.</description>
''' </item>
'''
''' </list>
''' 
''' <para>Two of the transitions are not serviced for the Running state: Load which will only transit the program from Ready to Halted (optionally passing through Idle), and Unload, which results in an orderly unloading and termination of the program (from Halted to Idle and finally to Ready).</para>
''' </summary>
Public Enum ProgramRequest

    ''' <summary>
    ''' Ready.
    ''' </summary>
    ''' <remarks> This request code serves to confirm the program is in the Ready state; it is never a valid value to be written to 
    ''' the <see cref="Program.ProgramChange"/> property.</remarks>
    Ready

    ''' <summary>
    ''' Load.
    ''' </summary>
    ''' <remarks> The externally requested action is to load a program. This request is received in the Ready state, the program loads 
    ''' and circumstances permitting, transits to the Halted state (when the primitive completes) or the Idle state (when anomalies arise). 
    ''' A program in a state other than Ready must not be commanded to Load.</remarks>
    Load

    ''' <summary>
    ''' Run.
    ''' </summary>
    ''' <remarks>The externally requested action is to Load and then Run the program. This request is received in the Ready state. If the
    ''' program is created with <see cref="Program.ProgramChange"/> RUN, then it enters the Running state after loading, otherwise it transitions
    ''' to the IDLE state and partially loads before transiting to Halted if and when the Start alarm is Normal and circumstances 
    ''' permit.</remarks>
    Run

    ''' <summary>
    ''' Halt.
    ''' </summary>
    ''' <remarks>This externally requested action causes an orderly termination of a program’s execution. The program is expected to enter 
    ''' the Halted state, however in the event of an error, either temporary or permanent, it is possible for the program to enter the Idle state. 
    ''' HALT is an internal request during execution, resulting from a program instruction. HALT commands the program from any other state to an 
    ''' orderly halt such that when it restarts later, it will not automatically load as the program is read. Note that this operation is possible 
    ''' only if a program has a Normal Halt alarm.</remarks>
    Halt

    ''' <summary>
    ''' Restart.
    ''' </summary>
    ''' <remarks>The externally requested action is to cease execution and Restart (i.e., Load and then Run) the program. This request is often received in the
    ''' Running state, in which case cessation of execution is immediate, but it can be received from other states, in which case the program completes its 
    ''' current transaction before restarting. As in the response to the <see cref="Start"/> request, the Restart request is ignored by a program that has a 
    ''' Normal alarm value for its Start property. As in the response to the Start request, the Restart request is ignored by a program that has a 
    ''' Normal alarm value for its Start property. For some programs this action is a “soft reset”. In this instance, idle no action is taken and when 
    ''' the program object reaches the IDLE state it loads and transits out of the IDLE state into the HALTED or RUNNING state. For those programs that 
    ''' transit into the HALTED state the process initivated by a <see cref="HaltAlarm.Normal"/> state to the must pass through UNLOADING and back to 
    ''' the Ready state.</remarks>
    Restart

    ''' <summary>
    ''' Unload.
    ''' </summary>
    ''' <remarks>This externally requested action causes a Halted program with Unload alarm in Normal state to terminate and transit to the Unloading/Idle
    ''' states, eventually to the Ready state. An external request must not encounter the Running state. Like Halt, Unload is an internal instruction to a 
    ''' program under execution.</remarks>
    Unload
    ' Not yet read from the device; matches no BACnet value.
    Unknown = -1

End Enum
