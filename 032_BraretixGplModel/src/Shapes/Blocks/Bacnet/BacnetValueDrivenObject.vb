' Provides BacnetValueObject, an abstract collapsible block for BACnet value objects bound to a
' resource through an Index property, and BacnetMultiStateValue, one concrete subclass of it. The
' base class builds the Input and Priority inputs plus five outputs, and on each resource update
' makes both Priority ports program-only when the resource has no priority table. The subclass
' adds hidden Fault and InAlarm outputs, registers the Index property before the base properties,
' and after the base update makes those outputs program-only when the platform lacks alarm support
' or the resource lacks a priority table. ControllerSpecific reads and saves its value through the
' bound resource.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.Bacnet
  ''' <summary>
  ''' This block represents the bacnet component Multi State Value.
  ''' http://desigo.sbt.siemens.com/4_Devices/BACnet%20Object%20Library/msv.htm
  ''' </summary>
  <System.Serializable()> _
  <SinglePlatformRequirement("Bacnet")> _
  <ContextualHelp(622)> _
  Public Class BacnetMultiStateValue
    Inherits BacnetValueObject
    ''' <summary>
    ''' Gets the programmatic name of this shape (non-localized).
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' A block outside a document, or with no resource yet, shows the generic display name of
        ' the resource type.
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return CType(IndexProperty.Resource(), BacnetMultiStateValueResource).GetDefaultNameToDisplay()
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(BacnetMultiStateValueResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return Shape.GetBlockImage("MultiStateValue")
    End Function

#Region " Property Accessors "
    ''' <summary>
    ''' Supplies the type the abstract base requires, matching the type bound to Index in
    ''' CreateProperties.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property ResourceType() As System.Type
      Get
        Return GetType(BacnetMultiStateValueResource)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property InAlarm() As OutputPort
      Get
        Return CType(OutputPorts("InAlarm"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Fault() As OutputPort
      Get
        Return CType(OutputPorts("Fault"), OutputPort)
      End Get
    End Property

#End Region

#Region " Constructors "
    Public Sub New()
      MyBase.New()
      CreatePorts()
      Width = 120

      ' Formats are set after CreatePorts because these accessors look up the ports that
      ' CreatePorts adds; the deserialization constructor does not assign them.
      Fault.Format = New BooleanFormat()
      InAlarm.Format = New BooleanFormat()

    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub
#End Region

#Region " Content Management "
    Protected Overrides Sub CreateProperties()
      ' Index is added before the base properties; IndexProperty in the base class finds it under
      ' this name.
      Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetMultiStateValueResource)))
      MyBase.CreateProperties()
    End Sub

    Private Sub CreatePorts()
      OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Numeric))


      ' Both alarm outputs start hidden, like the base class's secondary outputs.
      Fault.Visible = False
      InAlarm.Visible = False

    End Sub

    Public Overrides Function Clone() As Shape
      Dim selfClone As New BacnetMultiStateValue

      ' The clone builds its own ports in its constructor; CopyShapeProperties then copies the
      ' shape settings onto it.
      CopyShapeProperties(selfClone)

      Return selfClone
    End Function
#End Region

#Region " Resource Synchronization "

    Protected Overrides Sub UpdateContent(resource As ConfigurableResource)
      ' The base update runs first and sets the Priority ports, and then the alarm outputs are
      ' set.
      MyBase.UpdateContent(resource)
      If resource IsNot Nothing Then
        ' Example: with alarm support on the platform and a priority table, both conditions are
        ' False and the port is not program-only; if either is missing, it becomes program-only.
        Fault.SetProgramOnly(Not resource.DevicePlatform.SupportsRequirement("Alarms") OrElse Not CType(resource, BacnetMultiStateValueResource).HasPriorityTable)
        InAlarm.SetProgramOnly(Not resource.DevicePlatform.SupportsRequirement("Alarms") OrElse Not CType(resource, BacnetMultiStateValueResource).HasPriorityTable)
      End If
    End Sub

#End Region

  End Class
  ''' <summary>
  ''' This class is used as a base for BACnet object that represents value from the PICS as :
  ''' - Analog Output
  ''' - Analog input
  ''' - analog value
  ''' - Multi State Output
  ''' - Multi State Input
  ''' - Multi State Value
  ''' </summary>
  <System.Serializable()> _
  <SinglePlatformRequirement("Bacnet")> _
  <ContextualHelp(133)> _
  Public MustInherit Class BacnetValueObject
    Inherits CollapsibleBlock
    Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent, IDynamicIOBlock

#Region " Update data section "
    ''' <summary>
    ''' Not serialized, but the initializer runs in both constructors, so a loaded block also starts
    ''' with resource management on.
    ''' </summary>
    <System.NonSerialized()> _
    Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region " Property Accessors "

    ''' <summary>
    ''' Each subclass names its resource type here; it is exposed through ILimitedResource.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public MustOverride ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Variable
      End Get
    End Property

    Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        ' This base class never adds "Index" itself, so the lookup relies on the subclass's
        ' CreateProperties adding it.
        Return CType(Me.Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    Public Property Index() As Integer Implements ILimitedResource.Index
      Get
        Return IndexProperty.Value
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property PriorityInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Priority"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property InputInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Input"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OutOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Output"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NumberOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Number"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OutOfServiceOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("OutOfService"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property PriorityOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Priority"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Update() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Update"), OutputPort)
      End Get
    End Property

#End Region

#Region " ISelfResourceManageable "


    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(ByVal Value As Boolean)
        m_ResourceManagementEnabled = Value
      End Set
    End Property

#End Region

#Region " Public Methods "
    <DCDescription("Whether the current object value is controller specific. Controller specific values are managed independently when synchronizing.")> _
    <System.ComponentModel.DefaultValue(False)> _
    <Braretix.Shared.ComponentModel.DynamicBrowsable("CanDisplayControllerSpecific")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    Public Property ControllerSpecific() As Boolean
      Get
        ' The getter returns False when no resource is bound, so the property reads as unset
        ' before binding.
        Dim resource As BacnetObjectValueResource = CType(IndexProperty.Resource(), BacnetObjectValueResource)
        If resource Is Nothing Then
          Return False
        Else
          Return resource.ControllerSpecific.Value
        End If
      End Get
      Set(ByVal value As Boolean)
        ' With no resource the assignment is silently dropped. Otherwise the value is written and
        ' saved to the resource at once.
        Dim CVResource As BacnetObjectValueResource = CType(IndexProperty.Resource(), BacnetObjectValueResource)
        If CVResource IsNot Nothing Then
          CVResource.ControllerSpecific.Value = value
          CVResource.ControllerSpecific.Save()
        End If
      End Set
    End Property

    Private ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        ' False keeps the ports fixed to what CreatePorts builds.
        Return False
      End Get

    End Property
#End Region

#Region " Constructors "
    Public Sub New()
      MyBase.New()
      CreatePorts()
      Width = 120

      OutOfServiceOutput.Format = New BooleanFormat()
      ' Priority values are shown through the enumeration format registered as
      ' "Bacnet.Standard.Priority".
      PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' Runs after base deserialization so a loaded block has the named ports again; subclass
      ' constructors then add their own.
      CreatePorts()
    End Sub
#End Region

#Region " Content Manangement "
    Private Sub CreatePorts()
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 2))
      InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 1))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))
      ' Priority defaults to 14, and Input is added to the ConditionalLinkedPorts of that default.
      PriorityInput.DefaultValue = New DefaultValueInfo(14)
      PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(InputInput)
      ' Output is primary; the Priority input and the other four outputs start hidden.
      OutOutput.SetIsPrimary(True)
      PriorityInput.Visible = False
      NumberOutput.Visible = False
      OutOfServiceOutput.Visible = False
      PriorityOutput.Visible = False
      Update.Visible = False

    End Sub

    Public Function IsPriorityConnected() As Boolean
      ' Checks the physical connection of the port, as IsConnectedPhysically reports it.
      Return PriorityInput.IsConnectedPhysically
    End Function

    Public Function IsInputConnected() As Boolean
      Return InputInput.IsConnectedPhysically
    End Function

    ''' <summary>
    ''' The DynamicBrowsable attribute on ControllerSpecific names this method as a string, so
    ''' renaming it breaks that link. ControllerSpecific is offered only when a resource is bound
    ''' and has no priority table.
    ''' </summary>
    Protected Function CanDisplayControllerSpecific() As Boolean
      Dim resource As BacnetObjectValueResource = CType(IndexProperty.Resource(), BacnetObjectValueResource)
      If resource Is Nothing Then
        Return False
      Else
        Return Not resource.HasPriorityTable
      End If
    End Function
#End Region


#Region " Resource Synchronization "


    ''' <summary>
    ''' Detach itself from the resource.
    ''' </summary>
    Protected Overridable Sub DeattachFromResource(ByVal resource As ConfigurableResource)

    End Sub
    '''<exclude/>
    Private Sub DeattachFromResource1(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      ' The private interface member forwards to the overridable method so subclasses can change
      ' detach behaviour; the base does nothing.
      DeattachFromResource(resource)
    End Sub
    Protected Overridable Sub UpdateContent(resource As ConfigurableResource)
      If resource IsNot Nothing Then
        ' The cast requires every subclass resource to derive from BacnetObjectValueResource.
        Dim CVResource As BacnetObjectValueResource = CType(resource, BacnetObjectValueResource)
        ' Without a priority table, both Priority ports become program-only; with one, they stay
        ' normal.
        PriorityInput.SetProgramOnly(Not CVResource.HasPriorityTable)
        PriorityOutput.SetProgramOnly(Not CVResource.HasPriorityTable)

      End If
    End Sub
    '''<exclude/>
    Private Sub UpdateContent1(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      ' Forwards to the overridable method, so an override such as BacnetMultiStateValue's runs
      ' when the interface is called.
      UpdateContent(resource)
    End Sub

#End Region

  End Class
End Namespace
