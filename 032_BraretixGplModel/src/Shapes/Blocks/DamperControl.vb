' Defines a diagram block with four numeric inputs and two numeric outputs. It also has one
' limited resource property named Index, typed to NeuronChipVavDamperResource. Two of the inputs
' start hidden. Both constructors build the ports in code, so a new block and one rebuilt from
' serialized data get the same port set. The typed accessors find each port and the property by
' the name it was added under.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info.Help

Namespace Shapes.Blocks

    <System.Serializable()> <SinglePlatformRequirement("Lon")> <SinglePlatformRequirement("VAV")> <ContextualHelp(691)> Public Class DamperControl
        Inherits Block

        Implements ISelfResourceManageable

#Region " Private members "

        ''' <summary>
        ''' Not saved with the block and initialized to True, so every constructed instance starts
        ''' with management on. A composite owner can switch it off through ISelfResourceManageable,
        ''' as FlowSensor does for its inner sensor blocks.
        ''' </summary>
        <NonSerialized()> Dim m_ResourceManagementEnabled As Boolean = True ' Auto manage properties by default

#End Region

#Region " Public members "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Damper Control"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image

            Return GetBlockImage("DamperControl")

        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                ' DirectCast throws InvalidCastException if the "Index" entry is not a
                ' LimitedResourceProperty; the entry is the one CreateProperties adds.
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Holds nothing itself: reads and writes go to IndexProperty's Value, which CType converts
        ''' to Integer on read.
        ''' </summary>
        <Browsable(False)> <DCDescription("DamperControl_Index_DescriptionAttribute")> <DCCategory("General_CategoryAttribute_Design")> <DefaultValue(0)> Public Property Index() As Integer
            Get
                Return CType(IndexProperty.Value, Integer)
            End Get
            Set(ByVal value As Integer)
                IndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Private, so it is reachable only through an ISelfResourceManageable reference.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property FlowInput() As InputPort
            Get
                Return DirectCast(InputPorts("Flow"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FlowSetPtInput() As InputPort
            Get
                Return DirectCast(InputPorts("FlowSetPt"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DamperPosOvrInput() As InputPort
            Get
                ' Maps to the input named "DamperPos". An output carries the same name, but inputs
                ' and outputs live in separate collections, so the two lookups don't collide.
                Return DirectCast(InputPorts("DamperPos"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ControlModeInput() As InputPort
            Get
                Return DirectCast(InputPorts("ControlMode"), InputPort)
            End Get
        End Property


        <Browsable(False)>
        Public ReadOnly Property DamperPosOutput() As OutputPort
            Get
                Return DirectCast(OutputPorts("DamperPos"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DamperCmdOutput() As OutputPort
            Get
                Return DirectCast(OutputPorts("DamperCmd"), OutputPort)
            End Get
        End Property


#End Region

#Region " Constructor "

        Public Sub New()

            CreatePorts()

            ' Only a newly created block gets width 120; the deserializing constructor doesn't set
            ' a width.
            Me.Width = 120

        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            ' Rebuilds the ports in code after the base constructor has restored the shape's
            ' state, so the port accessors also resolve on a loaded block.
            CreatePorts()

        End Sub

#End Region

#Region " Private methods "

        Protected Overrides Sub CreateProperties()

            Properties.Add(New LimitedResourceProperty("Index", GetType(Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipVavDamperResource)))

        End Sub

        Private Sub CreatePorts()

            InputPorts.Add(New InputPort(Me, "Flow", PortType.Numeric, True, 1))
            InputPorts.Add(New InputPort(Me, "FlowSetPt", PortType.Numeric, True, 2))
            InputPorts.Add(New InputPort(Me, "ControlMode", PortType.Numeric, False, 3))
            InputPorts.Add(New InputPort(Me, "DamperPos", PortType.Numeric, False, 4))

            ' Both outputs must exist before DamperPosOutput is read, since that accessor looks
            ' the port up by name.
            OutputPorts.Add(New OutputPort(Me, "DamperCmd", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "DamperPos", PortType.Numeric, False))
            DamperPosOutput.SetIsPrimary(True)

            ' ControlMode and DamperPos are created but start hidden, so only Flow and FlowSetPt
            ' show as inputs.
            InputPorts("ControlMode").Visible = False
            InputPorts("DamperPos").Visible = False

        End Sub

#End Region

#Region " Public methods "

        Public Overrides Function Clone() As Shape

            ' The new instance builds its own ports in the constructor, and CopyShapeProperties
            ' then brings over the shared shape state.
            Dim copy As New DamperControl()

            CopyShapeProperties(copy)
            'The block has no other specific properties

            Return copy

        End Function


#End Region

    End Class

End Namespace
