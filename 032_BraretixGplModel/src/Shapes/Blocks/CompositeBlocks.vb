' Defines two blocks for the block-diagram model. WetBulb is a composite block that builds an
' inner network: the exported Temp input goes through a conversion and a clamp, the exported
' Humidity input goes through a clamp, both feed an inner WetBulbInternal, and its result is
' converted back before reaching the exported Output. The MeasurementSystem property sets both
' conversions, and each path that changes it applies the factors again. PidLoop reuses DualPid but
' replaces its ports with an input, a setpoint, an enable and one output, and reports the low-side
' roles as absent. Both types rebuild their internal structure in the deserialization constructor
' as well as in the default one.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Constants

Namespace Shapes.Blocks
#Region "Dewpoint Block"

    <Serializable> <ContextualHelp(127)> <SinglePlatformRequirement("Lon")>
    Public Class WetBulb
        Inherits CompositeBlock
        Implements IMeasurementConvertible

        ''' <summary>
        ''' Kept as fields so AssignMeasurementUnitParameter can retune them later. Being
        ''' NonSerialized, they are Nothing until CreateBlocks runs, and that includes the time
        ''' after deserialization.
        ''' </summary>
        <NonSerialized> Private m_InputConversion As Conversion
        <NonSerialized> Private m_OutputConversion As Conversion

#Region " IMeasurementSystem Members "

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Wet Bulb"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("Dewpoint")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Hvac
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MeasurementSystemProperty As IntegerProperty
            Get
                ' Backing store for MeasurementSystem, added in CreateProperties. The enum is held
                ' there as an integer.
                Return CType(Properties.Item("MeasurementSystem"), IntegerProperty)
            End Get
        End Property

        <Browsable(False)>
        Public Property MeasurementSystem As Braretix.Network.Data.MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                Return CType(MeasurementSystemProperty.Value, Braretix.Network.Data.MeasurementSystem)
            End Get
            Set(ByVal Value As Braretix.Network.Data.MeasurementSystem)
                MeasurementSystemProperty.Value = CInt(Value)
                ' Retunes the two conversions at once to match the new value.
                AssignMeasurementUnitParameter()
            End Set
        End Property

#End Region

        Public Sub New()
            CreateBlocks()
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The conversion fields are not serialized, so the inner network is built again here
            ' after the base restores saved properties. The final AssignMeasurementUnitParameter
            ' call then uses the restored MeasurementSystem.
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Data path: Temp goes to m_InputConversion, then the temperature Limit, then the
        ''' WetBulbInternal Temp input. Humidity goes to the humidity Limit, then the
        ''' WetBulbInternal Humidity input. The WetBulbInternal Output goes to m_OutputConversion
        ''' and then to the exported Output. Points and rectangles only place shapes on the canvas.
        ''' </summary>
        Public Sub CreateBlocks()
            Dim new_gpl_dewpoint As New WetBulbInternal()
            Dim temperature_setpoint_fahrenheit As New Limit
            Dim temperature_upper_limit As New InternalConstantNumeric
            Dim temperature_lower_limit As New InternalConstantNumeric
            Dim humidity_setpoint_percent As New Limit
            Dim humidity_upper_limit As New InternalConstantNumeric
            Dim humidity_lower_limit As New InternalConstantNumeric

            m_InputConversion = New Conversion
            m_OutputConversion = New Conversion

            CreateExportedInput("Humidity", PortType.Numeric, New Point(252, 408), True)
            CreateExportedInput("Temp", PortType.Numeric, New Point(24, 288), True)
            CreateExportedOutput("Output", PortType.Numeric, New Point(816, 336), True)

            CreateLink(new_gpl_dewpoint.OutputPorts.Item("Output"), m_OutputConversion.InputPorts.Item("Input"))
            CreateLink(temperature_setpoint_fahrenheit.OutputPorts.Item("Output"), new_gpl_dewpoint.InputPorts.Item("Temp"))
            CreateLink(temperature_upper_limit.OutputPorts.Item("Output"), temperature_setpoint_fahrenheit.InputPorts.Item("High"))
            CreateLink(temperature_lower_limit.OutputPorts.Item("Output"), temperature_setpoint_fahrenheit.InputPorts.Item("Low"))
            CreateLink(humidity_setpoint_percent.OutputPorts.Item("Output"), new_gpl_dewpoint.InputPorts.Item("Humidity"))
            CreateLink(humidity_upper_limit.OutputPorts.Item("Output"), humidity_setpoint_percent.InputPorts.Item("High"))
            CreateLink(humidity_lower_limit.OutputPorts.Item("Output"), humidity_setpoint_percent.InputPorts.Item("Low"))
            CreateLink(m_InputConversion.OutputPorts.Item("Output"), temperature_setpoint_fahrenheit.InputPorts.Item("Input"))
            CreateLink(m_OutputConversion.OutputPorts.Item("Output"), OutputPorts.Item("Output"))
            CreateLink(InputPorts.Item("Humidity"), humidity_setpoint_percent.InputPorts.Item("Input"))
            CreateLink(InputPorts.Item("Temp"), m_InputConversion.InputPorts.Item("Input"))

            new_gpl_dewpoint.Bounds = New Rectangle(516, 312, 96, 60)
            temperature_setpoint_fahrenheit.Bounds = New Rectangle(348, 264, 96, 72)
            ' The temperature Limit gets 130 on High and 32 on Low, a range given in Fahrenheit
            ' because the input conversion runs ahead of it.
            temperature_upper_limit.SingleValue = CType(130, Single)
            temperature_upper_limit.Bounds = New Rectangle(252, 300, 48, 12)
            temperature_lower_limit.SingleValue = CType(32, Single)
            temperature_lower_limit.Bounds = New Rectangle(252, 312, 48, 12)
            humidity_setpoint_percent.Bounds = New Rectangle(348, 384, 96, 72)
            ' The humidity Limit gets 100 on its High input.
            humidity_upper_limit.SingleValue = CType(100, Single)
            humidity_upper_limit.Bounds = New Rectangle(252, 420, 48, 12)
            humidity_lower_limit.Bounds = New Rectangle(252, 432, 48, 12)
            m_InputConversion.Bounds = New Rectangle(120, 264, 96, 48)
            m_OutputConversion.Bounds = New Rectangle(648, 312, 96, 48)

            Shapes.Add(new_gpl_dewpoint)
            Shapes.Add(temperature_setpoint_fahrenheit)
            Shapes.Add(temperature_upper_limit)
            Shapes.Add(temperature_lower_limit)
            Shapes.Add(humidity_setpoint_percent)
            Shapes.Add(humidity_upper_limit)
            Shapes.Add(humidity_lower_limit)
            Shapes.Add(m_InputConversion)
            Shapes.Add(m_OutputConversion)

            ' This call must come after the conversions are created, or the null guards would skip
            ' them and leave their default settings.
            AssignMeasurementUnitParameter()
        End Sub

        Protected Overrides Sub CreateProperties()
            ' Default 0 selects the converting branch of AssignMeasurementUnitParameter.
            Properties.Add(New IntegerProperty("MeasurementSystem", 0, 0))
        End Sub

        Public Overrides Function Clone() As Shape
            ' The new instance gets its own inner blocks from its constructor, and only shape
            ' properties are copied onto it.
            Dim copy As New WetBulb
            CopyShapeProperties(copy)
            Return copy
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            ' A reference comparison, so it also catches changes made through the property object
            ' itself, not only through the MeasurementSystem setter.
            If prop Is MeasurementSystemProperty Then
                AssignMeasurementUnitParameter()
            End If
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub

        Private Sub AssignMeasurementUnitParameter()
            ' With value 0, the input is multiplied by 1.8 and 32 is added after scaling, so 20
            ' becomes 68. The output subtracts 32 before scaling by 5/9, so 68 becomes 20. The
            ' inner block therefore always works in Fahrenheit.
            If MeasurementSystem = 0 Then
                ' Guards cover calls made while the fields are still Nothing, before CreateBlocks
                ' has assigned them.
                If Not m_InputConversion Is Nothing Then
                    m_InputConversion.Multiplier = 1.8
                    m_InputConversion.Divider = 1
                    m_InputConversion.Offset = 32
                    m_InputConversion.OffsetProcessing = OffsetProcessing.After
                End If
                If Not m_OutputConversion Is Nothing Then
                    m_OutputConversion.Multiplier = 5
                    m_OutputConversion.Divider = 9
                    m_OutputConversion.Offset = -32
                    m_OutputConversion.OffsetProcessing = OffsetProcessing.Before
                End If
            Else
                ' Any other value passes readings through unchanged. OffsetProcessing is left as
                ' it was, since with a zero offset the order does not matter.
                If Not m_InputConversion Is Nothing Then
                    m_InputConversion.Multiplier = 1
                    m_InputConversion.Divider = 1
                    m_InputConversion.Offset = 0
                End If
                If Not m_OutputConversion Is Nothing Then
                    m_OutputConversion.Multiplier = 1
                    m_OutputConversion.Divider = 1
                    m_OutputConversion.Offset = 0
                End If
            End If
        End Sub

    End Class

#End Region

#Region "PID LOOP Block"

    <Serializable> <ContextualHelp(113)> <SinglePlatformRequirement("Lon")>
    Public Class PidLoop
        Inherits DualPid

        <NonSerialized> Private m_ResourceManagementEnabled As Boolean = True

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                If Not Document Is Nothing Then
                    ' Index 0 gives "Pid 1". Without a document there is no index to use, so the
                    ' plain name is returned.
                    Return "Pid " & (Index + 1)
                Else
                    Return "Pid"
                End If
            End Get
        End Property

        ''' <summary>
        ''' These overrides map DualPid's port roles onto this block's port set, which has a single
        ''' setpoint.
        ''' </summary>
        <Browsable(False)> _
        Public Overrides ReadOnly Property InputInput() As InputPort
            Get
                Return CType(InputPorts.Item("Input"), InputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property HighSetpointInput() As InputPort
            Get
                Return CType(InputPorts.Item("SetPoint"), InputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property LowSetpointInput() As InputPort
            Get
                ' This block has no low setpoint, so callers get Nothing for the low side;
                ' LowValueOutput does the same.
                Return Nothing
            End Get
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property EnabledInput() As InputPort
            Get
                Return CType(InputPorts.Item("Enabled"), InputPort)
            End Get
        End Property


        <Browsable(False)> _
        Public Overrides ReadOnly Property LowValueOutput() As OutputPort
            Get
                Return Nothing
            End Get
        End Property


        <Browsable(False)> _
        Public Overrides ReadOnly Property HighValueOutput() As OutputPort
            Get
                Return CType(OutputPorts.Item("Output"), OutputPort)
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Clearing first means only the ports added below remain, replacing any ports the
            ' DualPid base created.
            InputPorts.Clear()
            OutputPorts.Clear()

            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 1))
            InputPorts.Add(New InputPort(Me, "Setpoint", PortType.Numeric, True, 2))
            InputPorts.Add(New InputPort(Me, "Enabled", PortType.Numeric, False, CType(3, Byte)))

            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
        End Sub

        Public Overrides Function Clone() As Shape
            ' The constructor builds the ports, and CopyShapeProperties then carries the property
            ' values across.
            Dim Copy As New PidLoop
            CopyShapeProperties(Copy)
            Return Copy
        End Function
    End Class

#End Region

End Namespace
