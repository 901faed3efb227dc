' Defines the diagram block for a BACnet hardware output, tied through an Index property to a
' BacnetHardwareOutputResource. CreatePorts builds a fixed set of five inputs and eleven outputs,
' all hidden except the primary Output. It also gives the Priority input a default of 14.0 that
' depends on the Input and OnFor connections. The default constructor then assigns boolean,
' enumeration and engineering-unit formats to the outputs. When the resource changes,
' UpdateContent sets program-only flags from several sources: platform alarm, extended IO and HOA
' support, the object type, and the signal type. For a Pulse signal type it also syncs OnFor and
' TimeLeft visibility unless the project is changing platform.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Braretix.Gpl.Info.Serialization
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.Bacnet

   <Serializable()> _
   <SinglePlatformRequirement("Bacnet")> _
   <SinglePlatformRequirement("Template:HardwareOutput")> _
   <ContextualHelp(953)> _
   Public Class BacnetHardwareOutput
      Inherits CollapsibleBlock
      Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

#Region " Overridden properties "

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            Dim name As String
            ' The resource's display name is used only when the block is in a document and the
            ' Index property has a resource. Otherwise the generic name for
            ' BacnetHardwareOutputResource is used.
            If Not Me.Document Is Nothing AndAlso Not Me.IndexProperty.Resource Is Nothing Then
               name = CType(Me.IndexProperty.Resource, BacnetHardwareOutputResource).GetDefaultNameToDisplay()
            Else
               name = Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetHardwareOutputResource))
            End If
            Return name
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As Image
         Return GetBlockImage("HardwareOutput")
      End Function

      Public Overrides ReadOnly Property Category() As BlockCategory
         Get
            Return BlockCategory.Output
         End Get
      End Property

#End Region

#Region " ILimitedResource members "

      Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
         Get
            ' This key must match the name used in CreateProperties. ProgrammaticName, Index and
            ' ExtraInformation all depend on it.
            Return CType(Me.Properties("Index"), LimitedResourceProperty)
         End Get
      End Property

      Public Property Index() As Integer Implements ILimitedResource.Index
         Get
            ' CInt converts the stored property value; nothing here limits its range.
            Return CInt(Me.IndexProperty.Value)
         End Get
         Set(ByVal Value As Integer)
            Me.IndexProperty.Value = Value
         End Set
      End Property

#End Region

#Region " IResourceDrivenShape members "

      <Browsable(False)> _
      Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
         Get
            Return GetType(BacnetHardwareOutputResource)
         End Get
      End Property

      <NonSerialized()> _
      Private m_ResourceManagementEnabled As Boolean = True

      Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
         Get
            Return m_ResourceManagementEnabled
         End Get
         Set(ByVal Value As Boolean)
            m_ResourceManagementEnabled = Value
         End Set
      End Property

      <Browsable(False)> _
      Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IResourceDrivenContent.UseDynamicPortCreation
         Get
            ' Returns False for every instance. UpdateContent never adds or removes ports; it only
            ' toggles flags and visibility on those from CreatePorts.
            Return False
         End Get
      End Property


#End Region

#Region " Properties "

      <Browsable(False)> _
      Public ReadOnly Property InputInput() As InputPort
         Get
            ' The accessor names differ from the port names (InputInput reads Input, OnForInput
            ' reads OnFor), so the strings here and in CreatePorts must match.
            Return Me.InputPorts("Input")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property OnForInput() As InputPort
         Get
            Return Me.InputPorts("OnFor")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property PriorityInput() As InputPort
         Get
            ' PriorityInput and PriorityOutput both use the key Priority, but one is looked up in
            ' InputPorts and the other in OutputPorts, so they resolve to different ports.
            Return Me.InputPorts("Priority")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property AlarmSetpoint() As InputPort
         Get
            Return Me.InputPorts("AlarmSetpoint")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property Feedback() As InputPort
         Get
            Return Me.InputPorts("Feedback")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property OutOutput() As OutputPort
         Get
            Return Me.OutputPorts("Output")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property TimeLeftOutput() As OutputPort
         Get
            Return Me.OutputPorts("TimeLeft")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property NumberOutput() As OutputPort
         Get
            Return Me.OutputPorts("Number")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property OutOfServiceOutput() As OutputPort
         Get
            Return Me.OutputPorts("OutOfService")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property PriorityOutput() As OutputPort
         Get
            Return Me.OutputPorts("Priority")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property OverrideSwitch() As OutputPort
         Get
            Return Me.OutputPorts("OverrideSwitch")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property OverridePotentiometer() As OutputPort
         Get
            Return Me.OutputPorts("OverridePotentiometer")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property EffectiveOutput() As OutputPort
         Get
            Return Me.OutputPorts("EffectiveOutput")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property FaultOutput() As OutputPort
         Get
            Return Me.OutputPorts("Fault")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property ReliabilityOutput() As OutputPort
         Get
            Return Me.OutputPorts("Reliability")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property InAlarm() As OutputPort
         Get
            Return Me.OutputPorts("InAlarm")
         End Get
      End Property


      Public Overrides ReadOnly Property ExtraInformation() As String
         Get
            Dim text As String
            ' This is an implicit narrowing conversion; a resource of a different type would throw
            ' here.
            Dim resource As BacnetHardwareOutputResource = Me.IndexProperty.Resource

            If Not resource Is Nothing Then
               ' Example: a Pulse resource yields the description attached to the Pulse member of
               ' OutputSignalType.
               text = EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), resource.SignalType.Value)
            Else
               text = MyBase.ExtraInformation
            End If
            Return text
         End Get

      End Property

