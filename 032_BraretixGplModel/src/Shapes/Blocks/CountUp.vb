' Builds a counter as a composite block whose behaviour comes from an internal network of logic,
' arithmetic and switch blocks wired in CreateBlocks. An edge detector feeds a gate set by
' CountType, and each edge that passes adds one to a running total held at the Switch output. A
' comparison with CntLimit drives OverFlow and, together with Reset, swaps the total for a
' constant. Both constructors call CreateBlocks. The two constants that encode CountType sit in
' non-serialized fields, and AssignConstantValues refreshes them whenever CountType changes.
Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Basic
Imports Braretix.Gpl.Model.Configuration.Pro
Imports Braretix.Gpl.Model.Configuration.Pro2
Imports Braretix.Network.Data
Imports System
Imports System.Xml.Linq
Imports System.Drawing
Imports System.Diagnostics
Imports System.Net.Sockets
Imports Braretix.Shared.Serialization

Namespace Shapes.Blocks
    '''<summary>
    ''' Count up function block
    ''' 
    ''' REG : Optimized, usesonly one register for Lon-Pro.
    ''' PIN : Optimized, uses only 3 pins for Lon-Pro.
    ''' </summary>
    <ContextualHelp(104)>
    <Serializable()>
  Public Class CountUp : Inherits CompositeBlock : Implements IPersistentValue, ISelfResourceManageable
    ''' <summary>
    ''' Constant that is 1 only for CountTypes.Both, which holds the edge-direction gate open so
    ''' every change counts. AssignConstantValues sets it.
    ''' </summary>
    <NonSerialized()>
    Private m_InternalConstantNumeric As InternalConstantNumeric

    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            Return "Count Up"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("CountUp")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.General
        End Get
    End Property

    ''' <summary>
    ''' Stored as the Enabled flag of the PersistentValueIndex resource property rather than in a
    ''' field of its own.
    ''' </summary>
    <Browsable(False)>
    <DefaultValue(False)>
    <CompilationTrigger()>
    Public Property Persist As Boolean Implements IPersistentValue.Persist
        Get
            Return PersistentValueIndexProperty.Enabled
        End Get
        Set(value As Boolean)
            PersistentValueIndexProperty.Enabled = value
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property PersistentValueIndexProperty As LimitedResourceProperty
        Get
            Return Me.Properties("PersistentValueIndex")
        End Get
    End Property

    ''' <summary>
    ''' Slot of the persistent-value resource. Its property is linked to the Switch output in
    ''' CreateBlocks.
    ''' </summary>
    Private ReadOnly Property PersistentValueIndex As Integer Implements IPersistentValue.PersistentValueIndex
        Get
            Return PersistentValueIndexProperty.Value
        End Get
    End Property

    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
        Get
            Return Me.m_ResourceManagementEnabled
        End Get
        Set(value As Boolean)
            Me.m_ResourceManagementEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Backing property created in CreateProperties. CountType converts its integer value to and
    ''' from the enum.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property CountTypeProperty As IntegerProperty
        Get
            Return Me.Properties("CountType")
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets on which edges of the input the block counts.
    ''' </summary>
    ''' <value>A value from the <see cref="CountTypes"/> enumeration.</value>
    ''' <returns>A value from the <see cref="CountTypes"/> enumeration.</returns>
    <DCDescription("CountUp_CountType_DescriptionAttribute")>
    <DCCategory("General_CategoryAttribute_Design")>
    <DefaultValue(GetType(CountTypes), "RisingEdge")>
    Public Property CountType As CountTypes
        Get
            Return CType(CountTypeProperty.Value, CountTypes)
        End Get
        Set(ByVal value As CountTypes)
            CountTypeProperty.Value = CInt(value)

        End Set
    End Property

    ''' <summary>
    ''' Width is set only in this constructor. The deserialization constructor leaves it to MyBase.
    ''' </summary>
    Public Sub New()
        CreateBlocks()
        Width = 15 * 8
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreateBlocks()
    End Sub

    ''' <summary>
    ''' CreateBlocks and CountType read these properties, so they must already be in Properties when
    ''' those run.
    ''' </summary>
    Protected Overrides Sub CreateProperties()
        Properties.Add(New IntegerProperty("CountType", 1, 1))
        Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(PersistentValueResource), False, True))
    End Sub

    Public Sub CreateBlocks()

        Me.PageSize = New Size(1100, 850)

        ' C detects changes of its input. Inside it, a Xor compares Input with LastIn, and Next, a
        ' straight copy of Input, is looped back into LastIn.
        Dim C As New SimpleCompositeBlock()
        Dim Andd As New [And]()
        Dim kf As New InternalConstantNumeric()
        m_InternalConstantNumeric = kf
        Dim Addd As New Add()
        Dim GreateOrEq As New GreaterOrEqual()
        Dim Orr As New [Or]()
        Dim Xorr As New [Xor]()
        ' k1 is 1 only for FallingEdge. Xorr combines it with Input, which inverts the input so
        ' that a falling edge looks like a rising one.
        Dim k1 As New InternalConstantNumeric()
        m_InternalConstant = k1
        Dim Sw As New Switch()
        ' The persisted value is the Switch output, which is the current count.
        PersistentValueIndexProperty.LinkToPortForPersistence(Sw.OutputPorts(0))
        ' Kc gets no value here. Its output is what the count becomes on reset or overflow.
        Dim Kc As New InternalConstantNumeric()
        Dim Condition As New [Or]()

        CreateExportedInput("Input", PortType.Numeric, New Point(24, 288))
        CreateExportedInput("CntLimit", PortType.Numeric, New Point(24, 540))
        CreateExportedInput("Reset", PortType.Numeric, New Point(24, 444))

        CreateExportedOutput("Output", PortType.Numeric, New Point(1020, 348))
        CreateExportedOutput("OverFlow", PortType.Numeric, New Point(1020, 528))

        C.CreateExportedInput("Input", PortType.Numeric, New Point(144, 216))
        C.CreateExportedInput("LastIn", PortType.Numeric, New Point(144, 228))
        C.CreateExportedOutput("Output", PortType.Numeric, New Point(396, 216))
        C.CreateExportedOutput("Next", PortType.Numeric, New Point(252, 264))

        ' This feedback loop gives the inner Xor an earlier input to compare against.
        CreateLink(C.OutputPorts("Next"), C.InputPorts("LastIn"))

        ' Andd lets a detected change through only while Orr is 1. Its 0 or 1 result is the
        ' increment added to the count.
        CreateLink(C.OutputPorts("Output"), Andd.InputPorts("Input2"))

        CreateLink(Andd.OutputPorts("Output"), Addd.InputPorts("Input2"))

        CreateLink(kf.OutputPorts("Output"), Orr.InputPorts("Input2"))

        ' The new sum is compared, not the current output, so overflow fires on the step that
        ' reaches the limit. Example: CntLimit 5, output 4, one edge: the sum is 5, 5>=5, so
        ' OverFlow and Condition go to 1.
        CreateLink(Addd.OutputPorts("Output"), GreateOrEq.InputPorts("Input1"))
        CreateLink(Addd.OutputPorts("Output"), Sw.InputPorts("Off"))
        CreateLink(GreateOrEq.OutputPorts("Output"), OutputPorts("OverFlow"))
        CreateLink(GreateOrEq.OutputPorts("Output"), Condition.InputPorts("Input2"))

        ' Orr = (Input Xor k1) Or kf. With RisingEdge (k1=0, kf=0), a change to Input=1 gives
        ' Orr=1 and counts, while a change to 0 does not. With FallingEdge (k1=1), Input=0 gives
        ' Orr=1. With Both (kf=1), Orr is always 1.
        CreateLink(Orr.OutputPorts("Output"), Andd.InputPorts("Input1"))
        CreateLink(Xorr.OutputPorts("Output"), Orr.InputPorts("Input1"))
        CreateLink(k1.OutputPorts("Output"), Xorr.InputPorts("Input1"))

        CreateLink(Sw.OutputPorts("Output"), OutputPorts("Output"))
        ' The Switch output feeds back into Add, so each pass adds the increment to the previous
        ' count.
        CreateLink(Sw.OutputPorts("Output"), Addd.InputPorts("Input1"))

        CreateLink(Kc.OutputPorts("Output"), Sw.InputPorts("On"))
        ' Reset or overflow selects On (Kc). Otherwise Off carries the new sum.
        CreateLink(Condition.OutputPorts("Output"), Sw.InputPorts("Select"))

        CreateLink(InputPorts("Input"), C.InputPorts("Input"))
        CreateLink(InputPorts("Input"), Xorr.InputPorts("Input2"))
        CreateLink(InputPorts("CntLimit"), GreateOrEq.InputPorts("Input2"))
        CreateLink(InputPorts("Reset"), Condition.InputPorts("Input1"))


        C.PageSize = New Size(1100, 850)

        ' Description text for kf. It states the same rule AssignConstantValues applies in code.
        Dim L3 As String = _
             "Prop:Name=CountType;" & Environment.NewLine & _
             "DefaultValue=RisingEdge;" & Environment.NewLine & _
             "Description=Selection on whether to count on rising edge, falling edge, or both.;" & Environment.NewLine & _
             "Browsable=True;" & Environment.NewLine & _
             "DataType=Enum:CountTypes(RisingEdge:0, FallingEdge:1, BothEdge:2);" & Environment.NewLine & _
             "LinkType=Conditional;" & Environment.NewLine & _
             "Condition=" & Environment.NewLine & _
             "If Me.CountType = CountTypes.Both Then" & Environment.NewLine & _
             "<varName>.Value = 1" & Environment.NewLine & _
             "Else" & Environment.NewLine & _
             "<varName>.Value = 0" & Environment.NewLine & _
             "End If"

        ' Description text for k1. It follows the same rule for FallingEdge.
        Dim L4 As String = _
             "Prop:Name=CountType;" & Environment.NewLine & _
             "DefaultValue=RisingEdge;" & Environment.NewLine & _
             "Description=Selection on whether to count on rising edge, falling edge, or both.;" & Environment.NewLine & _
             "Browsable=True;" & Environment.NewLine & _
             "DataType=Enum:CountTypes(RisingEdge:0, FallingEdge:1, BothEdge:2);" & Environment.NewLine & _
             "LinkType=Conditional;" & Environment.NewLine & _
             "Condition=" & Environment.NewLine & _
             "If Me.CountType = CountTypes.FallingEdge Then" & Environment.NewLine & _
             "<varName>.Value = 1" & Environment.NewLine & _
             "Else" & Environment.NewLine & _
             "<varName>.Value = 0" & Environment.NewLine & _
             "End If" & Environment.NewLine & _
             ""

        C.Bounds = New Rectangle(108, 360, 132, 60)
        Andd.Bounds = New Rectangle(408, 348, 84, 60)

        kf.Description = L3
        kf.Bounds = New Rectangle(204, 324, 48, 12)
        Addd.Bounds = New Rectangle(528, 336, 84, 60)
        GreateOrEq.Bounds = New Rectangle(648, 504, 108, 60)

        Orr.Bounds = New Rectangle(288, 252, 84, 60)

        Xorr.Bounds = New Rectangle(168, 252, 84, 60)

        k1.Description = L4
        k1.Bounds = New Rectangle(96, 276, 48, 12)

        Sw.Bounds = New Rectangle(912, 324, 84, 72)

        Kc.Bounds = New Rectangle(840, 348, 48, 12)

        Condition.Bounds = New Rectangle(792, 420, 84, 60)

        Me.Shapes.Add(C)
        Me.Shapes.Add(Andd)
        Me.Shapes.Add(kf)
        Me.Shapes.Add(Addd)
        Me.Shapes.Add(GreateOrEq)
        Me.Shapes.Add(Orr)
        Me.Shapes.Add(Xorr)
        Me.Shapes.Add(k1)
        Me.Shapes.Add(Sw)
        Me.Shapes.Add(Kc)
        Me.Shapes.Add(Condition)

        ' The detector's Xor is wired after C's exported ports are created, and it is added to C's
        ' own shapes rather than to this block's.
        Dim Xo As New [Xor]()
        CreateLink(Xo.OutputPorts("Output"), C.OutputPorts("Output"))
        CreateLink(C.InputPorts("Input"), Xo.InputPorts("Input1"))
        CreateLink(C.InputPorts("Input"), C.OutputPorts("Next"))
        CreateLink(C.InputPorts("LastIn"), Xo.InputPorts("Input2"))
        Xo.Bounds = New Rectangle(252, 192, 96, 60)
        C.Shapes.Add(Xo)

        ' Sets kf and k1 for the current CountType. The fields holding them are non-serialized and
        ' are refilled each time CreateBlocks runs.
        AssignConstantValues()

    End Sub

    ''' <summary>
    ''' The constructor already builds the internal network. Persist is copied explicitly after
    ''' CopyShapeProperties.
    ''' </summary>
    Public Overrides Function Clone() As Shape
        Dim x As New CountUp()
        CopyShapeProperties(x)
        x.Persist = Persist
        Return x
    End Function

    ''' <summary>
    ''' Changing CountType only rewrites the two constants; the wiring stays the same.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
        If prop Is CountTypeProperty Then
            AssignConstantValues()
        End If

        MyBase.OnPropertyChanged(prop, oldValue, newValue)
    End Sub

    <NonSerialized()>
    Private m_InternalConstant As InternalConstantNumeric

    ''' <summary>
    ''' Maps CountType onto the two constants: Both sets kf=1, FallingEdge sets k1=1, and RisingEdge
    ''' leaves both at 0.
    ''' </summary>
    Private Sub AssignConstantValues()
        ' Both fields are assigned early in the same CreateBlocks call. Before that call, for
        ' example on a property change during construction, this method does nothing.
        If m_InternalConstant IsNot Nothing Then
            If CountType = CountTypes.Both Then
                m_InternalConstantNumeric.SingleValue = 1
            Else
                m_InternalConstantNumeric.SingleValue = 0
            End If

            If CountType = CountTypes.FallingEdge Then
                m_InternalConstant.SingleValue = 1
            Else
                m_InternalConstant.SingleValue = 0
            End If
        End If
    End Sub
End Class
End Namespace
