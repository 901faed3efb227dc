Imports System.Drawing
Imports System.Threading.Tasks
Imports Braretix.Gpl.Model.Debug

Namespace Shapes.Blocks
    ''' <summary>
    ''' Represents a composite block that allow to monitor variables in live charts during debug.
    ''' </summary>
    <Serializable(), ContextualHelp(297)>
    Public Class LiveTrendLog

        Inherits CompositeBlock

        Implements IDebuggerEventsListener

#Region "LiveTrendLogValueReceived"

        ''' <summary>
        ''' Called when a live trend log value has been received.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">The event args.</param>
        Public Delegate Sub LiveTrendLogValueReceivedEventHandler(sender As Object, e As LiveTrendLogValueReceivedEventArgs)

        '''<summary>
        '''Called when a live trend log value has been received.
        '''</summary>
        Public Event LiveTrendLogValueReceived As LiveTrendLogValueReceivedEventHandler

#End Region

#Region "Shape Implementation"

        ''' <summary>
        ''' Gets the name of the block in the scripts.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Live Trend Log"
            End Get
        End Property

        ''' <summary>
        ''' Gets the default image of the shape.
        ''' </summary>
        ''' <returns>The default image of the shape.</returns>
        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("LiveTrendLog")
        End Function

#Region "Properties"

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property LogIntervalProperty As IntegerProperty
            Get
                Return CType(Properties("LogInterval"), IntegerProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the interval between each live log.
        ''' </summary>
        <ComponentModel.Description("The minimum time interval, in milliseconds, between two log values."),
            ComponentModel.Category("Design"),
            ComponentModel.DefaultValue(1000)>
        Public Property LogInterval As Integer
            Get
                Return LogIntervalProperty.Value
            End Get
            Set
                ' Values below 200 ms throw, but 200 itself is accepted.
                If Value < 200 Then
                    Throw New ArgumentException("The value must be greater than 200 milliseconds.")
                End If
                LogIntervalProperty.Value = Value
            End Set
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property TimeBaseLogProperty As BooleanProperty
            Get
                Return CType(Properties("TimeBaseLog"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets whether to display the log using time base instead of x-y values.
        ''' </summary>
        ''' <value><c>true</c> to display time base log; otherwise <c>false</c>.</value>
        <ComponentModel.Description("Whether to display the log using time base instead of x-y values."),
            ComponentModel.Category("Design"),
            ComponentModel.DefaultValue(True)>
        Public Property TimeBaseLog As Boolean
            Get
                Return TimeBaseLogProperty.Value
            End Get
            Set
                TimeBaseLogProperty.Value = Value
            End Set
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property NumberOfInputsProperty As IntegerProperty
            Get
                Return CType(Properties("NumberOfInputs"), IntegerProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the number of Y inputs to display.
        ''' </summary>
        <ComponentModel.Description("The number of Y inputs to display. Must be a number between 1 and 4."),
            ComponentModel.Category("Design"),
            ComponentModel.DefaultValue(1)>
        Public Property NumberOfInputs As Integer
            Get
                Return NumberOfInputsProperty.Value
            End Get
            Set
                ' Values from 1 to 4 map to the input names YValue or Y1..Y4 built in
                ' CreateBlocks.
                If Value < 1 OrElse Value > 4 Then
                    Throw New ArgumentException("The NumberOfInputs must be between 1 and 4.")
                End If
                NumberOfInputsProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating whether this block shape can reduce the number of ports for debug.
        ''' </summary>
        ''' <returns><b>true</b> if the block is able to optimize the debug; otherwise, <b>false</b>.</returns>
        Public Overrides ReadOnly Property CanOptimizeDebugging As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Create the ShapeProperty of this shape.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New IntegerProperty("LogInterval", 1000, 1000))
            Properties.Add(New BooleanProperty("TimeBaseLog", True, True))
            Properties.Add(New IntegerProperty("NumberOfInputs", 1, 1))
        End Sub

#End Region

        ''' <summary>
        ''' The fields below hold runtime debug state only. After deserialization they start at
        ''' their defaults, and m_YValues is rebuilt by CreateBlocks.
        ''' </summary>
        <NonSerialized()>
        Private m_LastLogDate As Date
        <NonSerialized()>
        Private m_NumberOfInputs As Integer
        <NonSerialized()>
        Private m_WaitMode As ValueWaitMode
        <NonSerialized()>
        Private m_XValue As Double
        <NonSerialized()>
        Private m_YValues() As Double

#Region "Constructor(s)"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="LiveTrendLog"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreateBlocks()
            Width = 120
        End Sub

        ''' <summary>
        '''   Initializes a new instance of the <see cref="LiveTrendLog" /> class.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The serialization context.</param>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

