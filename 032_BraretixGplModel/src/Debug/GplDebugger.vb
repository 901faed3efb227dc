Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms
Imports System.Timers
Imports Braretix.Shared.Runtime

Namespace Debug
    ''' <summary>
    ''' Represents the base class for debuggers, which are used to establish a connection with
    ''' a device and send/read debug values.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class GplDebugger
        Private m_Platform As Platform
        Private m_SynchronizingObject As ISynchronizeInvoke
        Private m_HexadecimalDisplay As Boolean
        ''' <summary>
        ''' Updates for matching points come back through OnDebugPointUpdateReceived, which marshals
        ''' them to the synchronizing thread before raising DebugPointUpdateReceived.
        ''' </summary>
        Private m_ValueManager As DebuggerValueManager = New DebuggerValueManager(AddressOf OnDebugPointUpdateReceived)
        Private m_Status As DebuggerStatus
        Private m_LastValueReceivedDate As DateTime
        ''' <summary>
        ''' Ticks every 1000 ms to reclassify Status from the age of the last event. No
        ''' SynchronizingObject is set, so Elapsed runs on a thread-pool thread.
        ''' </summary>
        Private WithEvents m_StatusTimer As System.Timers.Timer = New System.Timers.Timer(1000)
        Private ReadOnly m_StatusLock As New Object()

        ''' <summary>
        ''' Indicates whether debugging is currently active
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property Active As Boolean
        Public MustOverride ReadOnly Property RequiresPauseBeforeSendingData As Boolean
        Public MustOverride ReadOnly Property Paused As Boolean

        ''' <summary>
        ''' Indicates the Project that was last used to start debugging. The debugger must not access
        ''' the Project when Active is <c>False</c>.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride ReadOnly Property Project As Project

        ''' <summary>
        ''' Does the actual debugging startup
        ''' </summary>
        ''' <param name="project"></param>
        ''' <param name="output"></param>
        ''' <remarks></remarks>
        Protected MustOverride Sub InternalStartDebugging(ByVal project As Project, ByVal output As CompilationOutput)

        ''' <summary>
        ''' Stops debugging, if it is active. This will set <see cref="Active"/> to <c>False</c>.
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub StopDebugging()

        ''' <summary>
        ''' Suspends debugging
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub PauseDebugging()

        ''' <summary>
        ''' Resumes debugging
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub ResumeDebugging()

        ''' <summary>
        ''' Refresh virtual debug points according to active LinkCloneBlock
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub RefreshVirtualDebugPoints()

        ''' <summary>
        ''' Gets the Platform the debugger was created with.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Platform As Platform
            Get
                Return m_Platform
            End Get
        End Property

        ''' <summary>
        ''' Gets the ISynchronizeInvoke object that was used to create the debugger.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SynchronizingObject As ISynchronizeInvoke
            Get
                Return m_SynchronizingObject
            End Get
        End Property

        ''' <summary>
        ''' Indicates if debug value display settings should be hexadecimal. This also affects
        ''' output values sent by OutputBlocks.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property HexadecimalDisplay As Boolean
            Get
                Return m_HexadecimalDisplay
            End Get
            Set(ByVal value As Boolean)
                m_HexadecimalDisplay = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the minimum interval of time before the debugger updates a value once it has been
        ''' changed, represented in seconds.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property MinimumRefreshInterval As Single
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Only changed through UpdateStatus; no event signals a change, so callers must read it
        ''' again to see transitions.
        ''' </summary>
        Public ReadOnly Property Status As DebuggerStatus
            Get
                Return m_Status
            End Get
        End Property

        Public Event DebugPointUpdateReceived(ByVal sender As Object, ByVal e As DebugPointReceivedEventArgs)
        Public Event DebugSessionStarting(ByVal sender As Object, ByVal e As DebugStartingEventArgs)
        Public Event DebugSessionStarted(ByVal sender As Object, ByVal e As EventArgs)
        Public Event DebugSessionFinished(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' synchronizingObject may be Nothing; the On... methods then raise their events directly
        ''' on the calling thread.
        ''' </summary>
        Protected Sub New(ByVal platform As Platform, ByVal synchronizingObject As ISynchronizeInvoke)
            m_Platform = platform
            m_SynchronizingObject = synchronizingObject
        End Sub

        ''' <summary>
        ''' Starts debugging for an Output.
        ''' </summary>
        ''' <param name="project">The Project the Output was compiled from.</param>
        ''' <param name="output">The Output to debug.</param>
        ''' <exception cref="MissingKeyException">The device indicated in the Output cannot be found in the Project.</exception>
        ''' <remarks></remarks>
        Public Overridable Sub StartDebugging(ByVal project As Project, ByVal output As CompilationOutput)
            ' Handlers may cancel the start or replace args.Output; the replaced Output is what
            ' gets debugged, while project is passed through unchanged.
            Dim args As New DebugStartingEventArgs(project, output)
            OnDebugSessionStarting(args)

            If Not args.Cancel Then
                'Call the inherited code
                InternalStartDebugging(project, args.Output)
            End If
        End Sub

        ''' <summary>
        ''' Used by the derived class to indicate that a value has been received from the device, and that
        ''' it must be passed to all matching DebugPoints.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub ManageDebugValueReceived(ByVal point As DebugPoint, ByVal value As Double)
            'Only trigger update events when the debugger is active
            If Active Then
                'Handle value update
                m_ValueManager.ManageDebugValueReceived(point, value)

                'Also mark the event reception time
                ManageDebugEventReceived()
            End If
        End Sub

        ''' <summary>
        ''' Stamps the time of any device traffic, not only values that matched a point; the status
        ''' timer measures staleness from this.
        ''' </summary>
        Protected Sub ManageDebugEventReceived()
            m_LastValueReceivedDate = Date.Now
        End Sub

        Protected Sub OnDebugPointUpdateReceived(ByVal e As DebugPointReceivedEventArgs)
            'Since this event will usually be called by a different thread, marshal the call to the 
            'UI thread before raising it.
            If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                ' BeginInvoke returns immediately; the call re-enters on the synchronizing thread,
                ' where InvokeRequired is False and the event is raised.
                SynchronizingObject.BeginInvoke(New Action(Of EventArgs)(AddressOf OnDebugPointUpdateReceived), New Object() {e})
            Else
                RaiseEvent DebugPointUpdateReceived(Me, e)
            End If
        End Sub

        Protected Sub OnDebugSessionStarting(ByVal e As DebugStartingEventArgs)
            RaiseEvent DebugSessionStarting(Me, e)
        End Sub

        Protected Sub OnDebugSessionStarted(ByVal e As EventArgs)
            'Since this event will usually be called by a different thread, marshal the call to the 
            'UI thread before raising it.
            If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                ' Asynchronous: the derived class continues past its OnDebugSessionStarted call
                ' before status, timer and listeners are updated here.
                SynchronizingObject.BeginInvoke(New Action(Of EventArgs)(AddressOf OnDebugSessionStarted), New Object() {e})
            Else
                'Update time, status
                m_LastValueReceivedDate = Date.Now
                ' The timestamp is reset just above so the first ticks measure from the start of
                ' this session, not from an earlier session's last value.
                UpdateStatus(DebuggerStatus.RunningNormal)

                'Start monitoring the interval between value reports to know if values are changing slowly
                'or not at all.
                m_StatusTimer.Start()

                RaiseEvent DebugSessionStarted(Me, e)

                'Notify listening blocks that debugging started
                For Each iBlock As IDebuggerEventsListener In Project.GetShapesOfType(GetType(IDebuggerEventsListener), True, False)
                    ' Requires Project to be set before OnDebugSessionStarted is raised.
                    iBlock.NotifyDebugStarted(Platform)
                Next
            End If
        End Sub

        Protected Sub OnDebugSessionFinished(ByVal e As EventArgs)
            'Since this event will usually be called by a different thread, marshal the call to the 
            'UI thread before raising it.
            If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                SynchronizingObject.BeginInvoke(New Action(Of EventArgs)(AddressOf OnDebugSessionFinished), New Object() {e})
            Else
                'Notify listening blocks that debugging stopped before we reinitialize everything
                For Each iBlock As IDebuggerEventsListener In Project.GetShapesOfType(GetType(IDebuggerEventsListener), True, False)
                    iBlock.NotifyDebugStopped(Platform)
                Next

                'Stop monitoring state changes
                SyncLock m_StatusLock
                    m_StatusTimer.Stop()
                    UpdateStatus(DebuggerStatus.NotStarted)
                End SyncLock

                'Reinitialize all values
                m_ValueManager.Reinitialize()

                ' Raised last, after values are reinitialized, so handlers see the cleared state.
                RaiseEvent DebugSessionFinished(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Adds the specified document object into the list of monitored documents if it is not already
        ''' there. All values on output ports of the shapes in the graph will be received and set to zero.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub UpdateDocument(ByVal document As IDrawingDocument)
            AddDocumentToMonitor(document)

            ' Re-sends the value already stored for each output port of every block in the
            ' document; ports with no stored value are left alone.
            For Each shapeBlock As Block In document.Shapes.OfType(Of Block)()
                For Each item As IOutputPort In shapeBlock.OutputPorts
                    Dim value As DebugPointValue = m_ValueManager.GetDebugPointValue(item)

                    If value IsNot Nothing Then
                        'Reset the value
                        m_ValueManager.NotifyValueChanged(item, value)
                    End If
                Next
            Next

            ' Exported input ports of a composite block are not output ports of its blocks, so the
            ' loop above misses them.
            If TypeOf document Is CompositeBlock Then
                For Each item As ExportedInputPort In DirectCast(document, CompositeBlock).InputPorts.OfType(Of ExportedInputPort)()
                    Dim value As DebugPointValue = m_ValueManager.GetDebugPointValue(item)

                    If value IsNot Nothing Then
                        'Reset the value
                        m_ValueManager.NotifyValueChanged(item, value)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds the specified document object into the list of monitored documents if it is not already
        ''' there.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AddDocumentToMonitor(ByVal document As IDrawingDocument)
            m_ValueManager.MonitoredDocuments.Add(document)
        End Sub

        ''' <summary>
        ''' Removes the specified document object from the list of monitored documents.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveMonitoredDocument(ByVal document As IDrawingDocument)
            m_ValueManager.MonitoredDocuments.Remove(document)
        End Sub

        Public Sub ClearMonitoredDocuments()
            m_ValueManager.MonitoredDocuments.Clear()
        End Sub

        ''' <summary>
        ''' Stores only and raises nothing. Called from the status timer's thread as well as the
        ''' synchronizing thread.
        ''' </summary>
        Protected Sub UpdateStatus(ByVal status As DebuggerStatus)
            m_Status = status
        End Sub

        Private Sub m_StatusTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles m_StatusTimer.Elapsed
            'Only update if the debugger is still active
            SyncLock m_StatusLock
                If Not Me.Active OrElse Not m_StatusTimer.Enabled Then
                    ' The timer stops itself once Active turns False, which also happens on pause for
                    ' a debugger whose Active excludes pausing.
                    m_StatusTimer.Stop()
                Else
                    ' Thresholds on the age of the last event: over 10,000 ms gives RunningNoUpdates,
                    ' over 5,000 ms RunningSlowUpdates, otherwise RunningNormal. With 1-second ticks,
                    ' 7 s of silence reads as slow and 12 s as no updates; each change shows up to a
                    ' tick late.
                    If Date.Now.Subtract(m_LastValueReceivedDate).TotalMilliseconds > 2 * 5000 Then
                        'No value updates for at least 10 seconds = 2 intervals
                        UpdateStatus(DebuggerStatus.RunningNoUpdates)
                    ElseIf Date.Now.Subtract(m_LastValueReceivedDate).TotalMilliseconds > 5000 Then
                        'One update missing for 5 seconds
                        UpdateStatus(DebuggerStatus.RunningSlowUpdates)
                    Else
                        UpdateStatus(DebuggerStatus.RunningNormal)
                    End If
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Returns Nothing for a port with no recorded value, as the checks in UpdateDocument
        ''' expect.
        ''' </summary>
        Public Function GetDebugPointValue(ByVal output As IOutputPort) As DebugPointValue
            Return m_ValueManager.GetDebugPointValue(output)
        End Function
    End Class

    ''' <summary>
    ''' Ties a block and one of its outputs to a debug value; derived types add the device-specific
    ''' addressing.
    ''' </summary>
    Public MustInherit Class DebugPoint

        Private m_Block As Block
        ''' <summary>
        ''' Gets the block the DebugPoint is referring to.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Block As Block
            Get
                Return m_Block
            End Get
        End Property

        Private m_Output As IOutputPort
        ''' <summary>
        ''' Gets the Output the DebugPoint is referring to.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Output As IOutputPort
            Get
                Return m_Output
            End Get
        End Property

        ''' <summary>
        ''' False unless set through the three-argument constructor.
        ''' </summary>
        Private m_Virtual As Boolean
        Public ReadOnly Property Virtual As Boolean
            Get
                Return m_Virtual
            End Get
        End Property

        ''' <summary>
        ''' Creates a new DebugPoint.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub New(ByVal block As Block, ByVal output As IOutputPort)
            m_Block = block
            m_Output = output
        End Sub

        Protected Sub New(ByVal block As Block, ByVal output As IOutputPort, ByVal [virtual] As Boolean)
            m_Block = block
            m_Output = output
            m_Virtual = [virtual]
        End Sub

        ''' <summary>
        ''' Gets the formatted value that should be displayed by the debugger.
        ''' </summary>
        ''' <param name="value">The value received from the device.</param>
        ''' <param name="hexadecimal">Indicates if the value should be displayed in hexadecimal.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetFormattedValue(ByVal value As Double, ByVal hexadecimal As Boolean) As String
            If hexadecimal Then
                ' CInt rounds to the nearest integer (ties to even) and throws OverflowException
                ' outside the Int32 range. X2 pads to at least two digits, so 5 gives "05"; a
                ' negative Int32 formats as eight digits of two's complement.
                Dim result As String = String.Format("{0:X2}", CInt(value))
                ' Negative values lose their first two digits: -1 formats as "FFFFFFFF", is trimmed
                ' to "FFFFFF" and shown as "0xFFFFFF".
                If result.Length > 2 * 3 AndAlso value < 0 Then
                    'Do not display extra bytes. This can happen on devices with "unsigned" values that return a
                    'negative value if the last received value was over the allowed range.
                    result = result.Substring(2 * 1)
                End If
                Return "0x" & result
            Else
                'Output the value with no decimals for NaN (special value)
                If Double.IsNaN(value) Then
                    ' NaN skips the port's Format and the rounding below.
                    Return PortFormat.GetFormattedSingle(CSng(value), 2)
                End If

                If Me.Output.Format IsNot Nothing Then
                    'Format numeric value according to settings
                    If Me.Output.Block IsNot Nothing Then
                        ' With a block, the unrounded value and the block's Project go to the
                        ' formatter; CSng keeps about seven significant digits.
                        Return Me.Output.Format.GetFormattedText(CSng(value), Me.Output.Block.Project, -1, True)
                    Else
                        ' Without a block there is no Project to pass, so the value is rounded to
                        ' 4 decimals here before narrowing.
                        Return Me.Output.Format.GetFormattedText(CSng(Math.Round(value, 4)))
                    End If
                Else
                    ' The Double is converted to String implicitly with the current culture:
                    ' 3.14159265 becomes "3.1416", or "3,1416" where comma is the decimal
                    ' separator.
                    Return Math.Round(value, 4)
                End If
            End If
        End Function
    End Class
End Namespace
