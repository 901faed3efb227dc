' Defines the BACnet IP light and sunblind module input block, bound through the "Index"
' limited-resource property to a BacnetIPLightAndSunblindModuleInputResource. The default
' constructor builds a fixed set of ports and sets the formats of the outputs. Its main Output is
' shown with the "Bacnet.Controllers.LightSunblindInputSignal" enumeration. The other outputs and
' the trigger and alarm-inhibit inputs start hidden. When a resource is attached, UpdateContent
' passes SetProgramOnly flags to the two trigger inputs from the resource's broadcast and
' trend-log settings. DeattachFromResource releases the index and resets the name.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes

Namespace Shapes.Blocks.IP

  ''' <summary>
  ''' BacnetLightSunblindModuleInput, 
  ''' Bacnet module which has BacnetLightOutput and BacnetSunblindOutput
  ''' </summary>
  <Serializable(),
    SinglePlatformRequirement("IP.Bacnet"),
    SinglePlatformRequirement("Template:BacnetLightSunblindInput"),
    ContextualHelp(479)>
  Public Class BacnetIPLightSunblindModuleInput
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent
    Implements IBacnetIPObject

#Region "Vars"

    'implementation of ISelfResourceManageable
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' When both a document and a resource exist, the resource's display name is shown; in any
        ' other case the display name of the resource type is returned.
        If Not Me.Document Is Nothing AndAlso Not IndexProperty.Resource Is Nothing Then
          Return IndexProperty.Resource.GetDefaultNameToDisplay
        Else
          Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.IP.BacnetIPLightAndSunblindModuleInputResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("LightSunblindInput")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Input
      End Get
    End Property

#End Region

#Region "IResourceDrivenContent"

    ''' <summary>
    ''' Bacnet Module with has BacnetLightOutput and BacnetSunblindOutput object.
    ''' Index indicates the index number of the object to refer to.
    ''' </summary>
    ''' 

    Public Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        ' Reads the property that CreateProperties added under "Index"; the setter ignores its
        ' argument.
        Return CType(MyBase.Properties.Item("Index"), LimitedResourceProperty)
      End Get
      Set(ByVal value As LimitedResourceProperty)
      End Set
    End Property

    'Main method which assigns index property.
    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        ' CInt turns an unset value into 0.
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    Public Overridable ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
      Get
        ' Sent to the LimitedResourceProperty in CreateProperties, so it decides which resource
        ' type the index selects.
        Return GetType(Configuration.IP.BacnetIPLightAndSunblindModuleInputResource)
      End Get
    End Property

#End Region

#Region "ISelfResourceManageable"

    'Following code is used for assigning new resource to a block
    'Use automatic resource management feature in GPL Shape.CreateResources method.
    'Property specifies if resource can be automaticaly allocated.
    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        ' The property is Private, so it can only be reached through the ISelfResourceManageable
        ' interface; its field returns to True in every constructor, deserialization included.
        Return m_ResourceManagementEnabled
      End Get
      Set(ByVal Value As Boolean)
        m_ResourceManagementEnabled = Value
      End Set
    End Property
#End Region

    Public ReadOnly Property UseDynamicPortCreation As Boolean _
      Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        ' False keeps the port set fixed to what CreatePorts builds.
        Return False
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Output")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Number")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutOfServiceOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("OutOfService")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FaultOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Fault")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Reliability")
      End Get
    End Property


    'Broadcast Trigger Port
    <Browsable(False)>
    Public ReadOnly Property TriggerBroadcastInput As InputPort
      Get
        Return MyBase.InputPorts.Item("TriggerBroadcast")
      End Get
    End Property

    'TrendLog Trigger Port
    <Browsable(False)>
    Public ReadOnly Property TriggerTrendLogInput As InputPort
      Get
        Return MyBase.InputPorts.Item("TriggerTrendLog")
      End Get
    End Property

    'AlarmInhibitInput
    <Browsable(False)>
    Public ReadOnly Property AlarmInhibitInput As InputPort
      Get
        Return MyBase.InputPorts.Item("AlarmInhibit")
      End Get
    End Property

    Public Sub New()
      'Used to auto generate the ports for the block
      CreatePorts()

      'set initial width of new block
      Me.Width = 140

      ' These format lines fetch the ports through the accessors, so they depend on CreatePorts
      ' having run just above.
      Me.OutputOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.LightSunblindInputSignal")
      Me.FaultOutput.Format = New BooleanFormat
      Me.ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      Me.OutOfServiceOutput.Format = New BooleanFormat

    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                      ByVal context As System.Runtime.Serialization.StreamingContext)
      ' Ports are rebuilt after deserialization, but the formats and width from the default
      ' constructor are not reapplied here.
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    Protected Overrides Sub CreateProperties()
      MyBase.CreateProperties()
      MyBase.Properties.Add(New LimitedResourceProperty("Index", ResourceType))
      ' Unlike the light output block, this block does not set AllowCustomBlockCopy on its index
      ' property.
      IndexProperty.AutoAssign = False
    End Sub

    ''' <summary>
    ''' Private rather than Overridable, so a subclass cannot change this port set.
    ''' </summary>
    Private Sub CreatePorts()
      ' Input Ports
      MyBase.InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.Digital))
      MyBase.InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Digital))
      'alarm inhibit port
      MyBase.InputPorts.Add(New InputPort(Me, "AlarmInhibit", PortType.Digital))

      'Output Ports
      MyBase.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Digital))

      ' Both trigger inputs start hidden and with SetProgramOnly(True) until UpdateContent reads
      ' the resource's settings.
      TriggerBroadcastInput.Visible = False
      TriggerBroadcastInput.SetProgramOnly(True)
      TriggerTrendLogInput.Visible = False
      TriggerTrendLogInput.SetProgramOnly(True)
      AlarmInhibitInput.Visible = False
      ' Output is the only visible, primary port; the status outputs are all hidden.
      OutputOutput.SetIsPrimary(True)
      NumberOutput.Visible = False
      OutOfServiceOutput.Visible = False
      FaultOutput.Visible = False
      ReliabilityOutput.Visible = False
    End Sub

    Public Overrides Function Clone() As Shape
      ' The default constructor supplies the ports and formats first, and CopyShapeProperties then
      ' copies this block's properties onto the new instance.
      Dim other As New BacnetIPLightSunblindModuleInput
      Me.CopyShapeProperties(other)

      Return other
    End Function

#Region "IResourceDrivenContent Implementaion"

    Public Sub DeattachFromResource(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      ' The resource argument is ignored; the index property releases whatever it holds, and the
      ' base class then resets the name.
      IndexProperty.ReleaseResource()
      MyBase.ResetName()
    End Sub

    Public Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      Dim lightSunblindInput As Configuration.IP.BacnetIPLightAndSunblindModuleInputResource
      ' Nothing is skipped by the check below, while any other resource type makes CType throw an
      ' InvalidCastException.
      lightSunblindInput = CType(resource, Configuration.IP.BacnetIPLightAndSunblindModuleInputResource)
      If Not lightSunblindInput Is Nothing Then

        'Broadcast trigger port
        TriggerBroadcastInput.SetProgramOnly(
          lightSunblindInput.BroadcastMode.Value = Configuration.IP.BacnetIPNetworkValueBroadcastMode.None)

        'TrendLog trigger port
        TriggerTrendLogInput.SetProgramOnly(
          Not lightSunblindInput.GenerateTrendLogProperty.Value)

      End If
    End Sub

#End Region

  End Class

End Namespace
