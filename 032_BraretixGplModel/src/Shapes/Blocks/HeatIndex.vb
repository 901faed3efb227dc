Imports System.Drawing
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks
    ''' <summary>
    ''' Represents a block that calculates the Heat Index.
    ''' </summary>
    <Serializable(), ContextualHelp(547), SinglePlatformRequirement("AdvancedMath")>
    Public Class HeatIndex

        Inherits Block
        Implements IMeasurementConvertible


#Region "Constructor(s)"

        ''' <summary>
        '''   Initializes a new instance of the <see cref="HeatIndex" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreatePorts()
        End Sub

        ''' <summary>
        '''   Initializes a new instance of the <see cref="HeatIndex" /> class.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The serialization context.</param>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The serialization constructor does not run the parameterless one, so it must build
            ' the ports too.
            CreatePorts()
        End Sub

#End Region

        ''' <summary>
        ''' Gets the name of the block in the scripts.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Heat Index"
            End Get
        End Property

        ''' <summary>
        ''' Gets the default image of the shape.
        ''' </summary>
        ''' <returns>The default image of the shape.</returns>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("HeatIndex")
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
            ' Humidity gets no unit conversion, so it is read the same way in both measurement
            ' systems.
            InputPorts.Add(New InputPort(Me, "Humidity", PortType.Numeric, True, 1))
            InputPorts.Add(New InputPort(Me, "Temp", PortType.Numeric, True, 2))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

            InputPorts("Temp").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius,
                                           EngineeringUnits.DegreeCelsius, True, False)
            ' The output is a temperature with the same unit pair as Temp, so it follows the same
            ' measurement system as the input.
            OutputPorts(0).Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius,
                                           EngineeringUnits.DegreeCelsius, False, True)
        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        ''' <returns>The cloned shape.</returns>
        Public Overrides Function Clone() As Shape
            Dim newShape As New HeatIndex
            ' The ports come from the new instance's constructor; only the shape properties are
            ' copied.
            CopyShapeProperties(newShape)
            Return newShape
        End Function

#Region "IMeasurementConvertible implementation"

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
                OutputPorts(0).Configuration.UnitConversion.ChangeMeasurementSystem(Value)

                ' The US format is derived from the base US unit of the Celsius unit's group
                ' rather than being named directly.
                Dim unitFormat As New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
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
