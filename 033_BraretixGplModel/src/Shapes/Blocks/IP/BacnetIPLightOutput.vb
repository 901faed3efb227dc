' Defines the BACnet IP light output block, whose ports and labels follow a
' BacnetIPLightOutputResource chosen through the "Index" limited-resource property. The default
' constructor builds the ports and then sets the formats of the status outputs. CreateProperties
' registers "Index", and the port accessors look ports up by the names CreatePorts gives them.
' When a resource is attached, UpdateContent copies its format onto Output and Feedback. It also
' passes SetProgramOnly flags to the trigger, DALI and Color ports from the resource's broadcast,
' trend-log, output-type and color settings. DeattachFromResource releases the index and resets
' the name.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes


Namespace Shapes.Blocks.IP

  ''' <summary>
  ''' BacnetLightOutput
  ''' </summary>
  <Serializable(),
    SinglePlatformRequirement("IP.Bacnet"),
    SinglePlatformRequirement("Template:BacnetLightOutput"), 
    ContextualHelp(481)>
  Public Class BacnetIPLightOutput
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent
    Implements IBacnetIPObject

#Region "Var"

    'implementation of ISelfResourceManageable
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' The resource's own display name is used only when the block sits in a document and has a
        ' resource; otherwise the generic display name of the resource type is returned, so a
        ' block in the toolbox or a detached block shows the type name.
        If Not Me.Document Is Nothing AndAlso Not IndexProperty.Resource Is Nothing Then
          Return IndexProperty.Resource.GetDefaultNameToDisplay
        Else
          Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.IP.BacnetIPLightOutputResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("LightOutput")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Hvac
      End Get
    End Property

    ''' <summary>
    ''' Each port accessor looks its port up by a name string, which must match the name used in
    ''' CreatePorts exactly.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property DimmingDisabledInput As InputPort
      Get
        Return MyBase.InputPorts.Item("DimmingDisabled")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FunctionInput As InputPort
      Get
        Return MyBase.InputPorts.Item("Function")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property InputInput As InputPort
      Get
        Return MyBase.InputPorts.Item("Input")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PriorityInput As InputPort
      Get
        Return MyBase.InputPorts.Item("Priority")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TriggerInput As InputPort
      Get
        Return MyBase.InputPorts.Item("Trigger")
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property ColorInput As InputPort
      Get
        Return MyBase.InputPorts.Item("Color")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Output")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FeedbackOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Feedback")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RuntimeOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Runtime")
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
    Public ReadOnly Property PriorityOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Priority")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FaultOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Fault")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DaliFaultOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("DaliFault")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("Reliability")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DaliReliabilityOutput As OutputPort
      Get
        Return MyBase.OutputPorts.Item("DaliReliability")
      End Get
    End Property

#End Region

    Public Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        ' The value lives in the Properties collection under "Index" and is added there by
        ' CreateProperties, so this getter works only after CreateProperties has run; the setter
        ' ignores its argument.
        Return CType(MyBase.Properties.Item("Index"), LimitedResourceProperty)
      End Get
      Set(ByVal value As LimitedResourceProperty)
      End Set
    End Property

    'Main method which assigns index property.
    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        ' CInt turns an unset (Nothing) value into 0 and rounds a fractional value to an integer.
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    Public Overridable ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
      Get
        ' CreateProperties passes this type to the "Index" property, so a subclass that overrides
        ' it changes which resources the index can refer to.
        Return GetType(Configuration.IP.BacnetIPLightOutputResource)
      End Get
    End Property

