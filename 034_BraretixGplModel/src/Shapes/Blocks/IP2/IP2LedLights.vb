' Output block for the IP2 LED lights, bound through a LimitedResourceProperty named Index to one
' IP2LedLightsResource. Unlike the resource-driven sensor block, it has a fixed port set. Scene
' and Brightness input ports and matching output ports are built in code by both constructors, and
' the brightness output is formatted as a percentage. The display name comes from the bound
' resource when the block sits in a document.
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Shapes.Blocks.IP2

  <Serializable(), SinglePlatformRequirement("IP2"), SinglePlatformRequirement("Template:LedLights"), ContextualHelp(ContextualHelpId.Optional_None)>
  Public Class IP2LedLights
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource


    ' ******************************************************************
    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' Outside a document, the block always shows the generic display name of the resource
        ' type.
        If (Document Is Nothing) Then
          Return (Configuration.ResourceManager.GetResourceDisplayName(GetType(IP2LedLightsResource)))
        End If

        ' Uses the bound resource's default name, and falls back to the type's display name when
        ' no resource is assigned.
        If (Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing) Then
          Return (IndexProperty.Resource.GetDefaultNameToDisplay)
        Else
          Return (Configuration.ResourceManager.GetResourceDisplayName(GetType(IP2LedLightsResource)))
        End If
      End Get
    End Property
    ' ******************************************************************
    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Output
      End Get
    End Property
    ' ******************************************************************
    ''' <summary>
    ''' Gets the LimitedResourceProperty used to manage input .
    ''' </summary>
    Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        ' The returned property is converted to LimitedResourceProperty implicitly, which relies
        ' on CreateProperties registering "Index" with that type.
        Return Properties("Index")
      End Get
    End Property
    ' ******************************************************************
    ''' <summary>
    ''' Gets or sets the current Index
    ''' </summary>
    Public Property Index() As Integer Implements ILimitedResource.Index
      Get
        ' The stored value is returned with an implicit conversion to Integer.
        Return IndexProperty.Value
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property
    ' ******************************************************************
    ''' <summary>
    ''' Gets the ResourceType associated to the current Shape.
    ''' </summary>
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(IP2LedLightsResource)
      End Get
    End Property
    ' ******************************************************************
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Unlike the sensor block, this implementation is public, so it can also be set directly on
    ''' the class.
    ''' </summary>
    Public Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return Me.m_ResourceManagementEnabled
      End Get
      Set(ByVal value As Boolean)
        Me.m_ResourceManagementEnabled = value
      End Set
    End Property
    ' *******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property SceneInput As InputPort
      Get
        ' Input and output collections are looked up separately, so an input port and an output
        ' port can share the name "Scene".
        Return Me.InputPorts("Scene")
      End Get
    End Property
    ' *******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property BrightnessInput As InputPort
      Get
        Return Me.InputPorts("Brightness")
      End Get
    End Property
    ' *******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property SceneOutput As OutputPort
      Get
        Return Me.OutputPorts("Scene")
      End Get
    End Property
    ' *******************************************************************
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property BrightnessOutput As OutputPort
      Get
        Return Me.OutputPorts("Brightness")
      End Get
    End Property
    ' ******************************************************************
    Public Sub New()
      ' Ports are built in code rather than from a resource, so they exist as soon as the block is
      ' created.
      Width = 200
      Me.CreatePorts()
    End Sub
    ' ******************************************************************
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

      MyBase.New(info, context)
      ' The deserialization constructor also builds the ports, so a loaded block has the same
      ' fixed Scene and Brightness pairs as a new one.
      Me.CreatePorts()

    End Sub
    ' ******************************************************************
    Protected Overrides Sub CreateProperties()
      Properties.Add(New LimitedResourceProperty("Index", ResourceType))
      IndexProperty.AutoAssign = True
    End Sub
    ' ******************************************************************
    Private Sub CreatePorts()
      ' The names here are the keys used by the four accessor properties, so renaming a port
      ' breaks its accessor.
      Me.InputPorts.Add(New InputPort(Me, "Scene", PortType.Double))
      Me.InputPorts.Add(New InputPort(Me, "Brightness", PortType.Double))

      Me.OutputPorts.Add(New OutputPort(Me, "Scene", PortType.Double))
      Me.OutputPorts.Add(New OutputPort(Me, "Brightness", PortType.Double))

      ' Only the brightness output gets a percent format, and the other three ports keep their
      ' default format.
      Me.BrightnessOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Percent)
    End Sub
    ' *******************************************************************
    Public Overrides Function Clone() As Shape
      ' Clone creates the derived type, whose constructor already builds the ports, then copies
      ' the shape properties into it.
      Dim s As New IP2LedLights
      CopyShapeProperties(s)

      Return (s)
    End Function
    ' ******************************************************************
    Protected Overrides Function InternalGetImage() As Image
      ' The block reuses the "LED" image.
      Return (Shape.GetBlockImage("LED"))
    End Function

  End Class
End Namespace
