Imports System.Drawing
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks
    ''' <summary>
    ''' Represents a block that outputs the Humidity Ratio given the DryBulb temperature, the RelativeHumidity and the Pression.
    ''' </summary>
    <Serializable(), ContextualHelp(564), SinglePlatformRequirement("AdvancedMath")>
    Public Class HumidityRatio

        Inherits Block
        Implements IMeasurementConvertible


#Region "Constructor(s)"

        ''' <summary>
        '''   Initializes a new instance of the <see cref="HumidityRatio" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreatePorts()
            ' The width is set only for new blocks. The serialization constructor does not set it.
            Width = 108
        End Sub

        ''' <summary>
        '''   Initializes a new instance of the <see cref="HumidityRatio" /> class.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The serialization context.</param>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The serialization constructor does not run the parameterless one, so the ports must
            ' be built here too.
            CreatePorts()
        End Sub

#End Region

        ''' <summary>
        ''' Gets the name of the block in the scripts.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Humidity Ratio"
            End Get
        End Property

        ''' <summary>
        ''' Gets the default image of the shape.
        ''' </summary>
        ''' <returns>The default image of the shape.</returns>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("HumidityRatio")
        End Function

        ''' <summary>
        ''' Gets the category of this shape.
        ''' </summary>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Hvac
            End Get
        End Property

        ''' <summary>
        ''' Creates the input and output ports.
        ''' </summary>
        Private Sub CreatePorts()
            ' Humidity gets no unit conversion. Only Temp, Press and the output follow the
            ' measurement system.
            InputPorts.Add(New InputPort(Me, "Humidity", PortType.Numeric, True, 1))
            InputPorts.Add(New InputPort(Me, "Temp", PortType.Numeric, True, 2))
            InputPorts.Add(New InputPort(Me, "Press", PortType.Numeric, True, 3))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

            InputPorts("Temp").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius,
                                           EngineeringUnits.DegreeCelsius, True, False)
            ' Pressure uses millibar as its metric unit, the same as the Press input of the
            ' enthalpy block.
            InputPorts("Press").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.Millibar,
                                           EngineeringUnits.Millibar, True, False)
            ' The output uses the Humidity unit, and the setter below maps it to that group's base
            ' US unit.
            OutputPorts(0).Configuration.UnitConversion =
                 New PortUnitConversionInfo(EngineeringUnits.GramsOfWaterPerKilogramDryAir,
                                            EngineeringUnits.GramsOfWaterPerKilogramDryAir, False, True)
        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        ''' <returns>The cloned shape.</returns>
        Public Overrides Function Clone() As Shape
            Dim newShape As New HumidityRatio
            ' The ports come from the new instance's constructor; only the shape properties are
            ' copied.
            CopyShapeProperties(newShape)
            Return newShape
        End Function
#Region "IMeasurementConvertible Implementation"

        ''' <summary>
        ''' This is private, so it is reachable only through IMeasurementConvertible. Outside a
        ''' project it reports Metric.
        ''' </summary>
        Private Property UnitMeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                Return If(Project IsNot Nothing, Project.MeasurementSystem, MeasurementSystem.Metric)
            End Get
            Set
                InputPorts("Temp").Configuration.UnitConversion.ChangeMeasurementSystem(Value)
                InputPorts("Press").Configuration.UnitConversion.ChangeMeasurementSystem(Value)
                OutputPorts(0).Configuration.UnitConversion.ChangeMeasurementSystem(Value)

                ' The format starts from the Humidity unit. The US branch replaces it with the
                ' base US unit of its group.
                Dim unitFormat As New EngineeringUnitsFormat(EngineeringUnits.GramsOfWaterPerKilogramDryAir)
                If Value = MeasurementSystem.US Then
                    OutputPorts(0).Format = New EngineeringUnitsFormat(unitFormat.Units.Group.BaseUsUnit)
                Else
                    OutputPorts(0).Format = unitFormat
                End If
            End Set
        End Property

#End Region

    End Class
End Namespace