#End Region

#Region " Methods "

      ''' <summary>
      ''' Default Ctor.
      ''' </summary>
      Public Sub New()
         MyBase.New()
         ' The ports must be created before the formats are assigned, since each accessor below
         ' finds its port by name.
         Me.CreatePorts()

         Me.Width = 120
         Me.FaultOutput.Format = New BooleanFormat
         Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
         ' TimeLeft and OverridePotentiometer get engineering-unit formats built from unit codes
         ' resolved through UnitsManager.
         Me.TimeLeftOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(CType(73, EngineeringUnits)))
         Me.OutOfServiceOutput.Format = New BooleanFormat
         ' OverrideSwitch, Reliability and Priority values are displayed with named enumeration
         ' formats from the shared enumeration manager.
         Me.OverrideSwitch.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.OverrideSwitch")
         Me.OverridePotentiometer.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(CType(5, EngineeringUnits)))
         Me.InAlarm.Format = New BooleanFormat
         Me.PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")

      End Sub

      ''' <summary>
      ''' Serialization Ctor.
      ''' </summary>
      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)
         ' Deserialization rebuilds the ports, including the conditional default on Priority, but
         ' sets no width or formats.
         Me.CreatePorts()
      End Sub

      ''' <summary>
      ''' Create the properties.
      ''' </summary>
      Protected Overrides Sub CreateProperties()
         ' Only the Index property is added; the base CreateProperties is not called from this
         ' override.
         Me.Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetHardwareOutputResource)))
      End Sub

      ''' <summary>
      ''' Create the ports.
      ''' </summary>
      Private Sub CreatePorts()
         ' input ports
         Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 3))
         ' Input, Priority and OnFor are created before the lines further down that link
         ' Priority's default to Input and OnFor.
         Me.InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 1))
         Me.InputPorts.Add(New InputPort(Me, "OnFor", PortType.Numeric, False, 2))
         Me.InputPorts.Add(New InputPort(Me, "AlarmSetpoint", PortType.Numeric, False, 4))
         Me.InputPorts.Add(New InputPort(Me, "Feedback", PortType.Numeric, False, 4))


         ' output ports
         Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "TimeLeft", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "OverrideSwitch", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "OverridePotentiometer", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "EffectiveOutput", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Numeric))

         ' the priority is enabled only when both ports are connected
         Me.PriorityInput.DefaultValue = New DefaultValueInfo(14.0)
         ' The linked ports must already exist when they are added here, which is why this setup
         ' comes after all the Add calls.
         Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.InputInput)
         Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.OnForInput)

         ' Output is marked primary and is the only port left visible; UpdateContent may later
         ' show OnFor and TimeLeft.
         Me.OutOutput.SetIsPrimary(True)
         Me.PriorityInput.Visible = False
         Me.OnForInput.Visible = False
         Me.AlarmSetpoint.Visible = False
         Me.Feedback.Visible = False
         Me.NumberOutput.Visible = False
         Me.TimeLeftOutput.Visible = False
         Me.OutOfServiceOutput.Visible = False
         Me.FaultOutput.Visible = False
         Me.ReliabilityOutput.Visible = False
         Me.PriorityOutput.Visible = False
         Me.OverrideSwitch.Visible = False
         Me.OverridePotentiometer.Visible = False
         Me.EffectiveOutput.Visible = False
         Me.InAlarm.Visible = False
      End Sub

      Public Function IsPriorityConnected() As Boolean
         ' This checks a physical connection on the Priority input only.
         Return Me.PriorityInput.IsConnectedPhysically()
      End Function

      Public Function IsInputConnected() As Boolean
         Return Me.InputInput.IsConnectedPhysically()
      End Function


      ''' <summary>
      ''' Or evaluates both sides, and the result is True when either port is physically connected.
      ''' When no OnFor port is found, the check falls back to Input alone.
      ''' </summary>
      Public Function IsInputOrOnForConnected() As Boolean
         If Me.OnForInput Is Nothing Then
            Return Me.InputInput.IsConnectedPhysically()

         Else
            Return Me.OnForInput.IsConnectedPhysically() Or Me.InputInput.IsConnectedPhysically()

         End If

      End Function

      Public Function IsOnForPortExist() As Boolean
         ' CreatePorts always adds OnFor, so a block built by either constructor returns True
         ' here.
         If Me.OnForInput Is Nothing Then
            Return False
         Else
            Return True
         End If
      End Function

