Imports System.Drawing
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks
    ''' <summary>
    ''' Represents a block that outputs the Relative Humitidy given the DryBulb Temperature, the Pression and the enthalpy.
    ''' </summary>
    <Serializable(), ContextualHelp(596), SinglePlatformRequirement("AdvancedMath")>
    Public Class RelativeHumidity

        Inherits Block
        Implements IMeasurementConvertible


#Region "Constructor(s)"

        ''' <summary>
        '''   Initializes a new instance of the <see cref="RelativeHumidity" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreatePorts()
            ' The width is set only for new blocks. The serialization constructor does not set it.
            Width = 120
        End Sub

        ''' <summary>
        '''   Initializes a new instance of the <see cref="RelativeHumidity" /> class.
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
                Return "Relative Humidity"
            End Get
        End Property

        ''' <summary>
        ''' Gets the default image of the shape.
        ''' </summary>
        ''' <returns>The default image of the shape.</returns>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("Dewpoint")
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
            ' The ports are added as Temp, Press, Enthalpy, but the trailing numbers run 1, 3, 2.
            ' Keep each number with its port when reordering.
            InputPorts.Add(New InputPort(Me, "Temp", PortType.Numeric, True, 1))
            InputPorts.Add(New InputPort(Me, "Press", PortType.Numeric, True, 3))
            InputPorts.Add(New InputPort(Me, "Enthalpy", PortType.Numeric, True, 2))
            ' The output gets no unit conversion, because a percentage is the same in both
            ' measurement systems.
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))


            InputPorts("Temp").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius,
                                           EngineeringUnits.DegreeCelsius, True, False)
            InputPorts("Press").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.Millibar,
                                           EngineeringUnits.Millibar, True, False)
            ' The enthalpy input uses the same BTU/lb unit as the enthalpy blocks' output ports.
            InputPorts("Enthalpy").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.EnthalpyBtuLb,
                                           EngineeringUnits.EnthalpyBtuLb, True, False)
        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        ''' <returns>The cloned shape.</returns>
        Public Overrides Function Clone() As Shape
            Dim newShape As New RelativeHumidity
            CopyShapeProperties(newShape)
            Return newShape
        End Function

#Region "IMeasurementConvertible implementation"

        Private Property UnitMeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                ' This is private, so it is reachable only through IMeasurementConvertible.
                ' Outside a project it reports Metric.
                Return If(Project IsNot Nothing, Project.MeasurementSystem, MeasurementSystem.Metric)
            End Get
            Set
                InputPorts("Temp").Configuration.UnitConversion.ChangeMeasurementSystem(Value)
                InputPorts("Press").Configuration.UnitConversion.ChangeMeasurementSystem(Value)
                InputPorts("Enthalpy").Configuration.UnitConversion.ChangeMeasurementSystem(Value)
                ' The output format is PercentHumidity whichever measurement system is set.
                OutputPorts(0).Format = New EngineeringUnitsFormat(EngineeringUnits.PercentRelativeHumidity)
            End Set
        End Property

#End Region

    End Class
End Namespace
