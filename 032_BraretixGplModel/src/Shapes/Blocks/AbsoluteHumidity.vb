' Defines a numeric HVAC block with Humidity and Temp inputs and one Output port, whose unit
' handling follows the project's measurement system. Both constructors call CreatePorts, so new,
' deserialized and cloned blocks all get the same ports and conversion settings. The Temp input
' converts from a source unit chosen by the measurement system into fixed Celsius. The output
' keeps grams of water per kilogram of dry air as its source and lets its target unit follow the
' system. The MeasurementSystem setter applies a system change to both conversions and replaces
' the output format.
Namespace Shapes.Blocks

    ''' <summary>
    ''' Absolute Humidity block
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(651)> _
    <SinglePlatformRequirement("AdvancedMath")> _
    Public Class AbsoluteHumidity
        Inherits Block
        Implements IMeasurementConvertible

#Region "Block Overrides"

        ''' <summary>
        ''' Gets the programmatic name of the block.
        ''' </summary>
        ''' <value>The programmatic name of the block.</value>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Absolute Humidity"
            End Get
        End Property

        ''' <summary>
        ''' Gets the block's image
        ''' </summary>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("Dewpoint")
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
            Me.Width = 120
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' Ports are built after the base has restored its state, so this path gives the same
            ' three ports as New(). Width is not set here.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Humidity", PortType.Numeric, True, 1))
            Me.InputPorts.Add(New InputPort(Me, "Temp", PortType.Numeric, True, 2))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

            ' Here the source unit is chosen by the system and the target is fixed.
            ' ChangeMeasurementSystem swaps the Celsius source for the temperature group's base SI
            ' or US unit, while the block keeps receiving Celsius. In metric both ends are
            ' Celsius, so the multiplier is Scale/Scale = 1 and the offset is (Offset -
            ' Offset)/Scale = 0.
            Me.InputPorts("Temp").Configuration.UnitConversion = New PortUnitConversionInfo(Braretix.Network.Data.Units.EngineeringUnits.TemperatureDegreeCelsius, Braretix.Network.Data.Units.EngineeringUnits.TemperatureDegreeCelsius, True, False)

            ' The roles are reversed here: the source stays fixed, and only the target unit is
            ' swapped for the group's base unit when the system changes.
            Me.OutputPorts(0).Configuration.UnitConversion = New PortUnitConversionInfo(Braretix.Network.Data.Units.EngineeringUnits.GramsOfWaterPerKilogramDryAir, Braretix.Network.Data.Units.EngineeringUnits.GramsOfWaterPerKilogramDryAir, False, True)
        End Sub

#End Region

#Region "Cloning"

        Public Overrides Function Clone() As Shape
            Dim copy As New AbsoluteHumidity
            ' Starts from a new instance, so the ports come from CreatePorts rather than being
            ' copied; shape state is then copied from this block.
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
                'When the measurement system change for a project, we must set the unit for each unit converstion selection on the block according to that measurement system.
                Me.InputPorts("Temp").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                ' Temp is found by name and Output by index 0. Renaming the "Temp" port, or adding
                ' an output ahead of this one, makes these lookups miss.
                Me.OutputPorts(0).Configuration.UnitConversion.ChangeMeasurementSystem(value)

                ' Values Output
                Dim temperature_output_format As New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.GramsOfWaterPerKilogramDryAir)
                ' The branch reads the getter (the project's system, or Metric when Project is
                ' Nothing) rather than value. Under US the format uses the base US unit of the
                ' same unit group.
                If MeasurementSystem = Braretix.Network.Data.MeasurementSystem.US Then
                    Me.OutputPorts(0).Format = New EngineeringUnitsFormat(temperature_output_format.Units.Group.BaseUsUnit)
                Else
                    Me.OutputPorts(0).Format = temperature_output_format
                End If

            End Set
        End Property

#End Region
    End Class

End Namespace
