Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Collections

Namespace Model.Shapes.Blocks.IP.MBus

    ''' <summary>
    ''' The <see cref="MBusDevice"/> allows using an M-Bus device.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("IP")>
    <SinglePlatformRequirement("Template:MBusDevice")>
    <ContextualHelp(2011)>
    Public Class MBusDevice
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

        ''' <summary>
        ''' The compilation recognises the hidden ports by these endings and strips them to find the
        ''' point name. Changing them also changes the names of the update and status ports.
        ''' </summary>
        Public Const UpdatePortNameEnding As String = ".Update"
        Public Const StatusPortNameEnding As String = ".Status"

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' The block may not be in a document yet, or may have no resource assigned. In
                ' that case it falls back to the display name of the resource type.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return CType(IndexProperty.Resource, MBusDeviceResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(MBusDeviceResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image

            Return GetBlockImage("GenericExtension")

        End Function
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Miscellaneous
            End Get
        End Property

        Public ReadOnly property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return CType(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CType(IndexProperty.Value, Integer)
            End Get
            Set(value As Integer)
                IndexProperty.Value = value
            End Set
        End Property

        Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(MBusDeviceResource)
            End Get
        End Property
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' While this is True, UseDynamicPortCreation reports False.
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerInput As InputPort
            Get
                Return CType(InputPorts("Trigger"), InputPort)
            End Get
        End Property

        Public Overrides ReadOnly Property ExtraInformation As String
            Get
                Return MyBase.ExtraInformation
            End Get
        End Property

        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IResourceDrivenContent.UseDynamicPortCreation
            Get
                Return Not ResourceManagementEnabled
            End Get
        End Property

        Public Sub New()

            MyBase.New()
            Width = 144

        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

        End Sub

        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()

            ' The name "Index" must match the lookup in IndexProperty, which casts the result to
            ' LimitedResourceProperty.
            Properties.Add(New LimitedResourceProperty("Index", ResourceType))

        End Sub

        Public Overrides Function Clone() As Shape

            Dim anotherBlock As New MBusDevice()
            CopyShapeProperties(anotherBlock)

            Return (anotherBlock)
        End Function
        ''' <summary>
        ''' Nothing is done on detach, so the ports built for the last resource stay on the block.
        ''' </summary>
        Private Sub IResourceDrivenContent_DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

        End Sub

        Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            ' The resource must be a non-null MBusDeviceResource. The cast and the reading of
            ' Points depend on it.
            CreatePorts(CType(resource, MBusDeviceResource))
        End Sub

        ''' <summary>
        ''' Identifies a point port by its name suffix and device point id rather than by its name.
        ''' This lets a renamed point keep its port.
        ''' </summary>
        Private Class PointPortInfo
            Public ReadOnly Property Suffix As String
            Public ReadOnly Property Id As Integer

            Public Sub New(suffix As String, id As Integer)
                _Suffix = suffix
                _Id = id
            End Sub

            Public Function FormatPointPortName(ByVal point As Configuration.IP.MBus.MBusPoint) As String
                ' For example, a point named "Energy" with suffix ".Update" gives "Energy.Update".
                ' The empty suffix gives the value port, which is named after the point alone.
                Return $"{point.Name.Value}{Suffix}"
            End Function
        End Class
        ''' <summary>
        ''' Rebuilds the ports from the resource: one hidden trigger input, and three outputs per
        ''' point in the order value, update, status. Existing port instances are reused where they
        ''' match, so their links survive.
        ''' </summary>
        Private Sub CreatePorts(resource As Configuration.IP.MBus.MBusDeviceResource)
            ' The state is captured before the port collections are cleared, so it can be restored
            ' onto the rebuilt ports.
            Dim blockState As New BlockState(Me, BlockStateOptions.InputsOutputs Or BlockStateOptions.Links Or BlockStateOptions.BarSegments)

            Dim newInputPorts = New List(Of InputPort)

            Dim newOutputPorts = New List(Of OutputPort)
            Dim newPointPortsInfo = New Dictionary(Of IPort, PointPortInfo)

            ' The old ports are copied before InputPorts.Clear(), so the old instances can still
            ' be found by name.
            Dim oldInputPorts = InputPorts.ToList()

            '==================================================================
            ' Add inputs
            '==================================================================
            newInputPorts.Add(New InputPort(Me, "Trigger", PortType.Data, False, 1) With {.Visible = False})

            '==================================================================
            ' Add outputs
            '==================================================================
            For Each point In resource.Points.Value
                ' fmt stays Nothing when no standard VIF is selected and the VIFE unit is
                ' MBUS_NO_UNITS. The value port then has no unit format.
                Dim fmt As PortFormat = Nothing
                If point.IsStandardVifSelected Then
                    fmt = New EngineeringUnitsFormat(CType(point.Unit.Value, Braretix.Network.Data.Units.EngineeringUnits))
                ElseIf point.VifeUnit.Value <> Braretix.Network.Data.Units.EngineeringUnits.MBUS_NO_UNITS Then
                    fmt = New EngineeringUnitsFormat(point.VifeUnit.Value)
                End If
                Dim pointPortInfo = New PointPortInfo(String.Empty, point.Id.Value)
                Dim valuePort As OutputPort = New OutputPort(Me, pointPortInfo.FormatPointPortName(point), PortType.Data) With {.Format = fmt}
                newOutputPorts.Add(valuePort)
                ' The dictionary is keyed by port reference. This is the information
                ' FindExistingMatchingPointPort compares against the previous mapping.
                newPointPortsInfo(valuePort) = pointPortInfo

                pointPortInfo = New PointPortInfo(UpdatePortNameEnding, point.Id.Value)
                Dim updatePort As OutputPort = New OutputPort(Me, pointPortInfo.FormatPointPortName(point), PortType.Data) With {.Visible = False}
                newOutputPorts.Add(updatePort)
                newPointPortsInfo(updatePort) = pointPortInfo

                pointPortInfo = New PointPortInfo(StatusPortNameEnding, point.Id.Value)
                Dim statusPort As OutputPort = New OutputPort(Me, pointPortInfo.FormatPointPortName(point), PortType.Data) With {.Visible = False}
                statusPort.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("MBus.Status")
                newOutputPorts.Add(statusPort)
                newPointPortsInfo(statusPort) = pointPortInfo

            Next

            '==================================================================
            ' Update lists of ports.
            '==================================================================

            ' NOTE: Make sure to retrieve the port from the old list of ports before clearing the collection
            '       to keep the same reference, in order to allow incoming links in this block to be preserved when ports are recreated.
            '       This is used by the resource management.

            InputPorts.Clear()
            OutputPorts.Clear()

            For Each newPort In newInputPorts

                ' Inputs are matched by exact name. The old instance keeps its links and takes the
                ' priority of the new definition.
                Dim oldPort = CType(oldInputPorts.FirstOrDefault(Function(port) String.Equals(port.Name, newPort.Name, StringComparison.InvariantCulture)), InputPort)
                If oldPort IsNot Nothing Then

                    oldPort.SetPriority(newPort.Priority)
                End If

                InputPorts.Add(If(oldPort Is Nothing, newPort, oldPort))
                ' When nothing matched, oldPort is Nothing and Remove simply returns False.
                oldInputPorts.Remove(oldPort)
            Next

            For Each port In newOutputPorts

                ' Outputs are matched by port type, suffix and point id, not by name, so a point
                ' rename keeps the same port.
                Dim alreadyExistingPort = CType(FindExistingMatchingPointPort(port, newPointPortsInfo), OutputPort)
                If alreadyExistingPort IsNot Nothing Then
                    ' Ensure the port name is updated if it has been renamed.
                    If Not String.Equals(alreadyExistingPort.Name, port.Name) Then
                        alreadyExistingPort.SetName(port.Name)
                    End If

                    ' Update the mapping between the block's point port and the resource point.
                    newPointPortsInfo.Remove(port)
                    ' The reused port inherits its previous mapping entry, which has the same
                    ' suffix and id. The discarded new port is dropped from the mapping.
                    newPointPortsInfo(alreadyExistingPort) = m_PointPortsInfo(alreadyExistingPort)
                End If
                ' Ports with no match are added as new ports, without links.
                Dim newOutputPort As OutputPort = If(alreadyExistingPort, port)
                OutputPorts.Add(newOutputPort)
            Next

            '==================================================================
            ' Restore the block content.
            '==================================================================
            blockState.Restore(Me)

            ' The mapping is replaced only after the ports are rebuilt. The field is
            ' non-serialized, so after deserialization it is Nothing and the first rebuild reuses
            ' no output port.
            m_PointPortsInfo = newPointPortsInfo
        End Sub

        ''' <summary>
        ''' Finds the pre-existing output port in the block that matches the specified port.
        ''' </summary>
        ''' <param name="newPort">A new (potential) output port.</param>
        ''' <param name="newPointPortsInfo">The mapping between the newPort and the resource point.</param>
        ''' <returns>An existing port in the block that matches the specified port. Null if no matching port is found (the newPort is a new point).</returns>
        Private Function FindExistingMatchingPointPort(newPort As IPort, newPointPortsInfo As Dictionary(Of IPort, PointPortInfo)) As IPort

            ' Try getting the new point mapping for the new output port.
            Dim newPointInfo As PointPortInfo = Nothing
            ' A port that was not recorded in the new mapping can never match an old one.
            If Not newPointPortsInfo.TryGetValue(newPort, newPointInfo) Then
                ' The mapping info could not be retrieved.
                Return Nothing
            End If
            If m_PointPortsInfo Is Nothing Then
                ' There is no existing point mapping info
                Return Nothing
            End If

            ' The comparison uses the exact runtime type, so a subclass does not match its base
            ' type.
            Dim portType = newPort.GetType()

            ' When nothing matches, FirstOrDefault returns a default pair whose Key is Nothing.
            ' That Nothing is what the function returns.
            Dim matchingPort = m_PointPortsInfo.FirstOrDefault(
                Function(i)
                    ' The point is conserved only if it is of the same port type,
                    ' has the same name suffix and is associated with the same device point id.
                    ' (e.g. drop the link in case the user changed the device point associated with the block point port).
                    '
                    ' note that sometimes we should also verify the the point uuid remains the same, but the point uuid ensures
                    ' global uniqueness; M-Bus does not encode this so the id will have to suffice for M-Bus.
                    Dim pointMatches = i.Key.GetType() Is portType _
                                        AndAlso String.Equals(i.Value.Suffix, newPointInfo.Suffix) _
                                        AndAlso i.Value.Id = newPointInfo.Id

                    Return pointMatches
                End Function).Key

            Return matchingPort
        End Function

        ''' <summary>
        ''' Maintains a mapping between the block's point port and the associated output port suffix and resource point.
        ''' </summary>
        <NonSerialized()>
        Private m_PointPortsInfo As Dictionary(Of IPort, PointPortInfo)
    End Class

End Namespace
