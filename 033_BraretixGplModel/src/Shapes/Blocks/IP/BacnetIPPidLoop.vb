' Models a diagram block for a PID loop bound to one PID resource, which is selected through a
' limited-resource Index property. Both constructors build a fixed set of sixteen numeric inputs
' and seven numeric outputs through CreatePorts. Only the Input, Setpoint, Feedback and Enabled
' inputs and the Output output are left shown. The resource supplies the programmatic name, and
' UpdateContent uses its broadcast mode and trend-log flag to decide whether the two trigger
' inputs are program-only. The resource-content interface members are private and forward to
' protected overridable methods, so a subclass can replace that behaviour.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.NodeTypes
Imports Braretix.Gpl.Info
Namespace Shapes.Blocks.IP

  ''' <summary>BACnet Pid component.</summary>
  <Serializable, SinglePlatformRequirement("IP.Bacnet"), ContextualHelp(ContextualHelpId.BacnetIpPid)>
  Public Class BacnetIPPidLoop
    Inherits Block
    Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent, IBacnetIPObject

#Region " Constructeurs "

#Region " New( graph ) "

  '*****************************************************************************
  '   METHODE:
  '      Constructeur public par défaut
  '***************************************************************************** 

    Public Sub New()

      ' Ports are created first because the format assignments below find each port by name.
      ' OutOfService, Fault and Overridden get Boolean formats, and Reliability gets the same
      ' standard reliability enumeration the network value block uses.
      MyBase.New()

      CreatePorts()

      Me.Width = 156

      OutOfServiceOutput.Format = New BooleanFormat
      FaultOutput.Format = New BooleanFormat
      OverriddenOutput.Format = New BooleanFormat
      ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")

    End Sub

#End Region

#Region " New( info, context )"

  '*****************************************************************************
  '   METHODE:
  '      Constructeur protégé utilisé lors de la désérialisation
  '***************************************************************************** 

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                      ByVal context As System.Runtime.Serialization.StreamingContext)

      ' After the base constructor restores the saved state, the port set is rebuilt so the named
      ' accessors work on a loaded block. VB also runs the field initializers in this constructor,
      ' so the NonSerialized management flag returns to True.
      MyBase.New(info, context)

      CreatePorts()

    End Sub

#End Region

#End Region

#Region "Properties"

    '*********************************************************************
    '   PROTECTED READ-ONLY PROPERTY NAME:
    '      ProgrammaticName
    '
    '   DESCRIPTION:
    '      Returns the name that will be used to name the global variable.
    '*********************************************************************
    <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Returns the assigned resource's display name when the block is in a document and Index has a
    ''' resource. Otherwise it returns the generic display name of the PID resource type.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return DirectCast(IndexProperty.Resource, BacnetIPPidResource).GetDefaultNameToDisplay
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(BacnetIPPidResource))
        End If
      End Get
    End Property

#End Region 'Properties

#Region " InternalGetImage() "

    Protected Overrides Function InternalGetImage() As Image
      Return GetBlockImage("Pid")
    End Function

