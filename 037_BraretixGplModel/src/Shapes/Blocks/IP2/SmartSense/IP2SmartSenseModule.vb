' Adds IP2 alarm-limit inputs to the SmartSense module. CreateInputPorts builds a high limit, a
' low limit and a deadband port for each sensor in AlarmLimitSensors. The four
' Update...AlarmInputPorts overrides run the base update first and then set those ports as
' program-only or not. The IsAlarm... functions and GetInputResourceFromPort recognise the ports
' by comparing references against the named input ports.
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense

Namespace Shapes.Blocks.IP2.SmartSense

    ''' <summary>
    ''' Represents a SmartSense (BLE room device) module on an IP2 controller: the IP module, whose
    ''' index takes IP2 SmartSense module resources.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2"),
    SinglePlatformRequirement("Template:SmartSenseModule")>
    Public Class IP2SmartSenseModule
        Inherits SmartSenseModule

        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2SmartSenseModuleResource)
            End Get
        End Property

        Public Sub New()
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Clone builds a fresh module and copies shape properties into it, so only what
        ''' CopyShapeProperties copies carries over.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim clonedModule As New IP2SmartSenseModule()
            CopyShapeProperties(clonedModule)
            Return clonedModule
        End Function

        ''' <summary>
        ''' The alarm setpoint of the IP module becomes a high limit, a low limit and a deadband on IP2,
        ''' one set per sensor with alarms. They are hidden, like the base alarm inputs.
        ''' </summary>
        Protected Overrides Sub CreateInputPorts()
            ' The base ports are created first, so the limit ports follow them in InputPorts. Each
            ' name joins a sensor and a suffix, such as "CO2AlarmDeadband", and four sensors times
            ' three suffixes give twelve ports.
            MyBase.CreateInputPorts()
            For Each sensor In AlarmLimitSensors
                For Each suffix In {"AlarmHighLimit", "AlarmLowLimit", "AlarmDeadband"}
                    Dim limitPort As New InputPort(Me, sensor & suffix, PortType.Analog)
                    Me.InputPorts.Add(limitPort)
                    limitPort.Visible = False
                    ' The ports start hidden and program-only. Only the Update overrides later
                    ' clear program-only, when a sensor and its alarms are both supported.
                    limitPort.SetProgramOnly(True)
                Next
            Next
        End Sub

        Protected Overrides Sub UpdateSpaceTempAlarmInputPorts(spaceTempSupported As Boolean, alarmsSupported As Boolean)
            MyBase.UpdateSpaceTempAlarmInputPorts(spaceTempSupported, alarmsSupported)
            ' The limit ports are enabled only when both flags are True; a supported sensor with
            ' unsupported alarms keeps them program-only.
            UpdateAlarmLimitInputPorts("SpaceTemp", spaceTempSupported AndAlso alarmsSupported)
        End Sub

        Protected Overrides Sub UpdateHumidityAlarmInputPorts(humiditySupported As Boolean, alarmsSupported As Boolean)
            MyBase.UpdateHumidityAlarmInputPorts(humiditySupported, alarmsSupported)
            UpdateAlarmLimitInputPorts("Humidity", humiditySupported AndAlso alarmsSupported)
        End Sub

        Protected Overrides Sub UpdateCO2AlarmInputPorts(co2Supported As Boolean, alarmsSupported As Boolean)
            MyBase.UpdateCO2AlarmInputPorts(co2Supported, alarmsSupported)
            UpdateAlarmLimitInputPorts("CO2", co2Supported AndAlso alarmsSupported)
        End Sub

        Protected Overrides Sub UpdateLuxLevelAlarmInputPorts(luxLevelSupported As Boolean, alarmsSupported As Boolean)
            MyBase.UpdateLuxLevelAlarmInputPorts(luxLevelSupported, alarmsSupported)
            UpdateAlarmLimitInputPorts("LuxLevel", luxLevelSupported AndAlso alarmsSupported)
        End Sub

        Private Sub UpdateAlarmLimitInputPorts(sensor As String, supported As Boolean)
            For Each suffix In {"AlarmHighLimit", "AlarmLowLimit", "AlarmDeadband"}
                ' A lookup that yields Nothing, or a port that is not an InputPort, is skipped.
                Dim limitPort = TryCast(Me.InputPorts(sensor & suffix), InputPort)
                If limitPort IsNot Nothing Then limitPort.SetProgramOnly(Not supported)
            Next
        End Sub

        Public Function IsAlarmHighLimitInputPort(port As Port) As Boolean
            Return IsAlarmLimitInputPort(port, "AlarmHighLimit")
        End Function

        Public Function IsAlarmLowLimitInputPort(port As Port) As Boolean
            Return IsAlarmLimitInputPort(port, "AlarmLowLimit")
        End Function

        Public Function IsAlarmDeadbandInputPort(port As Port) As Boolean
            Return IsAlarmLimitInputPort(port, "AlarmDeadband")
        End Function

        Private Function IsAlarmLimitInputPort(port As Port, suffix As String) As Boolean
            ' A Nothing port always gives False. Otherwise the match is by reference, so a port
            ' with the same name on another module does not count.
            Return AlarmLimitSensors.Any(Function(sensor) port IsNot Nothing AndAlso port Is Me.InputPorts(sensor & suffix))
        End Function

        ''' <summary>
        ''' The limit ports belong to the input resource of their sensor, as the alarm setpoint does.
        ''' </summary>
        Public Overrides Function GetInputResourceFromPort(port As Port) As Configuration.IP.SmartSense.SmartSenseObjectResource
            For Each sensor In AlarmLimitSensors
                ' Uses the same reference test as IsAlarmLimitInputPort, across all three suffixes
                ' for this sensor.
                If {"AlarmHighLimit", "AlarmLowLimit", "AlarmDeadband"}.Any(Function(suffix) port IsNot Nothing AndAlso port Is Me.InputPorts(sensor & suffix)) Then
                    ' The limit port is swapped for its sensor's alarm setpoint port before the
                    ' base lookup; for "HumidityAlarmDeadband" the base resolves
                    ' "HumidityAlarmSetpoint".
                    Return MyBase.GetInputResourceFromPort(CType(Me.InputPorts(sensor & "AlarmSetpoint"), Port))
                End If
            Next
            ' Any other port, including Nothing, goes to the base unchanged.
            Return MyBase.GetInputResourceFromPort(port)
        End Function

        ''' <summary>
        ''' The order here sets the creation order of the limit ports. Each entry must match the
        ''' sensor prefix of the base ports, since "AlarmSetpoint" is looked up under it.
        ''' </summary>
        Private Shared ReadOnly AlarmLimitSensors As String() = {"SpaceTemp", "Humidity", "CO2", "LuxLevel"}

    End Class

End Namespace
