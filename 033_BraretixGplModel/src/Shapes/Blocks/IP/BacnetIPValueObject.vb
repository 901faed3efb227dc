' Common base for the BACnet IP value blocks in the Variable category, each bound to a project
' resource through a limited "Index" property. CreatePorts builds the shared digital inputs:
' Input, Priority, two trigger inputs and AlarmInhibit. It also builds the Output, Number,
' OutOfService, Priority and Update outputs; most ports are hidden, and Output is marked primary.
' Each derived class must add the "Index" property in CreateProperties and return its resource
' type. When the bound resource changes, UpdateContent recomputes which trigger inputs are
' program-only from the resource's broadcast and trend log settings.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks.Standard

Namespace Shapes.Blocks.IP

   <Serializable()> _
   <SinglePlatformRequirementAttribute("IP.Bacnet")> _
   Public MustInherit Class BacnetIPValueObject

      Inherits CollapsibleBlock

      Implements ISelfResourceManageable
      Implements ILimitedResource
      Implements IResourceDrivenContent
      Implements IBacnetIPObject

#Region " Properties "

      Public Overrides ReadOnly Property Category() As BlockCategory
         Get
            Return BlockCategory.Variable
         End Get
      End Property

      ''' <summary>
      ''' Reads the property a derived CreateProperties registered under "Index"; the CType throws
      ''' if it holds another property type.
      ''' </summary>
      Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
         Get
            Return CType(Me.Properties("Index"), LimitedResourceProperty)
         End Get
      End Property

      Public Property Index() As Integer Implements ILimitedResource.Index
         Get
            ' The stored value goes through CInt, so a fractional value is rounded to the nearest
            ' integer (ties to even) and a non-numeric one throws.
            Return CInt(Me.IndexProperty.Value)
         End Get
         Set(ByVal Value As Integer)
            Me.IndexProperty.Value = Value
         End Set
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property PriorityInput() As InputPort
         Get
            Return Me.InputPorts("Priority")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property InputInput() As InputPort
         Get
            Return Me.InputPorts("Input")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property TriggerBroadcastInput() As InputPort
         Get
            Return Me.InputPorts("TriggerBroadcast")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property TriggerTrendLogInput() As InputPort
         Get
            Return Me.InputPorts("TriggerTrendLog")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property AlarmInhibitInput() As InputPort
         Get
            Return Me.InputPorts("AlarmInhibit")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property OutOutput() As OutputPort
         Get
            Return Me.OutputPorts("Output")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property NumberOutput() As OutputPort
         Get
            Return Me.OutputPorts("Number")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property OutOfServiceOutput() As OutputPort
         Get
            Return Me.OutputPorts("OutOfService")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property PriorityOutput() As OutputPort
         Get
            Return Me.OutputPorts("Priority")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property UpdateOutput() As OutputPort
         Get
            Return Me.OutputPorts("Update")
         End Get
      End Property

      ''' <summary>
      ''' Private, so it is reachable only through ISelfResourceManageable.
      ''' </summary>
      Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
         Get
            Return m_ResourceManagementEnabled
         End Get
         Set(ByVal Value As Boolean)
            m_ResourceManagementEnabled = Value
         End Set
      End Property
      ''' <summary>
      ''' Not serialized; its initializer runs in both constructors, so every new or loaded block
      ''' starts with management enabled.
      ''' </summary>
      <NonSerialized()>
      Dim m_ResourceManagementEnabled As Boolean = True

      ''' <summary>
      ''' Always False: the block keeps the fixed port set built in CreatePorts.
      ''' </summary>
      Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
         Get
            Return False
         End Get
      End Property

      ''' <summary>
      ''' Derived blocks return the resource class they bind to; they also pass it to the Index
      ''' property they create.
      ''' </summary>
      Public MustOverride ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType

#End Region ' Properties

#Region " Constructors "

      Public Sub New()
         Me.CreatePorts()
         Me.Width = 120

         DirectCast(OutOfServiceOutput, Port).Format = New BooleanFormat()
         ' Priority output values are shown through the named enumeration format and OutOfService
         ' as a boolean; this happens only in the parameterless constructor.
         DirectCast(PriorityOutput, Port).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
      End Sub

      Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
         ' Ports are rebuilt after deserialization so that the name-based port properties resolve.
         Me.CreatePorts()
      End Sub 'New
#End Region ' Constructors

#Region " Input/Output ports "

      Private Sub CreatePorts()
         Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Digital, False, 2))
         Me.InputPorts.Add(New InputPort(Me, "Priority", PortType.Digital, False, 1))
         Me.InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.Digital, False, 3))
         Me.InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Digital, False, 4))
         Me.InputPorts.Add(New InputPort(Me, "AlarmInhibit", PortType.Digital, False, 5))

         Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Digital, False))
         Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Digital))
         Me.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Digital))
         Me.OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Digital))
         Me.OutputPorts.Add(New OutputPort(Me, "Update", PortType.Digital))

         ' The Priority input's default is 16.0, and Input is added to that default's conditional
         ' linked ports.
         Me.PriorityInput.DefaultValue = New DefaultValueInfo(16.0)
         Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.InputInput)

         Me.OutOutput.SetIsPrimary(True)
         Me.PriorityInput.Visible = False
         Me.NumberOutput.Visible = False
         Me.OutOfServiceOutput.Visible = False
         Me.PriorityOutput.Visible = False
         Me.UpdateOutput.Visible = False
         Me.TriggerBroadcastInput.Visible = False
         ' Both trigger inputs start program-only; UpdateContent later sets or clears this from
         ' the bound resource.
         Me.TriggerBroadcastInput.SetProgramOnly(True)
         Me.TriggerTrendLogInput.Visible = False
         Me.TriggerTrendLogInput.SetProgramOnly(True)
         Me.AlarmInhibitInput.Visible = False
      End Sub

      Public Function IsPriorityConnected() As Boolean
         Return Me.PriorityInput.IsConnectedPhysically()
      End Function

      Public Function IsInputConnected() As Boolean
         Return Me.InputInput.IsConnectedPhysically()
      End Function

#End Region

#Region " IResourceDriverContent "

      ''' <summary>
      ''' Does nothing at this level; derived blocks can override it.
      ''' </summary>
      Protected Overridable Sub DeattachFromResource(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      End Sub 'DeattachFromResource

      Protected Overridable Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
         ' Update ports Visibility
         Dim bacnetResource As BacnetIPObjectValueResource = CType(resource, BacnetIPObjectValueResource)
         If bacnetResource IsNot Nothing Then
            ' Example: with BroadcastMode None, the broadcast trigger becomes program-only; any
            ' other mode clears the flag.
            Me.TriggerBroadcastInput.SetProgramOnly(bacnetResource.BroadcastMode.Value = BacnetIPNetworkValueBroadcastMode.None)
            ' OrElse short-circuits, so GenerateTrendLogProperty is read only when the resource
            ' has it; the input becomes program-only when the property is missing or False.
            Me.TriggerTrendLogInput.SetProgramOnly(Not bacnetResource.HasGenerateTrendLogProperty OrElse Not bacnetResource.GenerateTrendLogProperty.Value)
         End If
      End Sub 'UpdateContent

#End Region ' IResourceDriverContent

   End Class 'BacnetIPValueObject

End Namespace
