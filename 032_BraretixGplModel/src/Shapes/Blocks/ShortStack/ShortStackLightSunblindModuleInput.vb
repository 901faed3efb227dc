' Defines a ShortStack light-sunblind input block with no input ports and five outputs: "Output"
' is marked primary, and the other four are hidden. Both constructors build the ports through
' CreatePorts, and typed accessors fetch them by name. Only the parameterless constructor assigns
' formats and width, and Clone goes through it before copying shape state. The block's resource
' slot is the "Index" LimitedResourceProperty, which supplies the display name once the block is
' in a document with a resource, and DeattachFromResource releases it.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.General
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.ShortStack

  ''' <summary>
  ''' Defines a generic light-sunblind input block
  ''' </summary>
  <Serializable, SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:LightSunblindInput"), ContextualHelp(486)> _
  Public Class ShortStackLightSunblindModuleInput
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent

    ''' <summary>
    ''' Not serialized; it is reachable only through the private ISelfResourceManageable
    ''' implementation below.
    ''' </summary>
    <NonSerialized> _
    Private m_ResourceManagementEnabled As Boolean = True
    <NonSerialized> _
    Private m_BackupResourceIndex As Integer = -1
    <NonSerialized> _
    Private m_BackupName As String = String.Empty

    Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

    ''' <summary>
    ''' Ports must exist before the format lines because the accessors look them up by name.
    ''' </summary>
    Public Sub New()
      CreatePorts()
      Me.Width = 140
      ' The primary output uses the LightSunblindInputSignal enumeration, Reliability uses the
      ' shared reliability enumeration, and OutOfService and Fault use Boolean formats.
      CType(Me.OutputOutput, OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.LightSunblindInputSignal")
      CType(Me.ReliabilityOutput, OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
      CType(Me.OutOfServiceOutput, OutputPort).Format = New BooleanFormat
      CType(Me.FaultOutput, OutputPort).Format = New BooleanFormat
    End Sub

    ''' <summary>
    ''' Rebuilds ports, primary flag and visibility, but not the formats or width.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' Both conditions are needed to use the resource's display name; otherwise the resource
        ' type's display name is returned.
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return IndexProperty.Resource.GetDefaultNameToDisplay()
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(ShortStackLightAndSunblindModuleInputResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("LightSunblindInput")
    End Function

    Protected Overrides Sub CreateProperties()
      Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackLightAndSunblindModuleInputResource)))
      ' AutoAssign is disabled right after the Add, which IndexProperty depends on to find
      ' "Index".
      IndexProperty.AutoAssign = False
    End Sub

    Private Sub CreatePorts()
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
      ' Runs in both constructors, so the primary flag survives deserialization, unlike the
      ' formats.
      CType(Me.OutputOutput, OutputPort).SetIsPrimary(True)
      ' Only Output stays visible by default.
      NumberOutput.Visible = False
      OutOfServiceOutput.Visible = False
      FaultOutput.Visible = False
      ReliabilityOutput.Visible = False
    End Sub

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Input
      End Get
    End Property

    'BLOCK"S RESOURCES DEFINITION
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return DirectCast(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(ShortStackLightAndSunblindModuleInputResource)
      End Get
    End Property

    ''' <summary>
    ''' Always False, so the five outputs from CreatePorts are fixed.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        Return False
      End Get
    End Property

    'OUTPORTS
    <Browsable(False)> _
    Public ReadOnly Property OutputOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Output"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property NumberOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Number"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property OutOfServiceOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("OutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property FaultOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Fault"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ReliabilityOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Reliability"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' The fresh instance receives formats from the parameterless constructor before
    ''' CopyShapeProperties copies state onto it.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim lightSunblind As New ShortStackLightSunblindModuleInput
      CopyShapeProperties(lightSunblind)
      Return lightSunblind
    End Function

    Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      ' The resource argument is ignored; the held resource is released before ResetName runs.
      IndexProperty.ReleaseResource()
      ResetName()
    End Sub

    Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
    End Sub

  End Class

End Namespace
