' Computes a dew point from a humidity and a temperature input by wiring a fixed network of
' internal shapes. Temperature passes through an input conversion and a clamp, humidity passes
' through its own clamp, both feed the dew point calculation, and the result leaves through an
' output conversion. The MeasurementSystem property chooses whether the two conversions pass
' values through unchanged or convert Fahrenheit to Celsius going in and Celsius to Fahrenheit
' coming out. The conversions are kept in fields so AssignMeasurementUnitParameter can retune them
' whenever the unit setting is set or changes. CreateBlocks must run before the unit setting can
' reach the conversions, which is why both constructors call it first.
Imports System.Drawing
Imports Braretix.Network.Data
Imports Braretix.Gpl.Info
Namespace Shapes.Blocks

    ''' <summary>
    ''' Dew Point Block
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(120)> _
    <SinglePlatformRequirement("Lon")> _
    Public Class DewPoint
        Inherits CompositeBlock
        Implements IMeasurementConvertible

#Region "Variables"
        ''' <summary>
        ''' Scales the exported Temp input before its clamp; it is not serialized, so CreateBlocks
        ''' recreates it in every constructor.
        ''' </summary>
        <NonSerialized()> _
        Private m_InputConversion As Conversion
        ''' <summary>
        ''' Scales the dew point result on its way to the exported Output; like the input
        ''' conversion, it is not serialized and is recreated by CreateBlocks.
        ''' </summary>
        <NonSerialized()> _
        Private m_OutputConversion As Conversion
#End Region

#Region "Properties"

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Dew Point"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("Dewpoint")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Hvac
            End Get
        End Property

        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property MeasurementSystemProperty() As IntegerProperty
            Get
                Return Me.Properties("MeasurementSystem")
            End Get
        End Property

        <ComponentModel.Browsable(False)> _
        Public Property MeasurementSystem() As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                ' The stored integer is cast straight to the enum, so any value other than Metric
                ' takes the non-metric branch in AssignMeasurementUnitParameter.
                Return CType(CInt(Me.MeasurementSystemProperty.Value), MeasurementSystem)
            End Get
            Set(ByVal value As MeasurementSystem)
                Me.MeasurementSystemProperty.Value = CInt(value)
                ' Retunes both conversions at once so that the new unit setting applies
                ' immediately.
                AssignMeasurementUnitParameter()
            End Set
        End Property

#End Region

#Region "Constructor"
        Public Sub New()
            CreateBlocks()
            ' A new block starts in metric, which sets both conversions to pass-through.
            Me.MeasurementSystem = MeasurementSystem.Metric
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The conversion fields are not serialized, so the internal network must be rebuilt
            ' before the unit setting can be applied to it.
            CreateBlocks()
            ' Reading the property and writing it back reruns AssignMeasurementUnitParameter for
            ' whatever unit setting the property holds after the base constructor has run.
            Me.MeasurementSystem = MeasurementSystem
        End Sub
#End Region

