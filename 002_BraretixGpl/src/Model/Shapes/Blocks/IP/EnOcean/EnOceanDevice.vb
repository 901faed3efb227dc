' Defines a collapsible diagram block that an "Index" property binds to an EnOceanDeviceResource,
' and rebuilds the block's output ports from that resource's points. CreateProperties adds the
' LimitedResourceProperty that IndexProperty, Index and ProgrammaticName read back by name. When
' UpdateContent receives a resource, CreatePorts makes one output port per point and reuses any
' old port whose name matches without regard to case. It then appends the hidden Update and RSSI
' ports. The block state is captured before the old ports are cleared and restored once the new
' set is in place.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Exceptions
Imports System.Runtime.Serialization

Namespace Model.Shapes.Blocks.IP.EnOcean
''' <summary>
''' The "Template:EnOceanDevice" requirement is the same string EnOceanUIPlatformExtension checks
''' before it adds EnOcean items to the resource tree.
''' </summary>
<Serializable(), SinglePlatformRequirement("IP"), SinglePlatformRequirement("Template:EnOceanDevice"), ContextualHelp(2018)>
Public Class EnOceanDevice
    Inherits CollapsibleBlock
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent

    ''' <summary>
    ''' CreatePorts appends these hidden ports after the point ports: Update only when at least one
    ''' point port exists, and RSSI always, as the last port.
    ''' </summary>
    Public Const UpdateOutputPortName As String = "Update"
    Public Const RSSIOutputPortName As String = "RSSI"


    ''' <summary>
    ''' This field is not serialized, but VB runs field initializers in both constructors, so a
    ''' deserialized block also starts with management enabled.
    ''' </summary>
    <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

#Region "Custom Naming"

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            ' Outside a document, or while Index is not yet bound to a resource, the name falls
            ' back to the generic display name of the resource type.
            If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                ' DirectCast requires the bound resource to be an EnOceanDeviceResource; any other
                ' type throws InvalidCastException.
                Return DirectCast(IndexProperty.Resource, EnOceanDeviceResource).GetDefaultNameToDisplay()
            Else
                Return ResourceManager.GetResourceDisplayName(GetType(EnOceanDeviceResource))
            End If

        End Get
    End Property

#End Region

#Region "Properties"
    Protected Overrides Function InternalGetImage() As System.Drawing.Image
        Return GetBlockImage("WirelessModule")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Device
        End Get
    End Property

#End Region

#Region "Init/Dispose"
    Public Sub New()
        MyBase.New()
        ' Only this constructor sets the width; deserialization goes through the protected
        ' constructor, which leaves it to the base.
        Width = 144
    End Sub


#End Region

#Region "Overrides"

    Public Shadows ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
        Get
            ' This reads back the entry CreateProperties adds under "Index", so the two names must
            ' stay in step.
            Return CType(Properties("Index"), LimitedResourceProperty)
        End Get
    End Property


    Public Shadows Property Index As Integer Implements ILimitedResource.Index
        Get
            Return CInt(IndexProperty.Value)
        End Get
        Set(ByVal Value As Integer)
            IndexProperty.Value = Value
        End Set
    End Property

    Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
        Get
            Return GetType(Configuration.IP.EnOcean.EnOceanDeviceResource)
        End Get
    End Property

    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
        Get
            Return m_ResourceManagementEnabled
        End Get
        Set(ByVal value As Boolean)
            m_ResourceManagementEnabled = value
        End Set
    End Property

    Public Overrides ReadOnly Property ExtraInformation As String
        Get
            Return MyBase.ExtraInformation
        End Get
    End Property

#End Region

#Region "Dispose/Init"

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Protected Overrides Sub CreateProperties()
        ' Base properties are created first, then the resource-bound Index property typed by
        ' ResourceType.
        MyBase.CreateProperties()
        'Create a property bound to a resource type (EnOceanDeviceResource)
        Properties.Add(New LimitedResourceProperty("Index", ResourceType))
    End Sub

    Public Overrides Function Clone() As Shape
        Dim copy As New EnOceanDevice()
        ' The copy starts from the default constructor, with width 144, before CopyShapeProperties
        ' transfers this block's values onto it.
        CopyShapeProperties(copy)

        Return copy
    End Function

#End Region


