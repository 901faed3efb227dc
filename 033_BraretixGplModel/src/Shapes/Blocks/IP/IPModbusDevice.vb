' Presents a Modbus device resource as a diagram block whose ports mirror the resource's points.
' When the resource changes, UpdateContent rebuilds the port lists in CreatePorts and then sets
' value formats in ConfigurePortFormats, which looks up the rebuilt output ports by name and so
' must run second. CreatePorts records each port's point id and role suffix in the non-serialized
' m_PointPortsInfo map. A later rebuild uses that map to reuse the existing port object for the
' same point and role instead of replacing it. After deserialization the map is Nothing, so the
' first rebuild creates every port fresh.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization
Imports System.Drawing

Namespace Shapes.Blocks.IP

    <Serializable()> <SinglePlatformRequirement("IP")> <SinglePlatformRequirement("Template:ModbusDevice")> <ContextualHelp(4)> Public Class IPModbusDevice
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

        ''' <summary>
        ''' Identifies a generated port by its role suffix (empty for a value port, otherwise
        ''' ".Status", ".Update" or ".Trigger") and the id of its point; together with the port's
        ''' type, this pair is what rebuilds match on.
        ''' </summary>
        Private Class PointPortInfo

            Public ReadOnly Property Suffix As String

            Public ReadOnly Property Id As Integer

            Public Sub New(ByVal suffix As String, ByVal id As Integer)
                _Suffix = suffix
                _Id = id
            End Sub

            ''' <summary>
            ''' The name is the point's current name plus the suffix, e.g. point "Temp" with
            ''' ".Status" gives "Temp.Status".
            ''' </summary>
            Public Function FormatPointPortName(ByVal point As IPModbusPoint) As String
                Return String.Concat(point.Name.Value, Suffix)
            End Function
        End Class

        ''' <summary>
        ''' Non-serialized, but VB field initializers also run in the deserialization constructor,
        ''' so the flag is True again after loading.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Ports built by the last CreatePorts, mapped to their point id and suffix; Nothing before
        ''' the first rebuild, which makes FindExistingMatchingPointPort match nothing.
        ''' </summary>
        <NonSerialized()> Private m_PointPortsInfo As Dictionary(Of IPort, PointPortInfo)

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Uses the bound resource's own display name once the block is in a document and
                ' Index resolves to a resource; otherwise falls back to the generic display name
                ' of the resource type.
                If (Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing) Then
                    Return CType(IndexProperty.Resource, IPModbusDeviceResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(IPModbusDeviceResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("GenericExtension")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Variable
            End Get
        End Property

        ''' <summary>
        ''' Returns the "Index" entry added in CreateProperties; the cast assumes that entry holds a
        ''' LimitedResourceProperty.
        ''' </summary>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CType(IndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        Public Overridable ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(IPModbusDeviceResource)
            End Get
        End Property

        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                Return MyBase.ExtraInformation
            End Get
        End Property

        ''' <summary>
        ''' Always True; the block's ports are rebuilt from the resource by CreatePorts.
        ''' </summary>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return True
            End Get
        End Property

        Public Sub New()
            Width = 144
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Ties the Index property to the type from ResourceType; ProgrammaticName later casts the
        ''' resolved resource to IPModbusDeviceResource.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", ResourceType))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IPModbusDevice()
            CopyShapeProperties(result)
            Return result
        End Function

        Public Sub DeattachFromResource(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

        End Sub

        ''' <summary>
        ''' The resource must be an IPModbusDeviceResource, or DirectCast throws. Formats are
        ''' applied to the output ports that CreatePorts has just placed in OutputPorts.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            CreatePorts(DirectCast(resource, IPModbusDeviceResource))
            ConfigurePortFormats(DirectCast(resource, IPModbusDeviceResource))
        End Sub

        ''' <summary>
        ''' Builds the wanted ports point by point, then refills InputPorts and OutputPorts, reusing
        ''' any old port with the same type, suffix and point id. E.g. a ReadWrite point "Temp"
        ''' followed by a ReadOnly point "Level" yields the inputs "Temp" (priority 1),
        ''' "Temp.Trigger" (2) and "Level.Trigger" (3). It also yields the outputs "Temp",
        ''' "Temp.Status", "Temp.Update", "Level", "Level.Status" and "Level.Update".
        ''' </summary>
        Private Sub CreatePorts(ByVal resource As IPModbusDeviceResource)
            ' Captured before the port lists are cleared and reapplied by state.Restore once they
            ' are refilled.
            Dim state As New BlockState(Me, BlockStateOptions.All)
            Dim newInputPorts As New List(Of InputPort)()
            Dim newOutputPorts As New List(Of OutputPort)()
            Dim portsInfo As New Dictionary(Of IPort, PointPortInfo)()
            ' One counter serves both value and trigger input ports, so input priorities run 1, 2,
            ' 3 and so on in point order, without gaps.
            Dim triggerPortsPriority As Integer = 1

            ' Create new "0" suffixed ports and new ".Trigger" input ports
            For Each point In resource.Points.Value
                ' Input ports (to send data)
                If point.AccessType.Value = ModbusPointAccessType.WriteOnly OrElse point.AccessType.Value = ModbusPointAccessType.ReadWrite Then
                    ' An empty suffix makes the value port's name exactly the point name, which
                    ' ConfigurePortFormats relies on for output ports.
                    Dim info As New PointPortInfo(String.Empty, point.Id.Value)
                    Dim valuePort As New InputPort(Me, info.FormatPointPortName(point), PortType.Extended, False, triggerPortsPriority)
                    newInputPorts.Add(valuePort)
                    portsInfo(valuePort) = info
                    triggerPortsPriority += 1
                End If

                ' Output ports (to receive data). Create "0", "0.Status" and "0.Update" ports.
                If point.AccessType.Value = ModbusPointAccessType.[ReadOnly] OrElse point.AccessType.Value = ModbusPointAccessType.ReadWrite Then
                    ' "0" port
                    Dim info As New PointPortInfo(String.Empty, point.Id.Value)
                    Dim valuePort As New OutputPort(Me, info.FormatPointPortName(point), PortType.Extended)
                    newOutputPorts.Add(valuePort)
                    portsInfo(valuePort) = info

                    ' "0.Status" port
                    info = New PointPortInfo(".Status", point.Id.Value)
                    ' Hidden status output carrying the "Modbus.Status" enumeration format.
                    Dim statusPort As New OutputPort(Me, info.FormatPointPortName(point), PortType.Extended) With {
                        .Visible = False,
                        .Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Modbus.Status")
                    }
                    newOutputPorts.Add(statusPort)
                    portsInfo(statusPort) = info

                    ' "0.Update" port
                    info = New PointPortInfo(".Update", point.Id.Value)
                    Dim updatePort As New OutputPort(Me, info.FormatPointPortName(point), PortType.Extended) With {
                        .Visible = False
                    }
                    newOutputPorts.Add(updatePort)
                    portsInfo(updatePort) = info
                End If

                ' Trigger port
                Dim triggerInfo As New PointPortInfo(".Trigger", point.Id.Value)
                ' Every point gets a hidden trigger input, whatever its access type.
                Dim triggerInputPort As New InputPort(Me, triggerInfo.FormatPointPortName(point), PortType.Extended, False, triggerPortsPriority) With {
                    .Visible = False
                }
                newInputPorts.Add(triggerInputPort)
                portsInfo(triggerInputPort) = triggerInfo
                triggerPortsPriority += 1
            Next

            ' Clear deletable ports
            InputPorts.Clear()
            ' The loops below add back only ports that correspond to a current point and role.
            OutputPorts.Clear()

            ' Restore input ports (those not Modbus points and also Modbus point related input ports)
            For Each newInputPort In newInputPorts
                ' Matching is by point id and suffix rather than by name, so a renamed point keeps
                ' its old port object, which is renamed just below.
                Dim matchingPort = CType(FindExistingMatchingPointPort(newInputPort, portsInfo), InputPort)

                If (matchingPort IsNot Nothing) Then
                    ' Ensure the existing input port name (XXX or XXX.Trigger) is still valid
                    If Not String.Equals(matchingPort.Name, newInputPort.Name) Then
                        matchingPort.SetName(newInputPort.Name)
                    End If

                    ' Ensure the existing input port priority is up to date (XXX.Trigger. Priorities must be reordered on each fieldbus modification)
                    matchingPort.SetPriority(newInputPort.Priority)

                    ' Keep only the modified ports in the portsInfo member (to make sure the found ports will be removed from this dictionary in the final resolution)
                    portsInfo.Remove(newInputPort)
                    ' Replaces the fresh port's entry with the reused port's entry, so the map
                    ' saved at the end keys the ports actually placed in InputPorts.
                    portsInfo(matchingPort) = m_PointPortsInfo(matchingPort)
                End If

                ' Uses the reused port when there is one, otherwise the freshly built port.
                InputPorts.Add(If(matchingPort IsNot Nothing, CType(matchingPort, IPort), newInputPort))
            Next

            ' Restore output ports (those not Modbus points and also Modbus point related output ports)
            For Each newOutputPort In newOutputPorts
                Dim matchingPort = CType(FindExistingMatchingPointPort(newOutputPort, portsInfo), OutputPort)

                If (matchingPort IsNot Nothing) Then
                    ' Ensure the existing output port name (XXX, XXX.Status, XXX.Update or any other output ports) is still valid
                    If Not String.Equals(matchingPort.Name, newOutputPort.Name) Then
                        matchingPort.SetName(newOutputPort.Name)
                    End If

                    ' Keep only the modified ports in the portsInfo member (to make sure the found ports will be removed from this dictionary in the final resolution)
                    portsInfo.Remove(newOutputPort)
                    ' Same swap as for inputs: the map ends up keyed by the output ports actually
                    ' on the block.
                    portsInfo(matchingPort) = m_PointPortsInfo(matchingPort)
                End If

                OutputPorts.Add(If(matchingPort IsNot Nothing, CType(matchingPort, IPort), newOutputPort))
            Next

            ' Reapplies the snapshot taken before the rebuild, now that both port lists are
            ' filled.
            state.Restore(Me)
            ' Replaces the map, so the next rebuild matches against exactly the ports now on the
            ' block.
            m_PointPortsInfo = portsInfo
        End Sub

        Private Function FindExistingMatchingPointPort(ByVal newPort As IPort, ByVal newPointPortsInfo As Dictionary(Of IPort, PointPortInfo)) As IPort
            Dim newPortInfo As PointPortInfo = Nothing

            ' CreatePorts records each new port before calling here, so this lookup finds it
            ' there; an unknown port gets no match.
            If Not newPointPortsInfo.TryGetValue(newPort, newPortInfo) Then
                Return Nothing
            End If

            ' No previous rebuild to match against, e.g. after deserialization.
            If m_PointPortsInfo Is Nothing Then
                Return Nothing
            End If

            Dim newPortType = newPort.GetType()

            ' Type is compared because a ReadWrite point has an input and an output value port
            ' with the same id and empty suffix. With several matches the first is used; with
            ' none, FirstOrDefault yields an empty pair whose Key is Nothing.
            Return m_PointPortsInfo.FirstOrDefault(Function(i) i.Key.GetType() Is newPortType AndAlso i.Value.Suffix = newPortInfo.Suffix AndAlso i.Value.Id = newPortInfo.Id).Key
        End Function

        ''' <summary>
        ''' The join pairs points with output ports whose name equals the point name, i.e. the value
        ''' ports only, so ".Status" and ".Update" ports keep their formats.
        ''' </summary>
        Private Sub ConfigurePortFormats(ByVal resource As IPModbusDeviceResource)
            ' Links the points of the resource with the Block's output ports
            Dim pointsWithPorts = From point In resource.Points.Value
                                  Join pointPort In OutputPorts.ToList().Select(Function(p) CType(p, Port)) On point.Name.Value Equals pointPort.Name
                                  Select New With {.port = pointPort, point}

            ' Set the format for the output ports 
            For Each item In pointsWithPorts
                Select Case item.point.RegisterType.Value
                    ' Register values always get a fresh engineering-units format built from the
                    ' point's current units.
                    Case ModbusRegisterType.InputRegister, ModbusRegisterType.HoldingRegister
                        item.port.Format = New EngineeringUnitsFormat(item.point.ValueUnits.Value)
                    Case ModbusRegisterType.Coil, ModbusRegisterType.DiscreteInput
                        ' An existing BooleanFormat is kept, so only a missing or non-boolean
                        ' format is replaced; register types not listed here leave the port's
                        ' format unchanged.
                        If item.port.Format Is Nothing Then
                            item.port.Format = New BooleanFormat("TRUE", "FALSE")
                        ElseIf Not TypeOf item.port.Format Is BooleanFormat Then
                            item.port.Format = New BooleanFormat("TRUE", "FALSE")
                        End If
                End Select
            Next
        End Sub
    End Class
End Namespace
