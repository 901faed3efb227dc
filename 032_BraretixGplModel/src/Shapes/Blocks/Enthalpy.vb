' Builds a composite HVAC block that turns humidity, temperature and pressure inputs into one
' enthalpy output by wiring arithmetic, limit and constant sub-blocks into a fixed graph. Both
' constructors call CreateBlocks, which creates the sub-blocks, exports the ports, links
' everything and then calls AssignMeasurementUnitParameter. Three Conversion sub-blocks held in
' fields sit on the temperature input, the pressure input and the result. Their factors switch
' between identity and English-unit values whenever MeasurementSystem changes, so the formula
' between them always works in metric units.
Imports Braretix.Network.Data
Imports System.Drawing
Imports System.ComponentModel

Namespace Shapes.Blocks

    <Serializable()>
    <ContextualHelp(123)>
    <SinglePlatformRequirement("Lon")>
    Public Class Enthalpy
        Inherits CompositeBlock
        Implements IMeasurementConvertible
#Region " Declarations "
        ''' <summary>
        ''' Not serialized, so these are rebuilt by CreateBlocks in both constructors;
        ''' AssignMeasurementUnitParameter is the only code that sets their multiplier, divider and
        ''' offset.
        ''' </summary>
        <NonSerialized()> Private m_TempConversion As Conversion
        <NonSerialized()> Private m_PressureConversion As Conversion
        <NonSerialized()> Private m_EnthalpyConversion As Conversion
#End Region
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Enthalpy"
            End Get
        End Property
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("Enthalpy")
        End Function
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Hvac
            End Get
        End Property

#Region " IApplicationTypeShape "

        <Browsable(False)>
        Public ReadOnly Property MeasurementSystemProperty() As IntegerProperty
            Get
                ' Relies on CreateProperties registering an IntegerProperty under this exact name.
                Return Me.Properties("MeasurementSystem")
            End Get
        End Property

        <Browsable(False)>
        Public Property MeasurementSystem() As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                Return CType(Me.MeasurementSystemProperty.Value, Network.Data.MeasurementSystem)
            End Get
            Set(ByVal value As Network.Data.MeasurementSystem)
                ' The conversions are refreshed right away. OnPropertyChanged makes the same call,
                ' and the call only assigns fixed values, so running it twice is harmless.
                Me.MeasurementSystemProperty.Value = CInt(value)
                AssignMeasurementUnitParameter()
            End Set
        End Property

#End Region
        ''' <summary>
        ''' Constructeur.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Constructeur utilisé pour la deserialization.
        ''' </summary>
        ''' <param name="info">Information de serialization.</param>
        ''' <param name="context">Contexte de serialization.</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The conversion fields are NonSerialized, so the graph must be rebuilt here; without
            ' this call the fields stay Nothing and the block has no internal wiring.
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Creates 26 local sub-blocks plus the three conversion fields, exports ports, links them
        ''' and places them on a 1700 by 1100 page. Calling it again on the same instance would add
        ''' a second set of sub-blocks.
        ''' </summary>
        Public Sub CreateBlocks()
#Region " Declarations "
            Dim Add1 As Add = New Add
            Dim Constante1 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Multiply1 As Multiply = New Multiply
            Dim Add2 As Add = New Add
            Dim Constante2 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Multiply2 As Multiply = New Multiply
            Dim Multiply3 As Multiply = New Multiply
            Dim Constante3 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Multiply4 As Multiply = New Multiply
            Dim Constante4 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Subtract3 As Subtract = New Subtract
            Dim Divide1 As Divide = New Divide
            Dim Add4 As Add = New Add
            Dim Divide2 As Divide = New Divide
            Dim Constante5 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Constante6 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Divide3 As Divide = New Divide
            Dim Limit1 As Limit = New Limit
            Dim Constante7 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Constante8 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Limit2 As Limit = New Limit
            Dim Constante9 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Constante10 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Limit3 As Limit = New Limit
            Dim Constante11 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Constante12 As InternalConstantNumeric = New InternalConstantNumeric
            Me.PageSize = New Size(1700, 1100)
            Me.m_TempConversion = New Conversion
            Me.m_PressureConversion = New Conversion
            Me.m_EnthalpyConversion = New Conversion
#End Region
#Region " Création des E/S exportées "
            CreateExportedInput("Humidity", PortType.Numeric, New Point(60, 132), True)
            CreateExportedInput("Temp", PortType.Numeric, New Point(60, 276), True)
            CreateExportedInput("Press", PortType.Numeric, New Point(60, 396), True)
            CreateExportedOutput("Output", PortType.Numeric, New Point(1464, 492), True)
#End Region
#Region " Création des liens "
            ' With T the limited temperature, H/100 the limited humidity and P the limited
            ' pressure, the links compute M2 = (H/100)·(T·(T+3)+218) and Output = T + 15.56·M2 /
            ' ((difference of 290.1·P and M2)/100). For example, T=20, H=50 and P=101.325 give M2
            ' = 0.5·678 = 339, 15.56·339 = 5274.84, (29394.38−339)/100 = 290.55, and
            ' 5274.84/290.55 ≈ 18.15. The result before the enthalpy conversion is therefore
            ' 38.15.
            CreateLink(Add1.OutputPorts("Output"), Multiply1.InputPorts("Input2"))
            CreateLink(Constante1.OutputPorts("Output"), Add1.InputPorts("Input2"))
            CreateLink(Multiply1.OutputPorts("Output"), Add2.InputPorts("Input1"))
            CreateLink(Add2.OutputPorts("Output"), Multiply2.InputPorts("Input2"))
            CreateLink(Constante2.OutputPorts("Output"), Add2.InputPorts("Input2"))
            CreateLink(Multiply2.OutputPorts("Output"), Multiply3.InputPorts("Input2"))
            ' Multiply2 fans out here and to Multiply3, so the same M2 feeds both the numerator
            ' and the denominator.
            CreateLink(Multiply2.OutputPorts("Output"), Subtract3.InputPorts("Input2"))
            CreateLink(Multiply3.OutputPorts("Output"), Divide1.InputPorts("Input1"))
            CreateLink(Constante3.OutputPorts("Output"), Multiply3.InputPorts("Input1"))
            CreateLink(Multiply4.OutputPorts("Output"), Subtract3.InputPorts("Input1"))
            CreateLink(Constante4.OutputPorts("Output"), Multiply4.InputPorts("Input2"))
            CreateLink(Subtract3.OutputPorts("Output"), Divide2.InputPorts("Input1"))
            CreateLink(Divide1.OutputPorts("Output"), Add4.InputPorts("Input1"))
            CreateLink(Add4.OutputPorts("Output"), m_EnthalpyConversion.InputPorts("Input"))
            CreateLink(Divide2.OutputPorts("Output"), Divide1.InputPorts("Input2"))
            CreateLink(Constante5.OutputPorts("Output"), Divide2.InputPorts("Input2"))
            CreateLink(Constante6.OutputPorts("Output"), Divide3.InputPorts("Input2"))
            CreateLink(Divide3.OutputPorts("Output"), Multiply2.InputPorts("Input1"))
            CreateLink(Limit1.OutputPorts("Output"), Divide3.InputPorts("Input1"))
            CreateLink(Constante7.OutputPorts("Output"), Limit1.InputPorts("High"))
            CreateLink(Constante8.OutputPorts("Output"), Limit1.InputPorts("Low"))
            ' The limited temperature feeds three places: the final sum and both factors of the
            ' T·(T+3) product.
            CreateLink(Limit2.OutputPorts("Output"), Add4.InputPorts("Input2"))
            CreateLink(Limit2.OutputPorts("Output"), Multiply1.InputPorts("Input1"))
            CreateLink(Limit2.OutputPorts("Output"), Add1.InputPorts("Input1"))
            CreateLink(Constante9.OutputPorts("Output"), Limit2.InputPorts("Low"))
            CreateLink(Constante10.OutputPorts("Output"), Limit2.InputPorts("High"))
            CreateLink(Limit3.OutputPorts("Output"), Multiply4.InputPorts("Input1"))
            CreateLink(Constante11.OutputPorts("Output"), Limit3.InputPorts("Low"))
            CreateLink(Constante12.OutputPorts("Output"), Limit3.InputPorts("High"))
            ' The conversions sit before the limits, so the clamping ranges always apply to metric
            ' values, whatever units the inputs use.
            CreateLink(m_TempConversion.OutputPorts("Output"), Limit2.InputPorts("Input"))
            CreateLink(m_PressureConversion.OutputPorts("Output"), Limit3.InputPorts("Input"))
            CreateLink(m_EnthalpyConversion.OutputPorts("Output"), Me.OutputPorts("Output"))
            ' Humidity goes straight to its limit without a conversion, so it is unit-free in both
            ' measurement systems.
            CreateLink(Me.InputPorts("Humidity"), Limit1.InputPorts("Input"))
            CreateLink(Me.InputPorts("Temp"), m_TempConversion.InputPorts("Input"))
            CreateLink(Me.InputPorts("Press"), m_PressureConversion.InputPorts("Input"))
#End Region
#Region " Paramétrage des sous-blocs "
            Add1.Bounds = New Rectangle(396, 312, 72, 60)
            ' Each constant gets its value before the block is added. A constant whose SingleValue
            ' is never set keeps its own default.
            Constante1.SingleValue = 3.0!
            Constante1.Bounds = New Rectangle(288, 348, 48, 12)
            Multiply1.Bounds = New Rectangle(504, 252, 72, 60)
            Add2.Bounds = New Rectangle(612, 252, 72, 60)
            Constante2.SingleValue = 218.0!
            Constante2.Bounds = New Rectangle(528, 324, 48, 12)
            Multiply2.Bounds = New Rectangle(732, 168, 72, 60)
            Multiply3.Bounds = New Rectangle(924, 156, 72, 60)
            Constante3.SingleValue = 15.56!
            Constante3.Bounds = New Rectangle(828, 180, 48, 12)
            Multiply4.Bounds = New Rectangle(684, 372, 72, 60)
            Constante4.SingleValue = 290.1!
            Constante4.Bounds = New Rectangle(612, 408, 48, 12)
            Subtract3.Bounds = New Rectangle(840, 372, 72, 60)
            Divide1.Bounds = New Rectangle(1056, 360, 72, 60)
            Add4.Bounds = New Rectangle(1176, 468, 72, 60)
            Divide2.Bounds = New Rectangle(948, 372, 72, 60)
            Constante5.SingleValue = 100.0!
            Constante5.Bounds = New Rectangle(876, 468, 48, 12)
            Constante6.SingleValue = 100.0!
            Constante6.Bounds = New Rectangle(480, 168, 48, 12)
            Divide3.Bounds = New Rectangle(600, 108, 96, 60)
            Limit1.Bounds = New Rectangle(168, 120, 96, 72)
            ' Limit1's high bound is 100. Its low bound comes from Constante8, which is never
            ' assigned, so that bound is the constant's default value.
            Constante7.SingleValue = 100.0!
            Constante7.Bounds = New Rectangle(60, 144, 48, 12)
            Constante8.Bounds = New Rectangle(60, 156, 48, 12)
            Limit2.Bounds = New Rectangle(252, 252, 96, 72)
            ' Limit2 clamps the converted temperature to 5 through 30. For example, an input of 40
            ' takes part in the formula as 30.
            Constante9.SingleValue = 5.0!
            Constante9.Bounds = New Rectangle(60, 300, 48, 12)
            Constante10.SingleValue = 30.0!
            Constante10.Bounds = New Rectangle(60, 288, 48, 12)
            Limit3.Bounds = New Rectangle(276, 372, 96, 72)
            ' Limit3 clamps the converted pressure to 87 through 108.63.
            Constante11.SingleValue = 87.0!
            Constante11.Bounds = New Rectangle(60, 420, 48, 12)
            Constante12.SingleValue = 108.63!
            Constante12.Bounds = New Rectangle(60, 408, 48, 12)
            m_TempConversion.Bounds = New Rectangle(132, 240, 96, 48)
            ' Descriptions only label the conversions; the code uses the fields, not these
            ' strings, to find them.
            m_TempConversion.Description = "TempConversion"
            m_PressureConversion.Bounds = New Rectangle(144, 360, 96, 48)
            m_PressureConversion.Description = "PressionConversion"
            m_EnthalpyConversion.Bounds = New Rectangle(1308, 468, 96, 48)
            m_EnthalpyConversion.Description = "EnthalpyConversion"
            ' All 29 sub-blocks, including the three conversions, are added to this composite's
            ' Shapes.
            Me.Shapes.Add(Add1)
            Me.Shapes.Add(Constante1)
            Me.Shapes.Add(Multiply1)
            Me.Shapes.Add(Add2)
            Me.Shapes.Add(Constante2)
            Me.Shapes.Add(Multiply2)
            Me.Shapes.Add(Multiply3)
            Me.Shapes.Add(Constante3)
            Me.Shapes.Add(Multiply4)
            Me.Shapes.Add(Constante4)
            Me.Shapes.Add(Subtract3)
            Me.Shapes.Add(Divide1)
            Me.Shapes.Add(Add4)
            Me.Shapes.Add(Divide2)
            Me.Shapes.Add(Constante5)
            Me.Shapes.Add(Constante6)
            Me.Shapes.Add(Divide3)
            Me.Shapes.Add(Limit1)
            Me.Shapes.Add(Constante7)
            Me.Shapes.Add(Constante8)
            Me.Shapes.Add(Limit2)
            Me.Shapes.Add(Constante9)
            Me.Shapes.Add(Constante10)
            Me.Shapes.Add(Limit3)
            Me.Shapes.Add(Constante11)
            Me.Shapes.Add(Constante12)
            Me.Shapes.Add(m_TempConversion)
            Me.Shapes.Add(m_PressureConversion)
            Me.Shapes.Add(m_EnthalpyConversion)
            ' Runs last, once the conversion fields exist, so the current MeasurementSystem value
            ' sets their factors. After deserialization that is the restored value.
            AssignMeasurementUnitParameter()
#End Region
        End Sub

#Region " Properties "
        Protected Overrides Sub CreateProperties()
            ' Metric is given for both numeric arguments, so a new block starts with identity
            ' conversions.
            Me.Properties.Add(New IntegerProperty("MeasurementSystem", CInt(Network.Data.MeasurementSystem.Metric), CInt(Network.Data.MeasurementSystem.Metric)))
        End Sub

        Public Overrides Function Clone() As Shape
            ' The constructor gives the clone its own sub-block graph instead of sharing this
            ' instance's. CopyShapeProperties then carries over the property values.
            Dim aClone As Enthalpy = New Enthalpy
            CopyShapeProperties(aClone)
            Return (aClone)
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            ' Only the MeasurementSystem property triggers a refresh; other property changes pass
            ' straight to the base class.
            If prop Is Me.MeasurementSystemProperty Then
                AssignMeasurementUnitParameter()
            End If
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub
#End Region

        ''' <summary>
        ''' The Nothing checks let this run while the fields are still unassigned, before
        ''' CreateBlocks creates them. Metric sets multiplier 1, divider 1 and offset 0 on all three
        ''' conversions, which makes them pass values through. OffsetProcessing is not reset in this
        ''' branch, but with offset 0 it has no effect.
        ''' </summary>
        Private Sub AssignMeasurementUnitParameter()
            If Me.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                ' Measurement in international.
                If Me.m_TempConversion IsNot Nothing Then
                    Me.m_TempConversion.Multiplier = 1
                    Me.m_TempConversion.Divider = 1
                    Me.m_TempConversion.Offset = 0
                End If

                If Me.m_PressureConversion IsNot Nothing Then
                    Me.m_PressureConversion.Multiplier = 1
                    Me.m_PressureConversion.Divider = 1
                    Me.m_PressureConversion.Offset = 0
                End If

                If Me.m_EnthalpyConversion IsNot Nothing Then
                    Me.m_EnthalpyConversion.Multiplier = 1
                    Me.m_EnthalpyConversion.Divider = 1
                    Me.m_EnthalpyConversion.Offset = 0
                End If

            Else
                ' Measurement in English.
                If Me.m_TempConversion IsNot Nothing Then
                    ' The offset is applied before scaling, giving (F−32)·5/9; for example, 68
                    ' becomes 36·5/9 = 20 before Limit2.
                    Me.m_TempConversion.Multiplier = 5
                    Me.m_TempConversion.Divider = 9
                    Me.m_TempConversion.Offset = -32
                    Me.m_TempConversion.OffsetProcessing = OffsetProcessing.Before
                End If

                If Me.m_PressureConversion IsNot Nothing Then
                    ' Scales by 3447/500 = 6.894, so 14.7 becomes about 101.34 before Limit3.
                    Me.m_PressureConversion.Multiplier = 3447
                    Me.m_PressureConversion.Divider = 500
                    Me.m_PressureConversion.Offset = 0
                End If

                If Me.m_EnthalpyConversion IsNot Nothing Then
                    ' The metric result is scaled by 42.99/100 and shifted by 7.67.
                    ' OffsetProcessing is not set here, so the order of those two steps is
                    ' whatever this conversion already holds.
                    Me.m_EnthalpyConversion.Multiplier = 42.99
                    Me.m_EnthalpyConversion.Divider = 100
                    Me.m_EnthalpyConversion.Offset = 7.67
                End If
            End If
        End Sub
    End Class

End Namespace