#End Region ' InternalGetImage()

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.General
      End Get
    End Property

    ''' <summary>
    ''' Reads back the property that CreateProperties registers under "Index", so the two key
    ''' strings must stay identical.
    ''' </summary>
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return DirectCast(Me.Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    ''' <summary>
    ''' Integer view of the Index property: the getter converts with CInt and the setter writes
    ''' through to the same property.
    ''' </summary>
    Public Property Index() As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    ''' <summary>
    ''' Overridable. CreateProperties passes this type to the Index property, so it decides which
    ''' resources the block can bind to.
    ''' </summary>
    Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(BacnetIPPidResource)
      End Get
    End Property

    ''' <summary>
    ''' Private implementation of the interface flag, so only code holding the block as
    ''' ISelfResourceManageable can read or change it.
    ''' </summary>
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(ByVal value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

#Region "Ports"

#Region "Input"


    ''' <summary>
    ''' Each accessor finds its port by the name used in CreatePorts and is kept out of the property
    ''' grid by Browsable(False). A renamed port needs both strings changed.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property InputInput As InputPort
      Get
        Return Me.InputPorts("Input")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SetpointInput As InputPort
      Get
        Return Me.InputPorts("Setpoint")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FeedbackInput As InputPort
      Get
        Return Me.InputPorts("Feedback")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ProportionalBandInput As InputPort
      Get
        Return Me.InputPorts("ProportionalBand")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IntegralTimeInput As InputPort
      Get
        Return Me.InputPorts("IntegralTime")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DerivativeTimeInput As InputPort
      Get
        Return Me.InputPorts("DerivativeTime")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DeadbandInput As InputPort
      Get
        Return Me.InputPorts("Deadband")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property BiasInput As InputPort
      Get
        Return Me.InputPorts("Bias")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RampTimeInput As InputPort
      Get
        Return Me.InputPorts("RampTime")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SaturationTimeInput As InputPort
      Get
        Return Me.InputPorts("SaturationTime")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property EnabledInput As InputPort
      Get
        Return Me.InputPorts("Enabled")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SaturationTimeHighLimitEnableInput As InputPort
      Get
        Return Me.InputPorts("SaturationTimeHighLimitEnable")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SaturationTimeLowLimitEnableInput As InputPort
      Get
        Return Me.InputPorts("SaturationTimeLowLimitEnable")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ActionInput As InputPort
      Get
        Return Me.InputPorts("Action")
      End Get
    End Property

    ''' <summary>
    ''' Starts program-only. UpdateContent clears that flag whenever the resource's broadcast mode
    ''' is anything other than None.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property TriggerBroadcastInput As InputPort
      Get
        Return Me.InputPorts("TriggerBroadcast")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TriggerTrendLogInput As InputPort
      Get
        Return Me.InputPorts("TriggerTrendLog")
      End Get
    End Property

#End Region 'Input

#Region "Output"

    <Browsable(False)>
    Public ReadOnly Property SaturationStatusOutput As OutputPort
      Get
        Return Me.OutputPorts("SaturationStatus")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputOutput As OutputPort
      Get
        Return Me.OutputPorts("Output")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
      Get
        Return Me.OutputPorts("Number")
      End Get
    End Property


    <Browsable(False)>
    Public ReadOnly Property OutOfServiceOutput As OutputPort
      Get
        Return Me.OutputPorts("OutOfService")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FaultOutput As OutputPort
      Get
        Return Me.OutputPorts("Fault")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OverriddenOutput As OutputPort
      Get
        Return Me.OutputPorts("Overridden")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
      Get
        Return Me.OutputPorts("Reliability")
      End Get
    End Property

#End Region 'Output

#Region "Default"

    ''' <summary>
    ''' Reports False, so the block keeps the fixed port set built by CreatePorts.
    ''' </summary>
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        Return False
      End Get
    End Property

#End Region 'Default

#End Region 'Ports

    ''' <summary>
    ''' Adds the Index property, typed by ResourceType, after the base properties. IndexProperty and
    ''' Index both read this entry.
    ''' </summary>
    Protected Overrides Sub CreateProperties()
      MyBase.CreateProperties()

      Properties.Add(New LimitedResourceProperty("Index", ResourceType))
    End Sub

    '*********************************************************************
    '
    ' METHODE:
    '      CreatePorts()
    '      crée les Ports du bloc
    '
    ' DESCRIPTION:
    '        -Définit tous les ports d'entrée et le port de sortie du schéma
    '
    '*********************************************************************
    Private Sub CreatePorts()
      ' All ports must be added before any accessor below is called, since each accessor looks its
      ' port up by name.
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 1))
      InputPorts.Add(New InputPort(Me, "Setpoint", PortType.Numeric, False, 2))
      InputPorts.Add(New InputPort(Me, "Feedback", PortType.Numeric, False, 3))
      InputPorts.Add(New InputPort(Me, "ProportionalBand", PortType.Numeric, False, 4))
      InputPorts.Add(New InputPort(Me, "IntegralTime", PortType.Numeric, False, 5))
      InputPorts.Add(New InputPort(Me, "DerivativeTime", PortType.Numeric, False, 6))
      InputPorts.Add(New InputPort(Me, "Deadband", PortType.Numeric, False, 7))
      InputPorts.Add(New InputPort(Me, "Bias", PortType.Numeric, False, 8))
      InputPorts.Add(New InputPort(Me, "RampTime", PortType.Numeric, False, 9))
      InputPorts.Add(New InputPort(Me, "SaturationTime", PortType.Numeric, False, 10))
      InputPorts.Add(New InputPort(Me, "Action", PortType.Numeric, False, 11))
      InputPorts.Add(New InputPort(Me, "SaturationTimeHighLimitEnable", PortType.Numeric, False, 12))
      InputPorts.Add(New InputPort(Me, "SaturationTimeLowLimitEnable", PortType.Numeric, False, 13))
      InputPorts.Add(New InputPort(Me, "Enabled", PortType.Numeric, False, 14))
      InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.Numeric, False, 15))
      InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Numeric, False, 16))

      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SaturationStatus", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Overridden", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))

      ' Output is marked primary and is the only output left visible. Of the inputs, only Input,
      ' Setpoint, Feedback and Enabled stay visible, and every other port starts hidden.
      OutputOutput.SetIsPrimary(True)
      RampTimeInput.Visible = False
      BiasInput.Visible = False
      SaturationTimeInput.Visible = False
      DeadbandInput.Visible = False
      SaturationTimeInput.Visible = False
      ActionInput.Visible = False
      SaturationTimeHighLimitEnableInput.Visible = False
      SaturationTimeLowLimitEnableInput.Visible = False
      ProportionalBandInput.Visible = False
      IntegralTimeInput.Visible = False
      DerivativeTimeInput.Visible = False
      SaturationStatusOutput.Visible = False
      NumberOutput.Visible = False
      OutOfServiceOutput.Visible = False
      FaultOutput.Visible = False
      OverriddenOutput.Visible = False
      ReliabilityOutput.Visible = False
      TriggerBroadcastInput.Visible = False
      ' Both trigger inputs start hidden and program-only until UpdateContent applies the
      ' resource's broadcast mode and trend-log setting.
      TriggerBroadcastInput.SetProgramOnly(True)

      TriggerTrendLogInput.Visible = False
      TriggerTrendLogInput.SetProgramOnly(True)
    End Sub

#Region "Clone"

    ''' <summary>
    ''' Builds the copy through the public constructor, so ports and formats exist before
    ''' CopyShapeProperties copies the shape properties onto it.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim clonedShape = New BacnetIPPidLoop
      CopyShapeProperties(clonedShape)
      Return clonedShape
    End Function

#End Region 'Clone

#Region "ResourceDrivenContent"

    ''' <summary>
    ''' Empty by default, so a subclass can override it to react when the resource is detached.
    ''' </summary>
    Protected Overridable Sub DeattachFromResource(ByVal resource As ConfigurableResource)

    End Sub

    ''' <summary>
    ''' Private interface implementation that forwards to the overridable method, so an interface
    ''' call reaches any subclass override.
    ''' </summary>
    Private Sub IResourceDrivenContent_DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      Me.DeattachFromResource(resource)
    End Sub

    ''' <summary>
    ''' A Nothing resource passes DirectCast as Nothing and leaves the ports as they are. Example:
    ''' broadcast mode None makes TriggerBroadcast program-only, and any other mode clears that
    ''' flag. TriggerTrendLog is program-only unless trend-log generation is on. Unlike the network
    ''' value block, no port visibility changes here.
    ''' </summary>
    Protected Overridable Sub UpdateContent(ByVal resource As ConfigurableResource)
      Dim ipPid = DirectCast(resource, BacnetIPPidResource)
      If ipPid IsNot Nothing Then
        'Mise à jour des ports TriggerBroadcast & TriggerTrendLog
        TriggerBroadcastInput.SetProgramOnly(ipPid.BroadcastMode.Value = BacnetIPNetworkValueBroadcastMode.None)
        TriggerTrendLogInput.SetProgramOnly(Not ipPid.GenerateTrendLogProperty.Value)
      End If
    End Sub

    ''' <summary>
    ''' Forwards to the overridable UpdateContent, so a subclass override decides how the ports
    ''' react to the resource.
    ''' </summary>
    Private Sub IResourceDrivenContent_UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      Me.UpdateContent(resource)
    End Sub

#End Region 'ResourceDrivenContent

  End Class

End Namespace
