Imports System
Imports System.Collections.ObjectModel
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus

''' <summary>
''' This class represents a multistate alarm on a bacnet device. Multistate values are enumerations.
''' </summary>
Public Class BacnetMultiStateAlarm
    Inherits BacnetAlarm

#Region "Private Members"

    ''' <summary>
    ''' UInt32.MaxValue marks a present value that was not read, meaning the detail level was
    ''' below Basic.
    ''' </summary>
    Private m_PresentValue As UInt32 = UInt32.MaxValue
    Private m_StateTexts As New List(Of String)
    Private m_AlarmStates As New List(Of UInt32)
    Private m_FaultStates As New List(Of UInt32)

#End Region

#Region "Properties"

    ''' <summary>
    ''' The present value of the multistate object this alarm reported. The value is the state text.
    ''' </summary>
    Public ReadOnly Property PresentValue As String
        Get

            ' States are numbered from 1, so state N maps to StateTexts(N - 1). With texts
            ' {"Off", "Low", "High"}, a value of 3 returns "High". A value of 0, 4 or the
            ' unread marker UInt32.MaxValue returns the number as text.
            If m_PresentValue > 0 AndAlso Me.StateTexts.Count >= m_PresentValue Then
                Return Me.StateTexts(CInt(m_PresentValue - 1))
            Else
                Return m_PresentValue.ToString
            End If

        End Get
    End Property

    ''' <summary>
    ''' The present value of the multistate object this alamr reported.
    ''' </summary>
    Public ReadOnly Property PresentValueNumeric As UInt32
        Get
            Return m_PresentValue
        End Get
    End Property

    ''' <summary>
    ''' The state texts that the multistate object defines.
    ''' </summary>
    Public ReadOnly Property StateTexts As ReadOnlyCollection(Of String)
        Get
            Return m_StateTexts.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' A list of numerical states for the multistate object that may trigger the alarm.
    ''' </summary>
    Public ReadOnly Property AlarmStates As ReadOnlyCollection(Of UInt32)
        Get
            Return m_AlarmStates.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' For each of the states that may trigger the alarm, this returns the state text.
    ''' </summary>
    Public ReadOnly Property AlarmStateTexts As ReadOnlyCollection(Of String)
        Get
            Dim states As New List(Of String)

            For Each st In Me.AlarmStates
                ' States outside 1..StateTexts.Count are skipped, so this list can be shorter
                ' than AlarmStates and its indexes need not line up with it. With no state
                ' texts read, the list is empty.
                If st > 0 AndAlso Me.StateTexts.Count >= st Then
                    states.Add(Me.StateTexts(CInt(st - 1)))
                End If
            Next

            Return states.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' A list of numerical states for the multistate object that may trigger a fault on the alarm.
    ''' </summary>
    Public ReadOnly Property FaultStates As ReadOnlyCollection(Of UInt32)
        Get
            Return m_FaultStates.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' For each of the states that may trigger a fault on the alarm, this returns the state text.
    ''' </summary>
    Public ReadOnly Property FaultStateTexts As ReadOnlyCollection(Of String)
        Get
            Dim states As New List(Of String)

            For Each st In Me.FaultStates
                If st > 0 AndAlso Me.StateTexts.Count >= st Then
                    states.Add(Me.StateTexts(CInt(st - 1)))
                End If
            Next

            Return states.AsReadOnly
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(device As BacnetDevice, entry As EnrollmentSummaryEntry)
        MyBase.New(device, entry)

    End Sub

#End Region

#Region "Base Override"

    Friend Overrides Function GetExtraPropertiesToRead(detailLevel As AlarmManagerDetailLevel) As List(Of ObjectPropertyReference)

        Dim properties As List(Of ObjectPropertyReference) = MyBase.GetExtraPropertiesToRead(detailLevel)

        If detailLevel >= AlarmManagerDetailLevel.Basic Then

            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.PresentValue))

        End If

        ' State texts, alarm values and fault values are read only at Exhaustive. Without the
        ' state texts, the *Texts properties are empty and PresentValue shows the number.
        If detailLevel = AlarmManagerDetailLevel.Exhaustive Then

            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.StateText))
            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.AlarmValues))
            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.FaultValues))

        End If

        Return properties
    End Function

    Friend Overrides Sub SetExtraPropertyValue(propertyReference As ObjectPropertyReference, propertyValue As Object)

        Select Case propertyReference.PropertyIdentifier

            Case PropertyIdentifier.PresentValue
                If Not TypeOf propertyValue Is [Error] Then
                    m_PresentValue = CType(propertyValue, UInt32)
                End If

            Case PropertyIdentifier.StateText
                If Not TypeOf propertyValue Is [Error] Then
                    ' AddRange appends. Each alarm instance is filled once per refresh,
                    ' because the manager builds new alarm objects every time.
                    m_StateTexts.AddRange(CType(propertyValue, IEnumerable(Of String)))
                End If

            Case PropertyIdentifier.AlarmValues
                ' The device may answer with a list or a single value. A single value is
                ' stored as a one-item list, and an error leaves the list empty.
                If TypeOf propertyValue Is IEnumerable Then
                    m_AlarmStates.AddRange(CType(propertyValue, IEnumerable(Of UInt32)))
                Else
                    If Not TypeOf propertyValue Is [Error] Then
                        m_AlarmStates.Add(CType(propertyValue, UInt32))
                    End If
                End If

            Case PropertyIdentifier.FaultValues
                If TypeOf propertyValue Is IEnumerable Then
                    m_FaultStates.AddRange(CType(propertyValue, IEnumerable(Of UInt32)))
                Else
                    If Not TypeOf propertyValue Is [Error] Then
                        m_FaultStates.Add(CType(propertyValue, UInt32))
                    End If
                End If

            Case Else
                MyBase.SetExtraPropertyValue(propertyReference, propertyValue)

        End Select

    End Sub

#End Region

    Protected Overrides Function GetPresentValue() As Object
        Return Me.PresentValue
    End Function
End Class
