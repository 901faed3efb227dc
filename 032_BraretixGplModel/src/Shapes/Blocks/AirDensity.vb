' Defines an HVAC block that takes Humidity, Temp and Press inputs and yields one numeric Output,
' converting units according to the project's measurement system. Both constructors call
' CreatePorts, so deserialized and cloned blocks get the same ports and conversions. Temp and
' Press convert from source units chosen by the system into fixed Celsius and kilopascals. The
' output converts from fixed kilograms per cubic metre into a target unit chosen by the system.
' The MeasurementSystem setter applies a system change to all three conversions and then sets the
' output display format to match.
Namespace Shapes.Blocks

    ''' <summary>
    ''' Air Density block
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(656)> _
    <SinglePlatformRequirement("AdvancedMath")> _
    Public Class AirDensity
        Inherits Block
        Implements IMeasurementConvertible

#Region "Block Overrides"

        ''' <summary>
        ''' Gets the programmatic name of the block.
        ''' </summary>
        ''' <value>The programmatic name of the block.</value>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Air Density"
            End Get
        End Property

        ''' <summary>
        ''' Gets the block's image
        ''' </summary>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("Enthalpy")
        End Function


        ''' <summary>
        ''' Gets the category of the block.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                ' place all h/w blocks in the hvac category
                Return BlockCategory.Hvac
            End Get
        End Property

#End Region


#Region " Constructors "

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' Rebuilds the ports after the base state is restored. Neither constructor sets Width,
            ' so this block keeps whatever width the base gives it.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Humidity", PortType.Numeric, True, 1))
            Me.InputPorts.Add(New InputPort(Me, "Temp", PortType.Numeric, True, 2))
            Me.InputPorts.Add(New InputPort(Me, "Press", PortType.Numeric, True, 3))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

            Me.InputPorts("Temp").Configuration.UnitConversion = New PortUnitConversionInfo(Braretix.Network.Data.Units.EngineeringUnits.TemperatureDegreeCelsius, Braretix.Network.Data.Units.EngineeringUnits.TemperatureDegreeCelsius, True, False)

            ' As with Temp, only the source unit follows the system, and the block always receives
            ' kilopascals. In metric, source and target are the same unit, giving a multiplier of
            ' 1 and an offset of 0.
            Me.InputPorts("Press").Configuration.UnitConversion = New PortUnitConversionInfo(Braretix.Network.Data.Units.EngineeringUnits.PressureKilopascals, Braretix.Network.Data.Units.EngineeringUnits.PressureKilopascals, True, False)

            ' The pounds-per-cubic-foot target is only a starting value. With autoSelectTarget
            ' True, ChangeMeasurementSystem and GetConversionMultiplier replace it with the
            ' density group's base SI or US unit whenever the group defines one.
            Me.OutputPorts(0).Configuration.UnitConversion = New PortUnitConversionInfo(Braretix.Network.Data.Units.EngineeringUnits.KilogramsPerCubicMeter, Braretix.Network.Data.Units.EngineeringUnits.PoundsMassPerCubicFoot, False, True)
        End Sub

#End Region

#Region "Cloning"

        Public Overrides Function Clone() As Shape
            Dim copy As New AirDensity
            ' The fresh instance gets its ports from CreatePorts, and CopyShapeProperties then
            ' carries over this block's shape state.
            Me.CopyShapeProperties(copy)
            Return copy
        End Function

#End Region


#Region "IMeasurementConvertible Implementation"

        Private Property MeasurementSystem() As Braretix.Network.Data.MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                If Me.Project IsNot Nothing Then
                    Return Me.Project.MeasurementSystem
                Else
                    Return Braretix.Network.Data.MeasurementSystem.Metric
                End If
            End Get
            Set(ByVal value As Braretix.Network.Data.MeasurementSystem)
                ' When the measurement system changes for a project, the Output unit conversion must set the unit according to the new measurement system.
                Me.InputPorts("Temp").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                ' Ports are looked up by name, so the "Temp" and "Press" strings must match the
                ' ones used in CreatePorts.
                Me.InputPorts("Press").Configuration.UnitConversion.ChangeMeasurementSystem(value)

                ' Index 0 is the only output port added by CreatePorts.
                Me.OutputPorts(0).Configuration.UnitConversion.ChangeMeasurementSystem(value)

                ' Values Output
                If MeasurementSystem = Braretix.Network.Data.MeasurementSystem.US Then
                    ' The format is named by an explicit unit in each branch. The test reads the
                    ' getter (the project's system, or Metric without a project), not value.
                    Me.OutputPorts(0).Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.PoundsMassPerCubicFoot)
                Else
                    Me.OutputPorts(0).Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.KilogramsPerCubicMeter)
                End If
            End Set
        End Property

#End Region
    End Class

End Namespace
