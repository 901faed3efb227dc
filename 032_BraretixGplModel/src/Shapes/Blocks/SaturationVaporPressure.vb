Imports System.Drawing
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks
    ''' <summary>
    ''' Represents a Saturation Vapor Pressure block.
    ''' </summary>
    <Serializable(), ContextualHelp(597), SinglePlatformRequirement("AdvancedMath")>
    Public Class SaturationVaporPressure

        Inherits Block
        Implements IMeasurementConvertible

#Region "Constructor(s)"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SaturationVaporPressure" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreatePorts()
            ' The width is set only for new blocks. The serialization constructor leaves it alone.
            Width = 156
        End Sub

        ''' <summary>
        '''   Initializes a new instance of the <see cref="SaturationVaporPressure" /> class.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The serialization context.</param>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The ports are not built by the base constructor, so a deserialized block needs this
            ' call as well.
            CreatePorts()
        End Sub

#End Region

        ''' <summary>
        ''' Gets the name of the block in the scripts.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Saturation Vapor Pressure"
            End Get
        End Property

        ''' <summary>
        ''' Gets the default image of the shape.
        ''' </summary>
        ''' <returns>The default image of the shape.</returns>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("VaporPressure")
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
            InputPorts.Add(New InputPort(Me, "Temp", PortType.Numeric, True, 1))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

            InputPorts("Temp").Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius,
                                           EngineeringUnits.DegreeCelsius, True, False)
            ' Unlike the other HVAC blocks, this output is not switched by
            ' ChangeMeasurementSystem. The setter below sets its target unit directly.
            OutputPorts(0).Configuration.UnitConversion =
                New PortUnitConversionInfo(EngineeringUnits.Kilopascals,
                                           EngineeringUnits.Kilopascals, False, False)
        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        ''' <returns>The cloned shape.</returns>
        Public Overrides Function Clone() As Shape
            Dim newShape As New SaturationVaporPressure
            CopyShapeProperties(newShape)
            Return newShape
        End Function

#Region "IMeasurementConvertible implementation"

        Private Property UnitMeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                ' Outside a project this reports Metric.
                Return If(Project IsNot Nothing, Project.MeasurementSystem, MeasurementSystem.Metric)
            End Get
            Set
                ' Only the temperature input switches through ChangeMeasurementSystem; the output
                ' is handled explicitly below.
                InputPorts("Temp").Configuration.UnitConversion.ChangeMeasurementSystem(Value)

                If Value = MeasurementSystem.US Then
                    ' The cast holds only because CreatePorts always assigns a
                    ' PortUnitConversionInfo to this port. Any other type would throw
                    ' InvalidCastException. US targets psi and metric targets kPa, and each branch
                    ' sets the display format to the same unit as the target.
                    CType(OutputPorts(0).Configuration.UnitConversion, PortUnitConversionInfo).TargetUnit = UnitsManager.GetUnit(EngineeringUnits.Psi)
                    OutputPorts(0).Format = New EngineeringUnitsFormat(EngineeringUnits.Psi)
                Else
                    CType(OutputPorts(0).Configuration.UnitConversion, PortUnitConversionInfo).TargetUnit = UnitsManager.GetUnit(EngineeringUnits.Kilopascals)
                    OutputPorts(0).Format = New EngineeringUnitsFormat(EngineeringUnits.Kilopascals)
                End If
            End Set
        End Property

#End Region

    End Class
End Namespace