#End Region

#Region " IClonable members "

      Public Overrides Function Clone() As Shape
         ' The new block runs the default constructor, which sets up its ports, width and formats.
         ' Shape state is then copied onto it from this instance.
         Dim shp As New BacnetHardwareOutput
         Me.CopyShapeProperties(shp)
         Return shp
      End Function

#End Region

#Region " IResourceDrivenShape members "

      ''' <summary>
      ''' The body is empty, so detaching leaves the flags and visibility from the last
      ''' UpdateContent in place.
      ''' </summary>
      Public Sub DeattachFromResource(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

      End Sub

      Public Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent

         ' A null resource remains null after the conversion, and then nothing below runs.
         Dim hardwareResource As BacnetHardwareOutputResource = resource

         If Not hardwareResource Is Nothing Then

            ' Flags are not reset first. On an Alarms platform, an object type that is neither
            ' analog nor binary leaves AlarmSetpoint and Feedback as they were, and only InAlarm
            ' is opened.
            If hardwareResource.DevicePlatform.SupportsRequirement("Alarms") Then
               ' For analog, AlarmSetpoint is usable and Feedback is locked; for binary, the
               ' reverse holds.
               If hardwareResource.GetObjectType() = BacnetObjectType.Analog Then
                  Me.AlarmSetpoint.SetProgramOnly(False)
                  Me.Feedback.SetProgramOnly(True)

               ElseIf hardwareResource.GetObjectType() = BacnetObjectType.Binary Then
                  Me.Feedback.SetProgramOnly(False)
                  Me.AlarmSetpoint.SetProgramOnly(True)

               End If

               Me.InAlarm.SetProgramOnly(False)

            Else
               ' Without Alarms support, all three alarm-related ports are program-only regardless
               ' of object type.
               Me.Feedback.SetProgramOnly(True)
               Me.AlarmSetpoint.SetProgramOnly(True)
               Me.InAlarm.SetProgramOnly(True)

            End If

            ' The platform is cast to BacnetPlatform, and Fault and Reliability are usable only
            ' when it reports extended IO support.
            Me.FaultOutput.SetProgramOnly(Not CType(hardwareResource.DevicePlatform, BacnetPlatform).SupportsExtendedIO())
            Me.ReliabilityOutput.SetProgramOnly(Not CType(hardwareResource.DevicePlatform, BacnetPlatform).SupportsExtendedIO())

            ' OnFor and TimeLeft are usable only for a Pulse signal type. Example: Pulse gives
            ' ProgramOnly False, and the visibility step then shows the port. Any other type locks
            ' the port and hides it.
            Me.OnForInput.SetProgramOnly(hardwareResource.SignalType.Value <> OutputSignalType.Pulse)
            ' Visibility is left untouched when the block has no project, or while the project is
            ' changing device platform. Only the ProgramOnly flag changes in that case.
            If Not Me.Project Is Nothing _
               AndAlso Not Me.Project.ChangingDevicePlatform Then
               Me.OnForInput.Visible = Not Me.OnForInput.ProgramOnly
            End If

            Me.TimeLeftOutput.SetProgramOnly(hardwareResource.SignalType.Value <> OutputSignalType.Pulse)
            If Not Me.Project Is Nothing _
               AndAlso Not Me.Project.ChangingDevicePlatform Then
               Me.TimeLeftOutput.Visible = Not Me.TimeLeftOutput.ProgramOnly
            End If

            ' The three override ports share one flag: they are program-only unless the platform
            ' supports the HOA requirement. Here resource is the same object as hardwareResource.
            Dim programOnly As Boolean = Not resource.DevicePlatform.SupportsRequirement("HOA")
            Me.OverrideSwitch.SetProgramOnly(programOnly)
            Me.OverridePotentiometer.SetProgramOnly(programOnly)
            Me.EffectiveOutput.SetProgramOnly(programOnly)
         End If
      End Sub

#End Region

   End Class

End Namespace
