' Defines the diagram block for a BACnet hardware input, tied through an Index property to a
' BacnetHardwareInputResource. The block creates a fixed set of ports: three hidden inputs, a
' primary Output, and six hidden status outputs, several of them with boolean or enumeration
' formats. The display name and the extra text come from the bound resource when one is resolved.
' When the resource changes, UpdateContent decides which ports are program-only based on three
' things: the platform's alarm support, the object type, an option bit, and the signal
' interpretation. These flag changes are bracketed by a BlockState capture and restore.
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
   <SinglePlatformRequirement("Template:HardwareInput")> _
   <ContextualHelp(963)> _
   Public Class BacnetHardwareInput
      Inherits CollapsibleBlock
      Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

#Region " Overridden properties "

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            Dim name As String
            ' The resource's own name is used only when the block is in a document and the Index
            ' property resolved a resource. Otherwise the generic name for the resource type is
            ' used.
            If Not Me.Document Is Nothing AndAlso Not Me.IndexProperty.Resource Is Nothing Then
               name = CType(Me.IndexProperty.Resource, BacnetHardwareInputResource).GetDefaultNameToDisplay()
            Else
               name = Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetHardwareInputResource))
            End If
            Return name
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As Image
         Return GetBlockImage("HardwareInput")
      End Function

      Public Overrides ReadOnly Property Category() As BlockCategory
         Get
            Return BlockCategory.Input
         End Get
      End Property

#End Region

#Region " ILimitedResource members "

      Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
         Get
            ' This key must match the name given to the LimitedResourceProperty in
            ' CreateProperties. Index, ProgrammaticName and ExtraInformation all reach the
            ' resource through here.
            Return CType(Me.Properties("Index"), LimitedResourceProperty)
         End Get
      End Property

      Public Property Index() As Integer Implements ILimitedResource.Index
         Get
            ' CInt converts whatever value the property holds to Integer. No range check is made
            ' at this point.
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
            Return GetType(BacnetHardwareInputResource)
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
            ' Returns False for every instance. The ports are the fixed set from CreatePorts, and
            ' UpdateContent only switches their flags.
            Return False
         End Get
      End Property

#End Region

