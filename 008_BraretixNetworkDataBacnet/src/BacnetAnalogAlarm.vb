Imports Braretix.Network.Data.Bacnet.BcpProtocol.Services
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus

''' <summary>
''' Alarm for analog objects, and also for any object type the manager does not treat as binary
''' or multi-state. Extra details depend on the detail level used at refresh.
''' </summary>
Public Class BacnetAnalogAlarm
    Inherits BacnetAlarm

#Region "Private Members"

    ''' <summary>
    ''' NaN marks a value that was not read at the chosen detail level or that the device
    ''' reported as an error.
    ''' </summary>
    Private m_PresentValue As Single = Single.NaN
    Private m_Units As Unit
    Private m_HighLimitEnabled As Boolean
    Private m_HighLimit As Single = Single.NaN
    Private m_LowLimitEnabled As Boolean
    Private m_LowLimit As Single = Single.NaN
    Private m_Deadband As Single = Single.NaN

#End Region

#Region "Properties"

    ''' <summary>
    ''' The present value of the analog object when the alarm was reported.
    ''' </summary>
    Public ReadOnly Property PresentValue As Single
        Get
            Return m_PresentValue
        End Get
    End Property

    ''' <summary>
    ''' The measurement units of the analog object.
    ''' </summary>
    Public ReadOnly Property Units As Unit
        Get
            Return m_Units
        End Get
    End Property

    ''' <summary>
    ''' Determines if the high limit is enabled on the analog object.
    ''' </summary>
    Public ReadOnly Property HighLimitEnabled As Boolean
        Get
            Return m_HighLimitEnabled
        End Get
    End Property

    ''' <summary>
    ''' The high limit of the analog object.
    ''' </summary>
    Public ReadOnly Property HighLimit As Single
        Get
            Return m_HighLimit
        End Get
    End Property

    ''' <summary>
    ''' Determines if the low limit is enabled on the analog object.
    ''' </summary>
    Public ReadOnly Property LowLimitEnabled As Boolean
        Get
            Return m_LowLimitEnabled
        End Get
    End Property

    ''' <summary>
    ''' The low limit of the analog object.
    ''' </summary>
    Public ReadOnly Property LowLimit As Single
        Get
            Return m_LowLimit
        End Get
    End Property

    ''' <summary>
    ''' The value that the present value shall exceed before a NORMALIZE alarm is generated. On an alarm condition, the present value shall change by at least the amount of deadband.
    ''' </summary>
    ''' <remarks>
    ''' ASHRAE Std 135-2011 - CP-GR3.1.3.1.1
    ''' </remarks>
    Public ReadOnly Property Deadband As Single
        Get
            Return m_Deadband
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(device As BacnetDevice, entry As EnrollmentSummaryEntry)
        MyBase.New(device, entry)

        ' Units starts as NoUnits, so it has a value even when the Units property is not read
        ' (below Exhaustive).
        m_Units = UnitsManager.GetUnit(EngineeringUnits.NoUnits)

    End Sub

#End Region

#Region "Base Override"

    Friend Overrides Function GetExtraPropertiesToRead(detailLevel As AlarmManagerDetailLevel) As List(Of ObjectPropertyReference)

        Dim properties As List(Of ObjectPropertyReference) = MyBase.GetExtraPropertiesToRead(detailLevel)

        ' The base list comes first, so base properties are always read with these.
        ' PresentValue is read at Basic and above; units, limits and deadband only at
        ' Exhaustive.
        If detailLevel >= AlarmManagerDetailLevel.Basic Then

            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.PresentValue))

        End If

        If detailLevel = AlarmManagerDetailLevel.Exhaustive Then

            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.Units))
            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.LimitEnable))
            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.HighLimit))
            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.LowLimit))
            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.Deadband))

        End If

        Return properties
    End Function

    Friend Overrides Sub SetExtraPropertyValue(propertyReference As ObjectPropertyReference, propertyValue As Object)

        Select Case propertyReference.PropertyIdentifier

            Case PropertyIdentifier.PresentValue
                ' PresentValue is read at Basic level and above; below that it stays NaN.
                m_PresentValue = CType(If(TypeOf propertyValue Is [Error], Single.NaN, propertyValue), Single)

            Case PropertyIdentifier.Units
                ' If the device returns an error for Units, NoUnits is used, so Units matches
                ' the value set in the constructor.
                Dim engUnits As EngineeringUnits = CType(If(TypeOf propertyValue Is [Error], EngineeringUnits.NoUnits, propertyValue), EngineeringUnits)
                m_Units = UnitsManager.GetUnit(engUnits)

            Case PropertyIdentifier.LimitEnable
                ' On an error both enable flags keep their previous value, False unless set
                ' before.
                If Not TypeOf propertyValue Is [Error] Then
                    m_LowLimitEnabled = CType(propertyValue, BitString(Of LimitEnable)).Contains(LimitEnable.LowLimitEnable)
                    m_HighLimitEnabled = CType(propertyValue, BitString(Of LimitEnable)).Contains(LimitEnable.HighLimitEnable)
                End If

            Case PropertyIdentifier.HighLimit
                ' An error becomes NaN, the same value used when the limit was never read.
                ' Otherwise the Object is converted to Single implicitly.
                m_HighLimit = If(TypeOf propertyValue Is [Error], Single.NaN, propertyValue)

            Case PropertyIdentifier.LowLimit
                m_LowLimit = If(TypeOf propertyValue Is [Error], Single.NaN, propertyValue)

            Case PropertyIdentifier.Deadband
                m_Deadband = If(TypeOf propertyValue Is [Error], Single.NaN, propertyValue)

            Case Else
                MyBase.SetExtraPropertyValue(propertyReference, propertyValue)

        End Select

    End Sub

    ''' <summary>
    ''' Analog objects report OffNormal as HighLimit or LowLimit, so a request to acknowledge
    ''' OffNormal is turned into one of those. When the object is not Normal now, its current
    ''' ToState is acknowledged directly. Otherwise HighLimit is tried first, and if that
    ''' request throws, LowLimit is sent. An exception from the LowLimit request reaches the
    ''' caller. Fault and Normal pass through unchanged.
    ''' </summary>
    Protected Overrides Sub AcknowledgeState(source As String, state As EventState)

        If state = EventState.OffNormal AndAlso Me.ToState <> EventState.Normal Then

            'Should be easy to acknowledge only one alarm if we acknowledge the current state of the object.
            MyBase.AcknowledgeState(source, Me.ToState)

        ElseIf state = EventState.OffNormal Then

            'Acknowledge high limit by default
            Try
                MyBase.AcknowledgeState(source, EventState.HighLimit)
            Catch ex As Exception

                'If high limit cannot be acknowledged, try low limit
                MyBase.AcknowledgeState(source, EventState.LowLimit)

            End Try

        Else

            MyBase.AcknowledgeState(source, state)

        End If

    End Sub

#End Region

    Protected Overrides Function GetPresentValue() As Object
        Return Me.PresentValue
    End Function
End Class
