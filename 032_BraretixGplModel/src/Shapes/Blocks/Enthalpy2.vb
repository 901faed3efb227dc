Imports System.Drawing
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks
    ''' <summary>
    ''' Represents a block that outputs the Enthalpy on its output, given the Relative Humidity, the DryBulb Temperature and the Pression.
    ''' </summary>
    ''' <remarks>
    ''' This block is basically a renamed "Enthalpy" block. It has been done to allow the similar Enthalpy block to be used in 
    ''' archived projects from Niagara GPL. This block should NOT be used in new projects (the Enthalpy block should be used instead)
    ''' </remarks>
    <Serializable(), ContextualHelp(123), SinglePlatformRequirement("AdvancedMath")>
    Public Class Enthalpy2

        Inherits Block
        Implements IMeasurementConvertible

        ''' <summary>
        ''' Gets the name of the block in the scripts.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Scripts name this block exactly like the Enthalpy block it replaces in archived
                ' projects, so keep this string as "Enthalpy".
                Return "Enthalpy"
            End Get
        End Property

        ''' <summary>
        ''' Gets the default image of the shape.
        ''' </summary>
        ''' <returns>The default image of the shape.</returns>
        Protected Overrides Function InternalGetImage() As Image
            ' Reuses the Enthalpy image so both blocks look the same on the canvas.
            Return Shape.GetBlockImage("Enthalpy")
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
        '''   Initializes a new instance of the <see cref="Enthalpy2" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreatePorts()
        End Sub

        ''' <summary>
        '''   Initializes a new instance of the <see cref="Enthalpy2" /> class.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The serialization context.</param>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The serialization constructor does not run the parameterless one, so it must build
            ' the ports too.
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Creates the input and output ports.
        ''' </summary>
        Private Sub CreatePorts()
            ' Humidity gets no unit conversion, so its value passes through unchanged in both
            ' measurement systems.
            InputPorts.Add(New InputPort(Me, "Humidity", PortType.Numeric, True, 1))
            InputPorts.Add(New InputPort(Me, "Temp", PortType.Numeric, True, 2))
            InputPorts.Add(New InputPort(Me, "Press", PortType.Numeric, True, 3))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

            InputPorts("Temp").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius,
                                           EngineeringUnits.DegreeCelsius, True, False)
            InputPorts("Press").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.Millibar,
                                           EngineeringUnits.Millibar, True, False)
            OutputPorts(0).Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.EnthalpyBtuLb,
                                           EngineeringUnits.EnthalpyBtuLb, False, True)
        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        ''' <returns>The cloned shape.</returns>
        Public Overrides Function Clone() As Shape
            Dim newShape As New Enthalpy2
            ' The ports come from the new instance's own constructor; only the shape properties
            ' are copied from this one.
            CopyShapeProperties(newShape)
            Return newShape
        End Function

#Region "IMeasurementConvertible implementation"

        ''' <summary>
        ''' This is private, so callers reach it only through IMeasurementConvertible. Outside a
        ''' project it reports Metric.
        ''' </summary>
        Private Property UnitMeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                Return If(Project IsNot Nothing, Project.MeasurementSystem, MeasurementSystem.Metric)
            End Get
            Set
                ' Every converted port is switched before the output format is rebuilt, so the
                ' unit and the format stay in step.
                InputPorts("Temp").Configuration.UnitConversion.ChangeMeasurementSystem(Value)
                InputPorts("Press").Configuration.UnitConversion.ChangeMeasurementSystem(Value)
                OutputPorts(0).Configuration.UnitConversion.ChangeMeasurementSystem(Value)

                ' The format starts from the BTU/lb unit. The US branch swaps it for the base US
                ' unit of that unit's group.
                Dim unitFormat As New EngineeringUnitsFormat(EngineeringUnits.EnthalpyBtuLb)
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