#Region "Support of dynamic and customized ports"


    Private Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

    End Sub

    Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
        ' CType throws InvalidCastException if the resource is not an EnOceanDeviceResource.
        CreatePorts(CType(resource, Configuration.IP.EnOcean.EnOceanDeviceResource))
    End Sub

    ''' <summary>returns true if dynamic ports are used, false if ports are build from skeleton.</summary>
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IResourceDrivenContent.UseDynamicPortCreation
        Get
            ' True only when the block belongs to a document that does not use a skeleton; with no
            ' document the result is False.
            Return Not Document Is Nothing AndAlso Not Document.UsesSkeleton
        End Get
    End Property

    Private Sub CreatePorts(ByVal resource As Configuration.IP.EnOcean.EnOceanDeviceResource)

        ' This captures annotation text, ports, geometry and text before any port is touched;
        ' Restore at the end is called with the rebuilt port set.
        Dim state As BlockState = New BlockState(Me, BlockStateOptions.AnnotationText Or BlockStateOptions.Port Or BlockStateOptions.Geometry Or BlockStateOptions.Text)

        ' Ports that will be created
        Dim inputPortsToCreate As New List(Of InputPort)
        Dim outputPortsToCreate As New List(Of OutputPort)

        ' Stores existing ports
        Dim existingInputPorts As List(Of IPort) = InputPorts.ToList()
        ' Snapshots are taken before Clear, so old port objects can still be matched by name
        ' afterwards.
        Dim existingOutputPorts As List(Of IPort) = OutputPorts.ToList()

        ' order index of the port
        Dim index As Integer = 1

        ' Output ports based on EnOcean Device resource points
        For Each enoceanPoint As Configuration.IP.EnOcean.EnOceanPoint In resource.Points.Value
            ' One Information output per point, in the order of resource.Points, named after the
            ' point's Name value.
            outputPortsToCreate.Add(New OutputPort(Me, enoceanPoint.Name.Value, PortType.Information))
            index = index + 1
        Next
        ' First clear input and output ports
        InputPorts.Clear()
        OutputPorts.Clear()

        ' Try to re-add input ports
        For Each input As InputPort In inputPortsToCreate

            Dim existingPort As InputPort = CType(existingInputPorts.FirstOrDefault(Function(port As IPort) (String.Equals(port.Name, input.Name, StringComparison.InvariantCultureIgnoreCase))), InputPort)
            If (existingPort IsNot Nothing) Then
                ' Make sure to keep the original port priority (for EnOcean block, default is always the port we are working on)
                existingPort.SetPriority(input.Priority)
            End If

            ' Add either the existing port (keep connection) or the new port
            InputPorts.Add(If(existingPort Is Nothing, input, existingPort))

            ' Remove this port from the list (prevent double-insert)
            existingInputPorts.Remove(existingPort)

        Next

        ' Try to re-add output ports
        For Each output As OutputPort In outputPortsToCreate

            ' Matching ignores case. If the old port is "temp" and the point is now "Temp", the
            ' old object is reused and keeps the name "temp". Because a matched port is then
            ' removed from the list, a second point with the same name gets a new port.
            Dim existingPort As OutputPort = CType(existingOutputPorts.FirstOrDefault(Function(port As IPort) (String.Equals(port.Name, output.Name, StringComparison.InvariantCultureIgnoreCase))), OutputPort)

            ' Add either the existing port (keep connection) or the new port
            OutputPorts.Add(If(existingPort Is Nothing, output, existingPort))

            ' Remove this port from the list (prevent double-insert)
            existingOutputPorts.Remove(existingPort)

        Next
        ' At this step Count equals the number of point ports. Points Temp and Humidity give Temp,
        ' Humidity, Update, RSSI, while a resource with no points gives RSSI alone.
        If OutputPorts.Count > 0 Then
            ' Update and RSSI are new objects on every rebuild; they are never looked up among the
            ' old ports.
            OutputPorts.Add(New OutputPort(Me, UpdateOutputPortName, PortType.Information) With {.Format = New BooleanFormat(), .Visible = False})
        End If

        ' Create RSSI Port as last output port (visible = False)
        Dim rssiOutputPort = New OutputPort(Me, RSSIOutputPortName, PortType.Information) With {.Format = New ConstantTextFormat("dBm"), .Visible = False}
        OutputPorts.Add(rssiOutputPort)

        state.Restore(Me)
    End Sub



#End Region
End Class
End Namespace