#Region "Methods"

        'Create the blocks
        Public Sub CreateBlocks()
            '
            'create internal shapes
            Dim dewPointInternal As New DewPointInternal
            ' Clamps the converted temperature; its High comes from internalConst1 (45) and its
            ' Low from internalConst2, whose value is not set here.
            Dim limit As New Limit
            Dim internalConst1 As New InternalConstantNumeric
            Dim internalConst2 As New InternalConstantNumeric
            ' Clamps humidity between const4 and const3 (100), so a humidity above 100 reaches the
            ' calculation as 100.
            Dim limit1 As New Limit
            Dim const3 As New InternalConstantNumeric
            Dim const4 As New InternalConstantNumeric
            '
            'add conversion
            Me.m_InputConversion = New Conversion
            Me.m_OutputConversion = New Conversion
            '
            'Create exported shapes
            Me.CreateExportedInput("Humidity", PortType.Numeric, New Point(48, 396), True)
            Me.CreateExportedInput("Temp", PortType.Numeric, New Point(312, 504), True)
            Me.CreateExportedOutput("Output", PortType.Numeric, New Point(948, 444), True)
            '
            'Create links
            Block.CreateLink(dewPointInternal.OutputPorts("Output"), Me.m_OutputConversion.InputPorts("Input"))
            Block.CreateLink(limit.OutputPorts("Output"), dewPointInternal.InputPorts("Temp"))
            Block.CreateLink(internalConst1.OutputPorts("Output"), limit.InputPorts("High"))
            Block.CreateLink(internalConst2.OutputPorts("Output"), limit.InputPorts("Low"))
            Block.CreateLink(limit1.OutputPorts("Output"), dewPointInternal.InputPorts("Humidity"))
            Block.CreateLink(const3.OutputPorts("Output"), limit1.InputPorts("High"))
            Block.CreateLink(const4.OutputPorts("Output"), limit1.InputPorts("Low"))
            '
            'link with input/output
            Block.CreateLink(Me.m_InputConversion.OutputPorts("Output"), limit.InputPorts("Input"))
            Block.CreateLink(Me.m_OutputConversion.OutputPorts("Output"), Me.OutputPorts("Output"))
            ' Only temperature goes through a unit conversion; humidity goes straight from the
            ' exported input to its clamp.
            Block.CreateLink(Me.InputPorts("Temp"), Me.m_InputConversion.InputPorts("Input"))
            Block.CreateLink(Me.InputPorts("Humidity"), limit1.InputPorts("Input"))
            '
            'Set positions
            dewPointInternal.Bounds = New Rectangle(576, 420, 120, 60)
            limit.Bounds = New Rectangle(420, 384, 96, 72)
            ' The temperature clamp sits after the input conversion, so in non-metric mode this 45
            ' caps the temperature in Celsius, not in the units of the exported input.
            internalConst1.SingleValue = 45
            internalConst1.Bounds = New Rectangle(312, 420, 48, 12)
            internalConst2.Bounds = New Rectangle(312, 432, 48, 12)
            limit1.Bounds = New Rectangle(420, 480, 96, 72)
            const3.SingleValue = 100
            const3.Bounds = New Rectangle(312, 516, 48, 12)
            const4.Bounds = New Rectangle(312, 528, 48, 12)
            'Input conversion from Fahrenheit to Celsius
            Me.m_InputConversion.Multiplier = 5
            Me.m_InputConversion.Divider = 9
            ' With the offset applied before scaling, an input of 212 becomes (212 − 32) × 5 / 9 =
            ' 100.
            Me.m_InputConversion.Offset = -32
            Me.m_InputConversion.OffsetProcessing = OffsetProcessing.Before
            Me.m_InputConversion.Bounds = New Rectangle(168, 372, 108, 48)
            'Output conversion from Celsius to Fahrenheit
            Me.m_OutputConversion.Multiplier = 9
            ' AssignMeasurementUnitParameter overwrites these starting values at the end of this
            ' method, using 1.8 / 1 with offset 32 for non-metric and 1 / 1 with offset 0 for
            ' metric.
            Me.m_OutputConversion.Divider = 5
            Me.m_OutputConversion.Offset = 32
            Me.m_OutputConversion.Bounds = New Rectangle(744, 420, 120, 48)
            '
            'Add to collection
            Me.Shapes.Add(dewPointInternal)
            Me.Shapes.Add(limit)
            Me.Shapes.Add(internalConst1)
            Me.Shapes.Add(internalConst2)
            Me.Shapes.Add(limit1)
            Me.Shapes.Add(const3)
            Me.Shapes.Add(const4)
            Me.Shapes.Add(Me.m_InputConversion)
            Me.Shapes.Add(Me.m_OutputConversion)
            '
            'Assign parameter related to Measurement System 
            AssignMeasurementUnitParameter()
        End Sub

        ''' <summary>
        ''' Holds the unit setting as an integer; MeasurementSystem reads and writes it through
        ''' MeasurementSystemProperty.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New IntegerProperty("MeasurementSystem", 0, 0))
        End Sub

        ''' <summary>
        ''' The copy gets a freshly built internal network from its own constructor, starting in
        ''' metric, rather than sharing this block's shapes.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim newdewpoint As New DewPoint
            CopyShapeProperties(newdewpoint)
            Return newdewpoint
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            ' Retunes the conversions whenever a change to MeasurementSystemProperty is reported
            ' here, not only when the MeasurementSystem setter is used.
            If prop Is Me.MeasurementSystemProperty Then
                AssignMeasurementUnitParameter()
            End If
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub

        ''' <summary>
        ''' The null checks make this do nothing for a conversion that CreateBlocks has not yet
        ''' created.
        ''' </summary>
        Private Sub AssignMeasurementUnitParameter()
            ' Metric leaves both conversions at factor 1 and offset 0, so values pass through
            ' unchanged; OffsetProcessing is left alone because a zero offset gives the same
            ' result in either order.
            If Me.MeasurementSystem = MeasurementSystem.Metric Then
                If Me.m_InputConversion IsNot Nothing Then
                    Me.m_InputConversion.Multiplier = 1
                    Me.m_InputConversion.Divider = 1
                    Me.m_InputConversion.Offset = 0
                End If
                If Me.m_OutputConversion IsNot Nothing Then
                    Me.m_OutputConversion.Multiplier = 1
                    Me.m_OutputConversion.Divider = 1
                    Me.m_OutputConversion.Offset = 0
                End If
            Else
                If Me.m_InputConversion IsNot Nothing Then
                    'Convert Fahrenheit To Celsius
                    Me.m_InputConversion.Multiplier = 5
                    Me.m_InputConversion.Divider = 9
                    Me.m_InputConversion.Offset = -32
                    Me.m_InputConversion.OffsetProcessing = OffsetProcessing.Before
                End If
                If Me.m_OutputConversion IsNot Nothing Then
                    'Convert Celsius To Fahrenheit
                    Me.m_OutputConversion.Multiplier = 1.8
                    Me.m_OutputConversion.Divider = 1
                    Me.m_OutputConversion.Offset = 32
                    Me.m_OutputConversion.OffsetProcessing = OffsetProcessing.After
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