#End Region

        ''' <summary>
        ''' Create the blocks composing this LiveTrendLog block.
        ''' </summary>
        Public Sub CreateBlocks()
            ' The state is captured before Shapes and InputPorts are cleared, and restored once
            ' the inner blocks are rebuilt.
            Dim state As New BlockState(Me)

            Shapes.Clear()
            InputPorts.Clear()

            Dim inputList As New List(Of String)
            ' In time-base mode there is no X input, and logging waits only for the Y values.
            If Not TimeBaseLog Then
                inputList.Add("XValue")
            End If

            ' A single input is named YValue, not Y1. UpdateDebugValue relies on this and indexes
            ' it as 0 without parsing the name.
            If NumberOfInputs = 1 Then
                inputList.Add("YValue")
            Else
                For i = 1 To NumberOfInputs
                    inputList.Add("Y" & i)
                Next
            End If

            Dim loc As Integer = 0
            For Each aInputName In inputList

                ' Each input is routed through an Add with a 0 constant into a Monitor. Rows are
                ' 120 apart, so the third row sits at y = 360.
                Dim exportedInput = CreateExportedInput(aInputName, PortType.Numeric, New Point(120, 120 + loc))
                Dim add As New Add
                add.Name = "Add for " & aInputName
                add.Location = New Point(264, loc + 96)
                Dim constant As New InternalConstantNumeric(0.0)
                constant.Location = New Point(120, loc + 132)
                Dim monitor As New Monitor
                monitor.Location = New Point(408, 120 + loc)
                Shapes.Add(add)
                Shapes.Add(constant)
                Shapes.Add(monitor)
                CreateLink(exportedInput, add.InputPorts.Item(0))
                CreateLink(constant.OutputPorts.Item(0), add.InputPorts.Item(1))
                CreateLink(add.OutputPorts.Item(0), monitor.InputPorts.Item(0))
                loc += 120
            Next

            ' ReDim drops any earlier values. NaN marks a Y value not yet received, and the array
            ' length always equals NumberOfInputs.
            ReDim m_YValues(NumberOfInputs - 1)
            For index As Integer = 0 To m_YValues.Length - 1
                m_YValues(index) = Double.NaN
            Next
            state.Restore(Me)
        End Sub

        ''' <summary>
        ''' Called when a property of a shape has changed.
        ''' </summary>
        ''' <param name="prop">The modified property.</param>
        ''' <param name="oldValue">The old value.</param>
        ''' <param name="newValue">The new value.</param>
        Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
            ' Only the two structural properties rebuild the inner blocks; a LogInterval change is
            ' read at each use instead.
            If prop Is TimeBaseLogProperty Then
                'The structure has changed, so readjust.
                CreateBlocks()
            ElseIf prop Is NumberOfInputsProperty Then
                CreateBlocks()
            End If

        End Sub


        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        ''' <returns>The cloned shape.</returns>
        Public Overrides Function Clone() As Shape
            Dim newShape As New LiveTrendLog
            CopyShapeProperties(newShape)
            Return newShape
        End Function

        ''' <summary>
        ''' Use debug to change input values from buttons, switches, sliders, etc.
        ''' </summary>
        ''' <param name="input">The input.</param>
        ''' <param name="value">The value.</param>
        Public Sub UpdateDebugValue(input As IInputPort, value As Double)
            ' An X value always overwrites the previous one, even if it arrives before the pending
            ' Y values.
            If input.Name.StartsWith("X") Then
                m_XValue = value
                m_WaitMode = m_WaitMode Or ValueWaitMode.ReceivedX
            ElseIf (m_WaitMode And ValueWaitMode.ReceivedY) = 0 Then
                If NumberOfInputs = 1 Then
                    m_YValues(0) = value
                    m_WaitMode = m_WaitMode Or ValueWaitMode.ReceivedY
                Else
                    ' For example, the name "Y3" gives "3" - 1 = 2, the third slot.
                    Dim index As Integer = CInt(input.Name.Substring(1) - 1)
                    m_YValues(index) = value

                    Dim isStillWaiting As Boolean = False
                    For Each yValue In m_YValues
                        ' A debug value that is itself NaN counts as missing, so that set never
                        ' completes.
                        If Double.IsNaN(yValue) Then
                            isStillWaiting = True
                        End If
                    Next
                    If Not isStillWaiting Then
                        'Received all
                        m_WaitMode = m_WaitMode Or ValueWaitMode.ReceivedY
                    End If
                End If
            End If

            ' In x-y mode both X and Y are needed. In time-base mode a complete set of Y values is
            ' enough.
            If m_WaitMode = ValueWaitMode.BothReceived OrElse (TimeBaseLog AndAlso (m_WaitMode And ValueWaitMode.ReceivedY) = ValueWaitMode.ReceivedY) Then
                'we wait at least the log interval between two logged values.
                If Date.Now.Subtract(m_LastLogDate).TotalMilliseconds > LogInterval Then
                    ' If the interval has not elapsed, the set is still reset below, so the sample
                    ' is dropped rather than queued.
                    m_LastLogDate = Date.Now
                    ' Handlers get the m_YValues array itself, which is refilled with NaN right
                    ' after they return. Any handler that keeps the values must copy them first.
                    OnLiveTrendLogValueReceived(New LiveTrendLogValueReceivedEventArgs(m_XValue, m_YValues))
                End If
                'Reset the values and the wait mode.
                For i As Integer = 0 To m_YValues.Length - 1
                    m_YValues(i) = Double.NaN
                Next
                m_WaitMode = ValueWaitMode.NoneReceived
            End If
        End Sub

        ''' <summary>
        ''' Called when a live trend log value has been received.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnLiveTrendLogValueReceived(e As LiveTrendLogValueReceivedEventArgs)
            RaiseEvent LiveTrendLogValueReceived(Me, e)
        End Sub

        ''' <summary>
        ''' Refreshes the debug values of the inputs while debug is active.
        ''' </summary>
        Private Sub RefreshDebugValues()
            ' Inputs without an incoming link, or without a debug value yet, are skipped on this
            ' pass.
            For Each input As IInputPort In InputPorts
                Dim incomingLink As Link = input.GetIncomingLink()

                If incomingLink IsNot Nothing Then
                    Dim debugValue As DebugPointValue = Project.DevicePlatform.Debugger.GetDebugPointValue(incomingLink.FromPort)

                    If debugValue IsNot Nothing Then
                        UpdateDebugValue(input, debugValue.NumericValue)
                    End If
                End If
            Next

            ' Polling reschedules itself only while the debugger is active. The continuation may
            ' run on a thread-pool thread, so handlers that touch Windows Forms controls must
            ' marshal to the UI thread.
            If Project.DevicePlatform.Debugger.Active Then
                System.Threading.Tasks.Task.Delay(LogInterval).ContinueWith(Sub() RefreshDebugValues())
            End If
        End Sub

