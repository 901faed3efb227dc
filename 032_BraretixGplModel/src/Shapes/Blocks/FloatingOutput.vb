' A Lon-only output block with one numeric Position input and five numeric outputs: Position,
' Close, Open, PositionMode and StateMode. It also has an Index drawn from
' NeuronChipFloatingOutput resources that must be set by hand. CreatePorts builds the ports by
' name, and each port property fetches its port again by that same name, so a renamed port must
' change in both places. Clone makes a new instance so that it gets its own ports from the
' constructor, then copies the shape properties onto it.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace Shapes.Blocks
    ''' <summary>
    ''' Block with one numeric Position input and five numeric outputs, two of them hidden mode
    ''' flags.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("Lon"), ContextualHelp(132)> _
    Public Class FloatingOutput
        Inherits Block
        Implements ISelfResourceManageable

#Region " Members "

        ' Resources
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

#End Region


#Region " Shape implementations "

        ''' <summary>
        ''' A fixed display name that every instance shares, with no dependence on Index or port
        ''' state.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Floating Output"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("FloatingOutput")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Output
            End Get
        End Property

#End Region

#Region " ISelfResourceManageable Members "

        ''' <summary>
        ''' Declared Private, so it can be reached only through the ISelfResourceManageable
        ''' interface. It is backed by a NonSerialized field whose initializer sets True.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region


#Region " Properties "

        <Browsable(False)>
        Public ReadOnly Property PositionInput() As InputPort
            Get
                ' InputPorts and OutputPorts are separate collections, so the key "Position" here
                ' and in PositionOutput names two different ports.
                Return CType(Me.InputPorts("Position"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PositionOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Position"), OutputPort)
            End Get
        End Property


        <Browsable(False)>
        Public ReadOnly Property StateMode() As OutputPort
            Get
                Return CType(Me.OutputPorts("StateMode"), OutputPort)
            End Get
        End Property


        <Browsable(False)>
        Public ReadOnly Property OpenStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Open"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CloseStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Close"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PositionMode() As OutputPort
            Get
                Return CType(Me.OutputPorts("PositionMode"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public Property Index() As Integer
            Get
                ' CInt converts whatever Value the LimitedResourceProperty holds, so reads and
                ' writes of Index both go through that property object.
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                ' This key must match the name given to the property in CreateProperties, or the
                ' cast gets Nothing.
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            Me.CreatePorts()
            ' The width is set only here. The deserialization constructor leaves Width to whatever
            ' MyBase.New restores.
            Me.Width = 120
        End Sub

#End Region

#Region " Serialization "

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' The ports are rebuilt after the base has restored its state, so the port properties
            ' work again on a loaded block.
            Me.CreatePorts()
        End Sub

#End Region

#Region " Shape Implementation "

        Protected Overrides Sub CreateProperties()
            ' The type argument ties this Index to NeuronChipFloatingOutput resources.
            Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipFloatingOutput)))
            ' The Index is not assigned automatically and must be set explicitly.
            IndexProperty.AutoAssign = False
        End Sub
#End Region

#Region " Methods "

        ''' <summary>
        ''' Both constructors call this, so ports are never read from the stream. The port names are
        ''' the keys used by the port properties. "Position" exists in both the input and the output
        ''' collections.
        ''' </summary>
        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Position", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Position", PortType.Numeric, False))
            ' Properties and callers find ports by name, not by position, so the order of these
            ' adds matters only where the collection is enumerated.
            Me.OutputPorts.Add(New OutputPort(Me, "Close", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Open", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "PositionMode", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "StateMode", PortType.Numeric, False))
            ' The two mode outputs start hidden and use a boolean format labelled MANUAL and AUTO.
            Me.OutputPorts("PositionMode").Visible = False
            Me.OutputPorts("StateMode").Visible = False
            Me.OutputPorts("PositionMode").Format = New BooleanFormat("MANUAL", "AUTO")
            ' Each mode port gets its own BooleanFormat instance, so changing one port's format
            ' does not affect the other.
            Me.OutputPorts("StateMode").Format = New BooleanFormat("MANUAL", "AUTO")

            ' Position is marked as the primary output.
            Me.PositionOutput.SetIsPrimary(True)
        End Sub

        ''' <summary>
        ''' Ports come from the constructor, and only the shape properties are copied.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' New runs CreatePorts and sets Width to 120, so the clone holds new port objects
            ' rather than this block's ports.
            Dim fansBlock = New FloatingOutput()
            Me.CopyShapeProperties(fansBlock)
            Return fansBlock
        End Function

#End Region

    End Class

End Namespace
