Namespace Shapes.Blocks

    ''' <summary>
    ''' Actual Vapor Pressure block
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(648)> _
    <SinglePlatformRequirement("AdvancedMath")> _
    Public Class ActualVaporPressure
        Inherits Block
        Implements IMeasurementConvertible

#Region "Block Overrides"

        ''' <summary>
        ''' Gets the programmatic name of the block.
        ''' </summary>
        ''' <value>The programmatic name of the block.</value>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Actual Vapor Pressure"
            End Get
        End Property


        ''' <summary>
        ''' Gets the block's image
        ''' </summary>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("VaporPressure")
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
            Me.Width = 144
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' After the base constructor restores the block, the ports are created again, exactly
            ' as in the default constructor.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Humidity", PortType.Numeric, True, 1))
            Me.InputPorts.Add(New InputPort(Me, "Temp", PortType.Numeric, True, 2))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

            ' Only the temperature input follows the project. Its value reaches the calculation in
            ' Celsius.
            Me.InputPorts("Temp").Configuration.UnitConversion = New PortUnitConversionInfo(Braretix.Network.Data.Units.EngineeringUnits.TemperatureDegreeCelsius, Braretix.Network.Data.Units.EngineeringUnits.TemperatureDegreeCelsius, True, False)

            ' Both auto flags are off, so this conversion never follows the project by itself. The
            ' setter assigns the target unit explicitly instead.
            Me.OutputPorts(0).Configuration.UnitConversion = New PortUnitConversionInfo(Braretix.Network.Data.Units.EngineeringUnits.PressureMillimetersOfMercury, Braretix.Network.Data.Units.EngineeringUnits.PressureMillimetersOfMercury, False, False)

        End Sub

#End Region


#Region "Cloning"

        Public Overrides Function Clone() As Shape
            Dim copy As New ActualVaporPressure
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

                'Values Input: First we set the change on the general block level. 
                Me.InputPorts("Temp").Configuration.UnitConversion.ChangeMeasurementSystem(value)

                'Output: The multiplier and offset will be calculated automatically by the base object.

                If value = Braretix.Network.Data.MeasurementSystem.US Then 'Convert to US unit.
                    ' This branches on value, not on the project's system. The cast needs the
                    ' output conversion to stay a PortUnitConversionInfo, or it throws
                    ' InvalidCastException.
                    CType(Me.OutputPorts(0).Configuration.UnitConversion, PortUnitConversionInfo).TargetUnit = Braretix.Network.Data.Units.UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.PressureInchesOfMercury)
                    ' The format is kept in step with the target unit, so the displayed unit
                    ' matches the converted value.
                    Me.OutputPorts(0).Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.PressureInchesOfMercury)
                Else 'Convert to SI units
                    ' Source and target are both mmHg here. The multiplier is s / s = 1 and the
                    ' offset is (o - o) / s = 0, so the value passes through unchanged.
                    CType(Me.OutputPorts(0).Configuration.UnitConversion, PortUnitConversionInfo).TargetUnit = Braretix.Network.Data.Units.UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.PressureMillimetersOfMercury)
                    Me.OutputPorts(0).Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.PressureMillimetersOfMercury)
                End If

            End Set
        End Property

#End Region
    End Class

End Namespace
