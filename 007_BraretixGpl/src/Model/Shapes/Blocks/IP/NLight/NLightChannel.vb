' Models an nLight channel block whose ports mirror the BACnet objects of an assigned channel
' resource. Construction adds only a hidden Number output and records the port counts at that
' point; every port beyond those counts is dynamic. When the resource changes, UpdateContent saves
' the block state and syncs Index. It then removes the dynamic ports, rebuilds them from the
' resource's objects in index order and restores the state. Detaching releases the resource and
' strips the dynamic ports.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Bacnet

Namespace Model.Shapes.Blocks.IP.NLight
  ''' <summary>
  ''' NLight Channel
  ''' </summary>
  <Serializable()>
  <SinglePlatformRequirement("IP")>
  <SinglePlatformRequirement("Template:NLightChannel")>
  <ContextualHelp(2193)>
  Public Class NLightChannel : Inherits Block : Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent
    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Dim name As String

        ' The assigned resource's own name is used only when the block is in a document and a
        ' resource is bound; otherwise the generic display name of the channel resource type is
        ' returned.
        If Document IsNot Nothing AndAlso Not IndexProperty.Resource Is Nothing Then
          name = CType(IndexProperty.Resource, NLightChannelResource).GetDefaultNameToDisplay
        Else
          name = ResourceManager.GetResourceDisplayName(GetType(NLightChannelResource))
        End If

        Return name
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("nLight")
    End Function

    Public Overrides ReadOnly Property Category As Shapes.Blocks.BlockCategory
      Get
        Return BlockCategory.IPSecondary
      End Get
    End Property

    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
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

    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(NLightChannelResource)
      End Get
    End Property

    Protected NotOverridable Overrides Sub CreateProperties()
      ' The Index property holds the bound channel resource, with AutoAssign turned off.
      Properties.Add(New LimitedResourceProperty("Index", ResourceType) With {.AutoAssign = False})
    End Sub

    <NonSerialized>
    Private m_ResourceManagementEnabled As Boolean = True

    Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

    <NonSerialized>
    Private m_StaticInputPortCount As Integer

    <NonSerialized>
    Private m_StaticOutputPortCount As Integer

    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        Return True
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
      Get
        Return OutputPorts("Number")
      End Get
    End Property

    Public Overrides ReadOnly Property ExtraInformation As String
      Get
        Dim info As String

        ' TryCast yields Nothing when no channel resource is bound, which falls back to the base
        ' text.
        Dim channelRes = TryCast(IndexProperty.Resource, NLightChannelResource)
        If channelRes IsNot Nothing Then
          info = NLightResourceHelper.GetChannelInfoFromResource(channelRes).ToString
        Else
          info = MyBase.ExtraInformation
        End If

        Return info
      End Get
    End Property

    Public Sub New()
      MyBase.New()
      CreatePorts()

      Width = 144
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)

      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Digital))
      NumberOutput.Visible = False

      ' Recorded after the static ports exist, so these counts mark where dynamic ports begin. For
      ' example, with no base ports, inputs start at 0 and outputs at 1, after Number.
      m_StaticInputPortCount = InputPorts.Count
      m_StaticOutputPortCount = OutputPorts.Count
    End Sub

    Public Overrides Function Clone() As Shapes.Shape
      Dim shapeClone = New NLightChannel
      CopyShapeProperties(shapeClone)

      Return shapeClone
    End Function

    Private Sub IResourceDrivenContent_DeattachFromResource(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      ' Releasing first and then stripping ports leaves only the static Number output.
      IndexProperty.ReleaseResource()

      RemoveDynamicPorts()
    End Sub

    Public Sub UpdateContent(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      ' State is captured before the ports are torn down so it can be reapplied to the rebuilt
      ' ports; links are excluded from the capture.
      Dim blockState = New BlockState(Me, BlockStateOptions.All And Not BlockStateOptions.Links)
      ' Index is synced only when it is already assigned; a block whose Index is -1 keeps it.
      If Not Index = -1 AndAlso Not Index = resource.Index Then
        Index = resource.Index
      End If

      ' Dynamic ports are removed before any are created, so repeated updates do not stack
      ' duplicate ports.
      RemoveDynamicPorts()
      ' With no resource, the block keeps only its static ports.
      If resource IsNot Nothing Then
        CreateDynamicPorts(resource)
      End If

      blockState.Restore(Me)
    End Sub

    Private Sub RemoveDynamicPorts()
      If InputPorts.Count > 0 Then
        ' Removes everything after the static inputs; when the count equals the static count,
        ' RemoveRange removes nothing.
        InputPorts.RemoveRange(m_StaticInputPortCount, InputPorts.Count - m_StaticInputPortCount)
      End If

      If OutputPorts.Count > 1 Then ' one port is reserved for the Channel index output
        OutputPorts.RemoveRange(m_StaticOutputPortCount, OutputPorts.Count - m_StaticOutputPortCount)
      End If
    End Sub

    Private Sub CreateDynamicPorts(resource As NLightChannelResource)
      Dim objectList = New List(Of NLightBacnetObjectResource)(resource.GetObjects)
      ' The objects are copied and sorted by ascending Index, so port order follows object index
      ' rather than the order GetObjects returns.
      objectList.Sort(Function(first, second) first.Index.CompareTo(second.Index))

      For Each bacnetObject In objectList
        Dim portObjectType = bacnetObject.ObjectType
        ' A NLightChannelOccupiedResource is handled as a BACnet binary input
        If TypeOf bacnetObject Is NLightChannelOccupiedResource Then portObjectType = ObjectType.BinaryInput

        ' For example, a binary value object named X yields input X and outputs X (boolean),
        ' X.OutOfService and X.Update. An analog input named Y yields no input and outputs Y,
        ' Y.OutOfService, Y.Fault and Y.Reliability.
        If portObjectType = ObjectType.AnalogValue OrElse portObjectType = ObjectType.BinaryValue Then InputPorts.Add(New InputPort(Me, bacnetObject.ShortObjectName.Value, PortType.Digital)) ' If RW, add InputPort
        OutputPorts.Add(New OutputPort(Me, bacnetObject.ShortObjectName.Value, PortType.Digital))
        ' The value port just added is looked up again by name to set its boolean format.
        If portObjectType = ObjectType.BinaryInput OrElse portObjectType = ObjectType.BinaryValue Then OutputPorts(bacnetObject.ShortObjectName.Value).Format = New BooleanFormat
        OutputPorts.Add(New OutputPort(Me, bacnetObject.ShortObjectName.Value & "." & NameOf(OutputState.CurrentData.OutOfService), PortType.Digital) With {.Visible = False})
        ' Update flag, available only on input-enabled object (they behave like ReadWriteObjectResource)
        If portObjectType = ObjectType.AnalogValue OrElse portObjectType = ObjectType.BinaryValue Then OutputPorts.Add(New OutputPort(Me, bacnetObject.ShortObjectName.Value & "." & NameOf(OutputState.CurrentData.Update), PortType.Digital) With {.Visible = False})
        ' Available only on input-only objects
        If portObjectType = ObjectType.AnalogInput OrElse portObjectType = ObjectType.BinaryInput Then
          OutputPorts.Add(New OutputPort(Me, bacnetObject.ShortObjectName.Value & "." & NameOf(OutputState.CurrentData.Fault), PortType.Digital) With {.Visible = False})
          OutputPorts.Add(New OutputPort(Me, bacnetObject.ShortObjectName.Value & "." & NameOf(OutputState.CurrentData.Reliability), PortType.Digital) With {.Visible = False, .Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")})
        End If
      Next
    End Sub
  End Class
End Namespace
