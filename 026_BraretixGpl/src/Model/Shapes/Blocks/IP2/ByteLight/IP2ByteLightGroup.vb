' Defines the IP2 form of a byte-light group block, bound to an IP2ByteLightGroupResource for its
' configuration and its display name. When the base class asks it to, the block adds three hidden
' analog alarm inputs. These are the high limit, low limit and deadband. The three accessor
' properties then find those ports in InputPorts by the same string keys, so the keys in
' CreateAlarmInputPorts and in the properties must stay identical. Clone builds a new instance and
' copies this shape's properties onto it.
Imports System.Runtime.Serialization
Namespace Model.Shapes.Blocks.IP2.ByteLight
    <Serializable> _
    <SinglePlatformRequirement("IP2")> _
    <SinglePlatformRequirement("Template:ByteLightGroup")> _
    Public Class IP2ByteLightGroup
        Inherits IP.ByteLight.ByteLightGroup

#Region "Public Properties"
        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(Configuration.IP2.ByteLight.IP2ByteLightGroupResource)
            End Get
        End Property

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Falls back to the resource type's registered display name when the block has no
                ' document or no bound resource.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    ' DirectCast throws if the bound resource is not an IP2ByteLightGroupResource.
                    Return DirectCast(IndexProperty.Resource, Configuration.IP2.ByteLight.IP2ByteLightGroupResource).GetDefaultNameToDisplay()
                Else
                    Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.IP2.ByteLight.IP2ByteLightGroupResource))
                End If
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property AlarmLowLimitInput As InputPort
            Get
                ' Lookup by key, so this only works after CreateAlarmInputPorts has added the
                ' port.
                Return InputPorts("AlarmLowLimit")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property AlarmHighLimitInput As InputPort
            Get
                Return InputPorts("AlarmHighLimit")
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property AlarmDeadbandInput As InputPort
            Get
                Return InputPorts("AlarmDeadband")
            End Get
        End Property
#End Region

#Region "Constructor"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Deserialization constructor, delegating to the base so its serialized state is restored.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#Region "Public Methods"
        Protected Overrides Sub CreateAlarmInputPorts()
            ' Keys used here must match those read by the accessor properties above.
            InputPorts.Add(New InputPort(Me, "AlarmHighLimit", PortType.Analog, False, 8))
            InputPorts.Add(New InputPort(Me, "AlarmLowLimit", PortType.Analog, False, 9))
            InputPorts.Add(New InputPort(Me, "AlarmDeadband", PortType.Analog, False, 10))
            ' Visibility is set only after all three ports exist, because each accessor looks its
            ' port up by key.
            AlarmHighLimitInput.Visible = False
            AlarmLowLimitInput.Visible = False
            AlarmDeadbandInput.Visible = False
        End Sub

        Public Overrides Function Clone() As Shape
            ' Clone uses the public constructor and then copies state, so it does not depend on
            ' serialization.
            Dim shape As New IP2ByteLightGroup()
            CopyShapeProperties(shape)
            Return shape
        End Function
#End Region
    End Class
End Namespace
