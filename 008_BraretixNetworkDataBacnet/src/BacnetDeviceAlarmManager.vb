Imports System.Collections.ObjectModel
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Shared.Collections

''' <summary>
''' Handles fetching and caching alarms for a Bacnet Device.
''' </summary>
Public Class BacnetDeviceAlarmManager

#Region "Private Members"

    Private m_Device As BacnetDevice
    Private m_ReadPropertyHelper As ReadPropertyHelper

    Private m_Alarms As List(Of BacnetAlarm)

    ''' <summary>
    ''' Exhaustive is the default, so every extra property is read unless a lower level is set
    ''' before refreshing.
    ''' </summary>
    Private m_DetailLevel As AlarmManagerDetailLevel = AlarmManagerDetailLevel.Exhaustive

#End Region

#Region "Properties"

    ''' <summary>
    ''' The bacnet device this object looks at.
    ''' </summary>
    Public ReadOnly Property Device As BacnetDevice
        Get
            Return m_Device
        End Get
    End Property

    ''' <summary>
    ''' The list of alarms found on the bacnet device.
    ''' </summary>
    Public ReadOnly Property Alarms As ReadOnlyCollection(Of BacnetAlarm)
        Get
            Return m_Alarms.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Gets the bacnet read property helper used to efficiently read alarms.
    ''' </summary>
    Private ReadOnly Property ReadPropertyHelper As ReadPropertyHelper
        Get

            If m_ReadPropertyHelper Is Nothing Then

                ' Created on first use and reused for every later refresh of this device.
                m_ReadPropertyHelper = New BacnetReadPropertyHelper(m_Device)

            End If

            Return m_ReadPropertyHelper

        End Get
    End Property

    ''' <summary>
    ''' The level of information that the Alarm Tool must fetch when listing alarms.
    ''' </summary>
    Public Property DetailLevel As AlarmManagerDetailLevel
        Get
            Return m_DetailLevel
        End Get
        Set(value As AlarmManagerDetailLevel)
            m_DetailLevel = value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of a device alarm manager for the given Bacnet Device.
    ''' </summary>
    ''' <param name="device">The bacnet device for which to monitor alarms.</param>
    Public Sub New(device As BacnetDevice)
        m_Device = device
        m_Alarms = New List(Of BacnetAlarm)
    End Sub

#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Refreshes the required list of alarm for the device and their extra properties.
    ''' </summary>
    Public Sub RefreshAlarmList()
        ' The new list replaces m_Alarms only after every read succeeds. If a request throws,
        ' Alarms keeps the previous result.
        Dim newAlarmList As New List(Of BacnetAlarm)

        'From normal state don't get acknowlede alarms
        'From offnormal state get everything
        ReadAlarms(EnrollmentSummaryEventStateFilter.Active, AlarmAcknowledgmentState.All, newAlarmList)
        ReadAlarms(EnrollmentSummaryEventStateFilter.Normal, AlarmAcknowledgmentState.NotAcked, newAlarmList)

        'Get missing properties.
        Dim propertiesAssociations As Dictionary(Of ObjectPropertyReference, BacnetAlarm) = New Dictionary(Of ObjectPropertyReference, BacnetAlarm)

        For Each alarm In newAlarmList
            For Each prop In alarm.GetExtraPropertiesToRead(DetailLevel)
                ' Each property reference maps to exactly one owning alarm. Dictionary.Add
                ' throws ArgumentException if an equal reference is already present.
                propertiesAssociations.Add(prop, alarm)
            Next
        Next

        'Read only what you need to display the alarms
        Dim readProperties = Me.ReadPropertyHelper.ReadObjectProperties(propertiesAssociations.Keys)

        For Each keyValuePair In readProperties
            ' The owner is found by the returned key, so the helper must return the same
            ' references that were requested.
            propertiesAssociations.Item(keyValuePair.Key).SetExtraPropertyValue(keyValuePair.Key, keyValuePair.Value)
        Next

        Me.m_Alarms = newAlarmList
    End Sub


    ''' <summary>
    ''' Gets a sorted list of bacnet alarm from the device.
    ''' </summary>
    ''' <param name="filter">How to sort the list.</param>
    ''' <returns>A list of bacnet alarms matching the sorting.</returns>
    Public Function GetFilteredAlarms(filter As BacnetAlarmFilter) As List(Of BacnetAlarm)
        Dim sortedList As New List(Of BacnetAlarm)

        For Each alarm In Me.Alarms
            ' AcknowledmentState is computed only when AckedTransitions was read, at Basic
            ' level and above. Below that, every alarm keeps the field's default. Filter
            ' values not listed here give an empty list.
            Select Case filter
                Case BacnetAlarmFilter.All
                    sortedList.Add(alarm)
                Case BacnetAlarmFilter.ActiveUnacknowledged
                    If alarm.ToState <> EventState.Normal AndAlso alarm.AcknowledmentState = AlarmAcknowledgmentState.NotAcked Then
                        sortedList.Add(alarm)
                    End If

                Case BacnetAlarmFilter.InactiveUnacknowledged
                    If alarm.ToState = EventState.Normal AndAlso alarm.AcknowledmentState = AlarmAcknowledgmentState.NotAcked Then
                        sortedList.Add(alarm)
                    End If
                Case BacnetAlarmFilter.ActiveAcknowledged
                    If alarm.ToState <> EventState.Normal AndAlso alarm.AcknowledmentState = AlarmAcknowledgmentState.Acked Then
                        sortedList.Add(alarm)
                    End If

            End Select
        Next

        Return sortedList
    End Function


#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Gets a list of alarm of a certain state and acknowledgement from a device.
    ''' </summary>
    ''' <param name="eventState">The flavor of alarms to request.</param>
    ''' <param name="acknowledgementState">The acknowledgement flavor of alarm to request.</param>
    ''' <param name="alarms">A reference to the list that should be filled with the bacnet alarms.</param>
    Private Sub ReadAlarms(eventState As EnrollmentSummaryEventStateFilter, acknowledgementState As AlarmAcknowledgmentState, alarms As List(Of BacnetAlarm))
        Dim summaryService As New GetEnrollmentSummaryRequest
        summaryService.ServiceParameters.AcknowledgmentFilter = acknowledgementState
        summaryService.ServiceParameters.EventStateFilter = eventState

        ' DirectCast throws InvalidCastException if the device answers with any other response
        ' type.
        Dim summaryAnswer = DirectCast(m_Device.SendRequest(summaryService), GetEnrollmentSummarySuccessResponse)

        For Each enrollmentEntry In summaryAnswer.ServiceResponse.Entries
            Dim alarm As BacnetAlarm
            Select Case enrollmentEntry.ObjectIdentifier.ObjectType
                Case ObjectType.BinaryInput, ObjectType.BinaryOutput, ObjectType.BinaryValue
                    'This is a binary object.
                    alarm = New BacnetBinaryAlarm(Me.Device, enrollmentEntry)

                Case ObjectType.MultiStateInput, ObjectType.MultiStateOutput, ObjectType.MultiStateValue
                    'This is a multistate object
                    alarm = New BacnetMultiStateAlarm(Me.Device, enrollmentEntry)

                ' Any type that is not binary or multi-state, including non-analog types,
                ' becomes an analog alarm.
                Case Else 'Analog alarm
                    'This is an analog object or unknown.
                    alarm = New BacnetAnalogAlarm(Me.Device, enrollmentEntry)

            End Select

            alarms.Add(alarm)
        Next
    End Sub

#End Region

End Class