#Region "IDebuggerEventsListener Implementation"

        ''' <summary>
        ''' Called when debug is started.
        ''' </summary>
        ''' <param name="platform">The platform affected by the event.</param>
        Private Sub IDebuggerEventsListener_NotifyDebugStarted(platform As Platforms.Platform) Implements IDebuggerEventsListener.NotifyDebugStarted
            ' The first poll comes one LogInterval after debug starts. NotifyDebugStopped does
            ' nothing, because polling ends by itself once Active is false.
            System.Threading.Tasks.Task.Delay(LogInterval).ContinueWith(Sub() RefreshDebugValues())
        End Sub

        ''' <summary>
        ''' Called when debug is stopped.
        ''' </summary>
        ''' <param name="platform">The platform affected by the event.</param>
        Private Sub IDebuggerEventsListener_NotifyDebugStopped(platform As Platforms.Platform) Implements IDebuggerEventsListener.NotifyDebugStopped
        End Sub

#End Region

        ''' <summary>
        ''' These are bit flags: BothReceived is 3, meaning ReceivedX (1) plus ReceivedY (2).
        ''' </summary>
        Private Enum ValueWaitMode
            NoneReceived = 0
            ReceivedX = 1
            ReceivedY = 2
            BothReceived = ReceivedX Or ReceivedY
        End Enum
    End Class

    Public Class LiveTrendLogValueReceivedEventArgs

        Inherits System.EventArgs

        Private m_XValue As Double
        Private m_YValues() As Double

        ''' <summary>
        ''' Gets the x value of the live log.
        ''' </summary>
        ''' <value>The x value.</value>
        Public ReadOnly Property XValue As Double
            Get
                Return m_XValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the y values of the live log.
        ''' </summary>
        ''' <value>The y values.</value>
        Public ReadOnly Property YValues As Double()
            Get
                Return m_YValues
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="LiveTrendLogValueReceivedEventArgs"/> class.
        ''' </summary>
        ''' <param name="xValue">The x value.</param>
        ''' <param name="yValues">The y values.</param>
        Public Sub New(xValue As Double, yValues As Double())
            m_XValue = xValue
            ' The array is stored as given, not copied.
            m_YValues = yValues
        End Sub

    End Class

End Namespace