#Region " Properties "

      <Browsable(False)> _
      Public ReadOnly Property ClrPulse() As InputPort
         Get
            Return Me.InputPorts("ClrPulse")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property AlarmValue() As InputPort
         Get
            Return Me.InputPorts("AlarmValue")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property AlarmSetpoint() As InputPort
         Get
            Return Me.InputPorts("AlarmSetpoint")
         End Get
      End Property


      <Browsable(False)> _
      Public ReadOnly Property OutOutput() As OutputPort
         Get
            ' Property and port names differ here: OutOutput reads the port named Output, and
            ' NumberOutput reads Number. These strings must match the names used in CreatePorts.
            Return Me.OutputPorts("Output")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property NumberOutput() As OutputPort
         Get
            Return Me.OutputPorts("Number")
         End Get
      End Property


      <Browsable(False)> _
      Public ReadOnly Property OverrideOutput() As OutputPort
         Get
            Return Me.OutputPorts("Override")
         End Get
      End Property

      <Browsable(False)> _
      Public ReadOnly Property OutOfServiceOutput() As OutputPort
         Get
            Return Me.OutputPorts("OutOfService")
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
            ' This is an implicit narrowing conversion, so a resource of another type would throw
            ' here instead of falling back.
            Dim resource As BacnetHardwareInputResource = Me.IndexProperty.Resource

            If Not resource Is Nothing Then
               ' Example: a resource whose signal interpretation is Pulse yields the description
               ' attached to that InputSignalInterpretation member.
               text = EnumTools.GetEnumMemberDescription(GetType(InputSignalInterpretation), resource.SignalInterpretation.Value)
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
         ' Every format assignment below goes through an accessor that looks its port up by name,
         ' so the ports must be created first.
         Me.CreatePorts()

         Me.Width = 120
         Me.OverrideOutput.Format = New BooleanFormat
         Me.OutOfServiceOutput.Format = New BooleanFormat
         Me.FaultOutput.Format = New BooleanFormat
         ' Reliability values are displayed with a named enumeration format obtained from the
         ' shared enumeration manager.
         Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
         Me.InAlarm.Format = New BooleanFormat
      End Sub

      ''' <summary>
      ''' Serialization Ctor.
      ''' </summary>
      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)
         ' The ports are rebuilt on deserialization, but no width or formats are set on this path.
         Me.CreatePorts()
      End Sub

      ''' <summary>
      ''' Create the properties.
      ''' </summary>
      Protected Overrides Sub CreateProperties()
         ' Only the Index property is added; this override does not call the base
         ' CreateProperties.
         Me.Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetHardwareInputResource)))
      End Sub

      ''' <summary>
      ''' Create the ports.
      ''' </summary>
      Private Sub CreatePorts()
         ' input ports
         Me.InputPorts.Add(New InputPort(Me, "ClrPulse", PortType.Numeric))
         Me.InputPorts.Add(New InputPort(Me, "AlarmValue", PortType.Numeric))
         Me.InputPorts.Add(New InputPort(Me, "AlarmSetpoint", PortType.Numeric))

         ' All inputs start hidden; UpdateContent later decides which of them are program-only.
         Me.ClrPulse.Visible = False
         Me.AlarmValue.Visible = False
         Me.AlarmSetpoint.Visible = False

         ' output ports
         Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Override", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Numeric))

         ' Output is marked primary and is the only port left visible by default.
         Me.OutOutput.SetIsPrimary(True)
         Me.NumberOutput.Visible = False
         Me.OverrideOutput.Visible = False
         Me.OutOfServiceOutput.Visible = False
         Me.FaultOutput.Visible = False
         Me.ReliabilityOutput.Visible = False
         Me.InAlarm.Visible = False

      End Sub


#End Region

#Region " IClonable members "

      Public Overrides Function Clone() As Shape
         Dim shp As New BacnetHardwareInput
         Me.CopyShapeProperties(shp)
         Return shp
      End Function

#End Region

#Region " IResourceDrivenShape members "

      ''' <summary>
      ''' The body is empty, so detaching leaves every port flag as the last UpdateContent set it.
      ''' </summary>
      Public Sub DeattachFromResource(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

      End Sub

      Public Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent

         ' A null resource stays null through the conversion, and the whole update is skipped,
         ' leaving the port flags untouched.
         Dim hardwareResource As BacnetHardwareInputResource = resource

         If Not hardwareResource Is Nothing Then
            ' The state is captured before any flag changes and handed back to Restore after the
            ' last one, so every change below happens between these two calls.
            Dim state As New BlockState(Me)
            ' All three alarm ports are locked first and then unlocked selectively. This way, a
            ' resource that switches from analog to binary does not leave the old alarm input
            ' open.
            Me.AlarmValue.SetProgramOnly(True)
            Me.AlarmSetpoint.SetProgramOnly(True)
            Me.InAlarm.SetProgramOnly(True)


            ' Example: on a platform supporting Alarms, an analog resource opens AlarmSetpoint and
            ' InAlarm, while AlarmValue stays program-only. A resource of neither type opens only
            ' InAlarm. Without Alarms support, all three stay locked.
            If hardwareResource.DevicePlatform.SupportsRequirement("Alarms") Then

               If hardwareResource.GetObjectType() = BacnetObjectType.Analog Then
                  Me.AlarmSetpoint.SetProgramOnly(False)
               ElseIf hardwareResource.GetObjectType() = BacnetObjectType.Binary Then
                  Me.AlarmValue.SetProgramOnly(False)
               End If

               Me.InAlarm.SetProgramOnly(False)
            End If

            ' The Override output is usable only when the option bit at index 2 of the resource is
            ' set.
            Me.OverrideOutput.SetProgramOnly(Not hardwareResource.Options.Bits.Item(2).Value)
            ' A Pulse interpretation opens ClrPulse and locks Fault and Reliability. Any other
            ' interpretation does the reverse.
            Me.ClrPulse.SetProgramOnly(hardwareResource.SignalInterpretation.Value <> InputSignalInterpretation.Pulse)
            Me.FaultOutput.SetProgramOnly(hardwareResource.SignalInterpretation.Value = InputSignalInterpretation.Pulse)
            Me.ReliabilityOutput.SetProgramOnly(hardwareResource.SignalInterpretation.Value = InputSignalInterpretation.Pulse)
            state.Restore(Me)
         End If
      End Sub

#End Region

   End Class

End Namespace
