Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Shared.IO
Imports Braretix.Shared.Collections

''' <summary>
''' This class represents a in-memory representation of all the information that is available from Bacnet on the current state of an alarm.
''' </summary>
Public MustInherit Class BacnetAlarm

#Region "Private Members"

    Private m_Device As BacnetDevice
    Private m_ObjectIdentifer As ObjectIdentifier
    Private m_EventType As EventType
    Private m_FromState As EventState
    Private m_ToState As EventState
    Private m_AcknowledmentState As AlarmAcknowledgmentState

    ''' <summary>
    ''' MaxValue marks a value that was not supplied or not read. The same marker is used for
    ''' TimeDelay after a read error.
    ''' </summary>
    Private m_Priority As Integer = Integer.MaxValue
    Private m_NotificationClass As UInt32 = UInt32.MaxValue
    Private m_FromStateEventDate As Date
    Private m_EventTimeStamps As Dictionary(Of EventTransitionBits, TimeStamp)
    Private m_ToStateEventDate As Date
    Private m_TimeDelay As UInt32 = UInt32.MaxValue

    Private m_AckedTransitions As BitString(Of EventTransitionBits)

#End Region

#Region "Properties"

    ''' <summary>
    ''' The bacnet device that caused this alarm.
    ''' </summary>
    Public ReadOnly Property Device As BacnetDevice
        Get
            Return m_Device
        End Get
    End Property

    ''' <summary>
    ''' The bacnet object type that generated this alarm.
    ''' </summary>
    Public ReadOnly Property ObjectIdentifier As ObjectIdentifier
        Get
            Return m_ObjectIdentifer
        End Get
    End Property

    ''' <summary>
    ''' The bacnet object created from the object identifier.
    ''' </summary>
    Public ReadOnly Property BacnetObject As StandardBacnetObject
        Get
            Return Me.Device.GetObject(Me.ObjectIdentifier)
        End Get
    End Property

    ''' <summary>
    ''' The type of alarm parameters that are changing state.
    ''' </summary>
    Public ReadOnly Property EventType As EventType
        Get
            Return m_EventType
        End Get
    End Property

    ''' <summary>
    ''' The state the object was in when it triggered an alarm. 
    ''' </summary>
    Public ReadOnly Property FromState As EventState
        Get
            Return m_FromState
        End Get
    End Property

    ''' <summary>
    ''' The state the object transit in when it triggered an event.
    ''' </summary>
    Public ReadOnly Property ToState As EventState
        Get
            Return m_ToState
        End Get
    End Property

    ''' <summary>
    ''' Determines if the alarm has been acknowledged.
    ''' </summary>
    Public ReadOnly Property AcknowledmentState As AlarmAcknowledgmentState
        Get
            Return m_AcknowledmentState
        End Get
    End Property

    ''' <summary>
    ''' The priority of the absence of the poperty in the enrollment summary, this field is set to int.maxvalue to indicate that it should be
    ''' implied from the object itself or is undetermeiable.
    ''' </summary>
    Public ReadOnly Property Priority As Integer
        Get
            Return m_Priority
        End Get
    End Property

    ''' <summary>
    ''' The notification class the object is configured to notify when it changes state,
    ''' Note: This will return a new object everytime you access the property, so retain an instance.
    ''' </summary>
    Public ReadOnly Property NotificationClass As NotificationClass
        Get
            If m_NotificationClass = UInt32.MaxValue Then Return Nothing
            Return Me.Device.GetObject(Of NotificationClass)(CInt(m_NotificationClass))
        End Get
    End Property

    ''' <summary>
    ''' This field is set when the state is toLowNormal, toHign, or toFault and read while in a alarm condition in order to fill the FromState property.
    ''' </summary>
    Public ReadOnly Property FromStateValid As Boolean
        Get
            ' False until EventTimeStamps has been read and ToState is one of the states
            ' handled in SetEventTimeStamps.
            Return FromStateEventDate <> Date.MinValue
        End Get
    End Property

    ''' <summary>
    ''' The date the alarm transited to the current tostate or DateTime.MinValue.
    ''' </summary>
    Public ReadOnly Property FromStateEventDate As Date
        Get
            Return m_FromStateEventDate
        End Get
    End Property

    ''' <summary>
    ''' The date the alarm transited to the current tostate.
    ''' </summary>
    Public ReadOnly Property ToStateEventDate As Date
        Get
            Return m_ToStateEventDate
        End Get
    End Property

    ''' <summary>
    ''' The number of milliseconds the object must be in an alarm condition before it triggers an event.
    ''' </summary>
    Public ReadOnly Property TimeDelay As UInt32
        Get
            Return m_TimeDelay
        End Get
    End Property

    ''' <summary>
    ''' The current present value of the object assosciated with this alarm.
    ''' </summary>
    Public ReadOnly Property PresentValue As Object
        Get
            Return GetPresentValue()
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The enrollment summary carries no from-state. FromState and the event dates are filled
    ''' later from EventTimeStamps.
    ''' </summary>
    Public Sub New(device As BacnetDevice, entry As EnrollmentSummaryEntry)

        m_Device = device
        m_ObjectIdentifer = entry.ObjectIdentifier
        m_EventType = entry.EventType

        'The enrollment summary returns the present state for "fromState" and current state of "toState"

        m_ToState = entry.EventState

        'This information is available if a disirable property is present
        m_Priority = entry.Priority
        m_NotificationClass = entry.NotificationClass

    End Sub

#End Region

#Region "Internal Functions"

    ''' <summary>
    ''' Gets a list of properties of properties that are required to fetch the extra properties of an object within this alarm.
    ''' </summary>
    Friend Overridable Function GetExtraPropertiesToRead(detailLevel As AlarmManagerDetailLevel) As List(Of ObjectPropertyReference)
        ' The base adds acknowledgement and timestamp properties at Basic and TimeDelay at
        ' Exhaustive. Subclasses append their own properties to this list.
        Dim properties As New List(Of ObjectPropertyReference)

        'AckedTransitions and EventTimeStamps are candidate for basic GUI / Exhaustive option.
        If detailLevel >= AlarmManagerDetailLevel.Basic Then

            properties.Add(New ObjectPropertyReference(m_ObjectIdentifer, PropertyIdentifier.AckedTransitions))
            properties.Add(New ObjectPropertyReference(m_ObjectIdentifer, PropertyIdentifier.EventTimeStamps))

        End If

        'Time Delay is a candidate for exhaustive
        If detailLevel = AlarmManagerDetailLevel.Exhaustive Then

            properties.Add(New ObjectPropertyReference(Me.ObjectIdentifier, PropertyIdentifier.TimeDelay))

        End If

        Return properties
    End Function


    ''' <summary>
    ''' Called to set the value of frequested properties after they have been read.
    ''' </summary>
    Friend Overridable Sub SetExtraPropertyValue(propertyReference As ObjectPropertyReference, propertyValue As Object)

        Select Case propertyReference.PropertyIdentifier

            Case PropertyIdentifier.AckedTransitions
                SetAckedTransitions(CType(propertyValue, BitString(Of EventTransitionBits)))

            Case PropertyIdentifier.EventTimeStamps
                SetEventTimeStamps(CType(propertyValue, IEnumerable(Of TimeStamp)))

            Case PropertyIdentifier.TimeDelay
                m_TimeDelay = If(TypeOf propertyValue Is [Error], UInt32.MaxValue, propertyValue)

        End Select

    End Sub

    ''' <summary>
    ''' Gets the present value of this object.
    ''' </summary>
    ''' <returns></returns>
    Protected MustOverride Function GetPresentValue() As Object


    ''' <summary>
    ''' Set the AckedTransitions property and determine acknowledgement state.
    ''' </summary>
    ''' <param name="ackedTransitions">The BitString read from the device</param>
    Private Sub SetAckedTransitions(ackedTransitions As BitString(Of EventTransitionBits))
        m_AckedTransitions = ackedTransitions

        ' Acked only when the alarm is not Normal and both the ToFault and ToOffnormal bits
        ' are set. For example, HighLimit with only {ToOffnormal} set is NotAcked. A Normal
        ' alarm is always NotAcked, whatever bits are set.
        If Me.ToState <> EventState.Normal AndAlso ackedTransitions.Contains(EventTransitionBits.ToFault) AndAlso ackedTransitions.Contains(EventTransitionBits.ToOffnormal) Then

            'Alarm acknowledged.
            m_AcknowledmentState = AlarmAcknowledgmentState.Acked

        Else

            'Alarm not acknowledged.
            m_AcknowledmentState = AlarmAcknowledgmentState.NotAcked

        End If
    End Sub

    ''' <summary>
    ''' Sets the eventtimestamps property and attempt to evaluates the fromstate and fromstatedate property.
    ''' </summary>
    ''' <param name="timeStamps">The array of timestamp of read from the device.</param>
    Private Sub SetEventTimeStamps(timeStamps As IEnumerable(Of TimeStamp))

        'Save the array so we can acknowledge for this event
        Dim ts As List(Of TimeStamp) = New List(Of TimeStamp)(timeStamps)

        'Convert the timestamps to prepare for sorting
        Dim toOffNormal = ts(0).ToSystemDate(False)
        ' Indexes follow the BACnet Event_Time_Stamps order: 0 ToOffnormal, 1 ToFault, 2
        ' ToNormal. At least three entries are required, or indexing throws
        ' ArgumentOutOfRangeException.
        Dim toFault = ts(1).ToSystemDate(False)
        Dim toNormal = ts(2).ToSystemDate(False)

        m_EventTimeStamps = New Dictionary(Of EventTransitionBits, TimeStamp)
        m_EventTimeStamps.Add(EventTransitionBits.ToOffnormal, ts(0))
        m_EventTimeStamps.Add(EventTransitionBits.ToFault, ts(1))
        m_EventTimeStamps.Add(EventTransitionBits.ToNormal, ts(2))

        ' FromState is taken as the later of the two other transitions. For example, ToState
        ' HighLimit with toNormal at 10:00 and toFault at 09:00 gives FromState Normal at
        ' 10:00. Ties go to Normal, or to OffNormal when ToState is Normal. Any other ToState
        ' leaves FromState unset and FromStateEventDate at MinValue, so FromStateValid is
        ' False.
        Select Case ToState
            Case EventState.OffNormal, EventState.HighLimit, EventState.LowLimit, EventState.LifeSafetyAlarm

                'If an alarm is in an off normal state, the ToOffnormal should be the greatest date.
                m_ToStateEventDate = toOffNormal
                m_FromState = If(toNormal >= toFault, EventState.Normal, EventState.Fault)
                m_FromStateEventDate = If(m_FromState = EventState.Normal, toNormal, toFault)

            Case EventState.Fault

                'If an alarm is in fault state, the toFault should be the greatest date.
                m_ToStateEventDate = toFault
                m_FromState = If(toNormal >= toOffNormal, EventState.Normal, EventState.OffNormal)
                m_FromStateEventDate = If(m_FromState = EventState.Normal, toNormal, toOffNormal)

            Case EventState.Normal

                'The normal event state should have the greatest TimeStamp.
                m_ToStateEventDate = toNormal
                m_FromState = If(toOffNormal >= toFault, EventState.OffNormal, EventState.Fault)
                m_FromStateEventDate = If(m_FromState = EventState.OffNormal, toOffNormal, toFault)

        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Acknowledges the alarm
    ''' </summary>
    ''' <param name="source">The string that will be place in the acknowledgement source of the request.</param>
    Public Sub Acknowledge(source As String)

        'Sometimes, we will have to acknowledge more than one state because we cannot be sure of what should be
        'acknowledged. This happens mostly when we have an alarm or a fault that we want to acknowledge

        'Calculate the event state not acknowledged
        Dim stateNotAckBits As New BitString(Of EventTransitionBits)
        ' Start from all three transitions and remove the acknowledged ones. One request is
        ' sent for each bit left. For example, acked {ToNormal} sends Fault and OffNormal
        ' acknowledgements. If a request throws, the remaining bits are not acknowledged.
        stateNotAckBits.AddRange({EventTransitionBits.ToFault, EventTransitionBits.ToNormal, EventTransitionBits.ToOffnormal})

        ' m_AckedTransitions is only set when AckedTransitions was read, at Basic level or
        ' above.
        If m_AckedTransitions IsNot Nothing Then
            For Each bit In m_AckedTransitions
                'Update the state not acknowledged to remove the bit
                stateNotAckBits.Remove(bit)
            Next
        End If

        'The bits remaining need to be acknowledge
        For Each bit In stateNotAckBits

            Select Case bit
                Case EventTransitionBits.ToFault
                    AcknowledgeState(source, EventState.Fault)
                Case EventTransitionBits.ToNormal
                    AcknowledgeState(source, EventState.Normal)
                Case EventTransitionBits.ToOffnormal
                    AcknowledgeState(source, EventState.OffNormal)
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Acknowledges this alarm for the given state.
    ''' </summary>
    ''' <param name="source">The string interpreted as Acknowledgement source of the acknowledge service.</param>
    ''' <param name="state">The state of the object if toNormal, toFault, or toOffnormal</param>
    Protected Overridable Sub AcknowledgeState(source As String, state As EventState)
        Dim acknowledgementService As New AcknowledgeAlarmRequest

        acknowledgementService.ServiceParameters.EventObjectIdentifier = Me.ObjectIdentifier

        'Get the timestamp related to the alarm type
        If Not Me.m_EventTimeStamps Is Nothing Then
            Select Case state
                Case EventState.Fault
                    acknowledgementService.ServiceParameters.TimeStamp = Me.m_EventTimeStamps.Item(EventTransitionBits.ToFault)
                Case EventState.Normal
                    acknowledgementService.ServiceParameters.TimeStamp = Me.m_EventTimeStamps.Item(EventTransitionBits.ToNormal)
                ' OffNormal and every limit state (HighLimit, LowLimit and others) use the
                ' ToOffnormal timestamp, which the analog override relies on.
                Case Else
                    acknowledgementService.ServiceParameters.TimeStamp = Me.m_EventTimeStamps.Item(EventTransitionBits.ToOffnormal)
            End Select
        End If

        acknowledgementService.ServiceParameters.EventStateAcknowledged = state
        ' The acknowledgement time is the local system time.
        acknowledgementService.ServiceParameters.TimeOfAcknowledgment = TimeStamp.FromSystemDate(Date.Now)

        acknowledgementService.ServiceParameters.AcknowledgmentSource = source
        acknowledgementService.ServiceParameters.AcknowledgingProcessIdentifier = 255

        Me.Device.SendRequest(acknowledgementService)
    End Sub

End Class