#Region "ISelfResourceManageable"
    'Following code is used for assigning new resource to a block
    'Use automatic resource management feature in GPL Shape.CreateResources method.
    'Property specifies if resource can be automaticaly allocated.
    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        ' The backing field is NonSerialized, and its initializer runs in both constructors, so
        ' after deserialization it is True again whatever it was before.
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
        ' Always False, so this block keeps the fixed port set built in CreatePorts.
        Return False
      End Get
    End Property

    <Browsable(False)>
    Public Overrides ReadOnly Property Version As String
      Get
        Return "2"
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

    ''' <summary>
    ''' CreatePorts must run before the format lines below, because they fetch the ports by name and
    ''' those ports exist only once CreatePorts has added them.
    ''' </summary>
    Public Sub New()
      'Used to auto generate the ports for the block
      CreatePorts()

      'set initial width of new block
      Width = 160

      'Set port formats
      MyBase.OutputPorts.Item("Fault").Format = New BooleanFormat
      MyBase.OutputPorts.Item("DaliFault").Format = New BooleanFormat

      ' Reliability and DaliReliability get their enumeration formats from the shared
      ' GeneralEnumerationManager, keyed by the names given here.
      MyBase.OutputPorts.Item("Reliability").Format =
        CustomEnumerations.GeneralEnumerationManager. _
        Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")

      MyBase.OutputPorts.Item("DaliReliability").Format =
        CustomEnumerations.GeneralEnumerationManager. _
        Instance.GetEnumerationFormat("Bacnet.Controllers.DaliReliability")

      MyBase.OutputPorts.Item("OutOfService").Format = New BooleanFormat
      MyBase.OutputPorts.Item("Priority").Format =
        CustomEnumerations.GeneralEnumerationManager.
        Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
      ' Runtime is shown in seconds; Output and Feedback get no format here because UpdateContent
      ' copies the resource's format onto them.
      MyBase.OutputPorts.Item("Runtime").Format =
        New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Seconds)
    End Sub

    ''' <summary>
    ''' Deserialization rebuilds the ports through CreatePorts but does not reapply the formats or
    ''' the width that the default constructor sets.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                      ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    Protected Overrides Sub CreateProperties()
      MyBase.CreateProperties()
      ' The property has to be added before the next two lines, since IndexProperty reads it back
      ' from the collection by the name "Index".
      MyBase.Properties.Add(New LimitedResourceProperty("Index", ResourceType))
      IndexProperty.AutoAssign = False
      IndexProperty.AllowCustomBlockCopy = True
    End Sub

    ''' <summary>
    ''' The input ports pass a boolean and a number after the port type; among them, only "Input"
    ''' passes True as the boolean.
    ''' </summary>
    Protected Overridable Sub CreatePorts()
      'Input Ports
      MyBase.InputPorts.Add(New InputPort(Me, "Input", PortType.Digital, True, 1))
      MyBase.InputPorts.Add(New InputPort(Me, "Function", PortType.Digital, False, 5))
      MyBase.InputPorts.Add(New InputPort(Me, "DimmingDisabled", PortType.Digital, False, 2))
      MyBase.InputPorts.Add(New InputPort(Me, "Priority", PortType.Digital, False, 4))
      MyBase.InputPorts.Add(New InputPort(Me, "Trigger", PortType.Digital, False, 3))
      MyBase.InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.Digital, False, 6))
      MyBase.InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Digital, False, 7))
      'alarm inhibit port
      MyBase.InputPorts.Add(New InputPort(Me, "AlarmInhibit", PortType.Digital, False, 8))
      MyBase.InputPorts.Add(New InputPort(Me, "Color", PortType.Digital, False, 13))

      'Output Ports
      MyBase.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Feedback", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Runtime", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "DaliFault", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "DaliReliability", PortType.Digital))
      MyBase.OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Digital))

      ' Defaults are given as doubles: Function 7, Priority 16, Trigger 0 and DimmingDisabled 0.
      FunctionInput.DefaultValue = New DefaultValueInfo(7.0R)
      PriorityInput.DefaultValue = New DefaultValueInfo(16.0R)
      TriggerInput.DefaultValue = New DefaultValueInfo(0.0R)
      DimmingDisabledInput.DefaultValue = New DefaultValueInfo(0.0R)

      ' Both trigger ports start hidden and with SetProgramOnly(True); UpdateContent can pass
      ' False once the resource enables broadcast or trend logging.
      TriggerBroadcastInput.Visible = False
      TriggerBroadcastInput.SetProgramOnly(True)
      TriggerTrendLogInput.Visible = False
      TriggerTrendLogInput.SetProgramOnly(True)
      AlarmInhibitInput.Visible = False
      ColorInput.Visible = True

      ' Output is marked as the primary port; every other output except Feedback and Runtime
      ' starts hidden.
      OutputOutput.SetIsPrimary(True)
      NumberOutput.Visible = False
      OutOfServiceOutput.Visible = False
      FaultOutput.Visible = False
      ReliabilityOutput.Visible = False
      DaliFaultOutput.Visible = False
      ' The DALI outputs start with SetProgramOnly(True), and UpdateContent passes False only when
      ' the resource's output type is LightDALI.
      DaliFaultOutput.SetProgramOnly(True)
      DaliReliabilityOutput.Visible = False
      DaliReliabilityOutput.SetProgramOnly(True)
      PriorityInput.Visible = False
      PriorityOutput.Visible = False
      TriggerInput.Visible = False
    End Sub

    Public Overrides Function Clone() As Shape
      ' The new instance comes from the default constructor, so it already has its ports, formats
      ' and width before CopyShapeProperties copies this block's properties onto it.
      Dim other As New BacnetIPLightOutput
      Me.CopyShapeProperties(other)

      Return other

    End Function

#Region "IResourceDrivenContent Implementaion"

    Public Sub DeattachFromResource(ByVal resource As Configuration.ConfigurableResource) _
       Implements IResourceDrivenContent.DeattachFromResource
      ' The resource argument is not used; the index is released, and ResetName then lets the name
      ' fall back to the default.
      Me.IndexProperty.ReleaseResource()
      MyBase.ResetName()
    End Sub


    Public Overridable Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource) _
        Implements IResourceDrivenContent.UpdateContent
      Dim lightOutput As Configuration.IP.BacnetIPLightOutputResource
      ' CType accepts Nothing, which the If below skips, but a resource of any other type makes
      ' the cast throw an InvalidCastException.
      lightOutput = CType(resource, Configuration.IP.BacnetIPLightOutputResource)
      If Not lightOutput Is Nothing Then

        'Broadcast trigger port
        TriggerBroadcastInput.SetProgramOnly(
          lightOutput.BroadcastMode.Value = Configuration.IP.BacnetIPNetworkValueBroadcastMode.None)

        'TrendLog trigger port
        TriggerTrendLogInput.SetProgramOnly(
          Not lightOutput.GenerateTrendLogProperty.Value)

        'Update shape port format
        MyBase.OutputPorts.Item("Output").Format = lightOutput.ResourceFormat
        MyBase.OutputPorts.Item("Feedback").Format = lightOutput.ResourceFormat

        ' For example, a LightDALI output type makes isDali True, so both DALI outputs get
        ' SetProgramOnly(False); any other type passes True to both.
        Dim isDali As Boolean = lightOutput.OutputType.Value =
          Configuration.Common.LightAndSunblindOutputType.LightDALI

        DaliFaultOutput.SetProgramOnly(Not isDali)

        DaliReliabilityOutput.SetProgramOnly(Not isDali)

        ' Color gets SetProgramOnly(False) only for a DALI output with a color mode other than
        ' NoColor; a non-DALI output, or DALI with NoColor, passes True.
        ColorInput.SetProgramOnly(Not isDali OrElse
                                  lightOutput.ColorManagement.Value = Configuration.Common.LightColorManagement.NoColor)
      End If
    End Sub

#End Region

  End Class
End Namespace
