' Input block exposing the internal sensors of an IP2 resource as output ports, whose set is
' driven by the bound resource. A LimitedResourceProperty named Index ties the block to one
' IP2InternalSensorsResource. UpdateContent rebuilds the ports from that resource's sensor
' definition, and DeattachFromResource clears them. m_BackupState carries the port state from a
' detach to the next rebuild, so existing connections are restored after the ports are recreated.
' A change of the project's measurement system refreshes the format of numeric output ports that
' have units.
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Shapes.Blocks.IP2

  <Serializable(), SinglePlatformRequirement("IP2"), SinglePlatformRequirement("Template:InternalSensors")>
  <ContextualHelp(ContextualHelpId.IP2_InputBlockSensorsIp20)>
  Public Class IP2InternalSensors
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent
    Implements IMeasurementConvertible


    ' ******************************************************************
    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' Outside a document, the block always shows the generic display name of the resource
        ' type.
        If (Document Is Nothing) Then
          Return (Configuration.ResourceManager.GetResourceDisplayName(GetType(IP2InternalSensorsResource)))
        End If

        Dim result As String
        ' Uses the bound resource's default display name, and falls back to the resource type's
        ' display name when no resource is assigned.
        If (Not Document Is Nothing AndAlso Not Me.IndexProperty.Resource Is Nothing) Then
          result = Me.IndexProperty.Resource.GetDefaultNameToDisplay
        Else
          result = Configuration.ResourceManager.GetResourceDisplayName(GetType(IP2InternalSensorsResource))
        End If

        Return (result)
      End Get
    End Property
    ' ******************************************************************
    Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IResourceDrivenContent.UseDynamicPortCreation
      Get
        ' Returns True because this block's ports come from the resource through UpdateContent,
        ' not from the constructor.
        Return (True)
      End Get
    End Property
    ' ******************************************************************
    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return (BlockCategory.Input)
      End Get
    End Property
    ' ******************************************************************
    ''' <summary>
    ''' Gets the LimitedResourceProperty used to manage sensors.
    ''' </summary>
    Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        ' The cast relies on CreateProperties having registered "Index" as a
        ' LimitedResourceProperty.
        Return (CType(Properties("Index"), LimitedResourceProperty))
      End Get
    End Property
    ' ******************************************************************
    ''' <summary>
    ''' Gets or sets the current Index
    ''' </summary>
    Public Property Index() As Integer Implements ILimitedResource.Index
      Get
        ' The stored value is converted with CInt, so it must hold something convertible to an
        ' Integer.
        Return (CInt(IndexProperty.Value))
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
        Return GetType(IP2InternalSensorsResource)
      End Get
    End Property
    ' ******************************************************************
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    <System.ComponentModel.Browsable(False)>
    Private Property ISelfResourceManageable_ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return Me.m_ResourceManagementEnabled
      End Get
      Set(ByVal value As Boolean)
        Me.m_ResourceManagementEnabled = value
      End Set
    End Property
    ' ******************************************************************
    Private Property MeasurementSystem As Network.Data.MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
      Get
        ' A block that is not in a project reports Metric.
        If (Me.Project IsNot Nothing) Then
          Return (Me.Project.MeasurementSystem)
        End If

        Return (Network.Data.MeasurementSystem.Metric)
      End Get
      Set(value As Network.Data.MeasurementSystem)
        ' The assigned value is not stored, because the getter reads the project's system. Setting
        ' the property therefore only refreshes the port formats.
        Me.OnMeasurementSystemChanged()
      End Set
    End Property

    ' ******************************************************************
    Public Sub New()
      ' Only the width is set here. No ports exist until UpdateContent builds them from a
      ' resource.
      Width = 200
    End Sub
    ' ******************************************************************
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                        ByVal context As System.Runtime.Serialization.StreamingContext)

      MyBase.New(info, context)

    End Sub
    ' ******************************************************************
    Protected Overrides Sub CreateProperties()
      ' Registers the property that IndexProperty casts back, then enables AutoAssign on it.
      Properties.Add(New LimitedResourceProperty("Index", ResourceType))
      IndexProperty.AutoAssign = True
    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      Dim s As New IP2InternalSensors
      CopyShapeProperties(s)

      Return (s)
    End Function
    ' ******************************************************************
    Protected Overrides Function InternalGetImage() As Image
      ' The block reuses the "SmartSensorInput" image.
      Return (Shape.GetBlockImage("SmartSensorInput"))
    End Function
    ' ******************************************************************
    <NonSerialized()>
    Private m_BackupState As BlockState = Nothing

    ' ******************************************************************
    Public Sub DeattachFromResource(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      ' The current ports are captured before they are cleared, so the next CreatePorts can
      ' restore their connections. Only the output ports are cleared before the resource is
      ' released.
      m_BackupState = New BlockState(Me)
      Me.OutputPorts.Clear()
      Me.IndexProperty.ReleaseResource()
    End Sub
    ' ******************************************************************
    Public Sub UpdateContent(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      ' A null resource is ignored. The CType conversion throws if the resource is of another
      ' type.
      If (resource IsNot Nothing) Then
        CreatePorts(CType(resource, IP2InternalSensorsResource))
      End If
    End Sub
    ' ******************************************************************
    Private Sub CreatePorts(ByVal resource As IP2InternalSensorsResource)
      ' Without a project or a definition, nothing changes, and both the existing ports and
      ' m_BackupState are kept.
      If resource.Project Is Nothing Then Return
      Dim def As IIP2InternalSensorDefinitionInfo = resource.Definition
      If (def Is Nothing) Then Return
      Dim state As BlockState
      ' The backup is used only when the block has no ports at all, which is the state
      ' DeattachFromResource leaves. For example, after a detach, with 0 input and 0 output ports,
      ' the backup's connections are restored. On a plain refresh, the live ports are captured
      ' instead.
      If m_BackupState IsNot Nothing AndAlso Me.InputPorts.Count = 0 AndAlso Me.OutputPorts.Count = 0 Then
        state = m_BackupState
      Else
        state = New BlockState(Me)
      End If

      ' The backup is consumed once, so a later update cannot restore an old state.
      m_BackupState = Nothing

      ' The rebuild clears OutputPorts, so the state must be captured before this call and
      ' restored after it.
      Me.CreatePortsFromDefinition(def, resource.Project)

      ' restore existing connected ports
      state.Restore(Me)
    End Sub
    ' ******************************************************************
    Private Sub CreatePortsFromDefinition(ByVal definition As IIP2InternalSensorDefinitionInfo, ByVal project As Project)
      ' Clearing first means that a repeated call does not duplicate ports, and the ports follow
      ' the order of the definition's sensors.
      Me.OutputPorts.Clear()

      For Each sensor As IIP2InternalSensorInfo In definition.Sensors
        ' Enumeration sensors get Enumeration ports, and every other data type gets a Double port.
        Dim port As New OutputPort(Me, sensor.Name, If(sensor.DataType = IP2InternalSensorDataType.Enumeration, PortType.Enumeration, PortType.Double))
        ' The format comes from the sensor for this project. OnMeasurementSystemChanged repeats
        ' the same call when the measurement system changes.
        port.Format = sensor.GetPortFormat(project)
        port.Visible = sensor.DefaultVisible

        Me.OutputPorts.Add(port)
      Next
    End Sub
    ' ******************************************************************
    Private Sub OnMeasurementSystemChanged()
      ' With no project there is no measurement system to apply, so the port formats stay as they
      ' are.
      If Project Is Nothing Then
        Return
      End If
      Dim resource As Configuration.IP2.IP2InternalSensorsResource = TryCast(IndexProperty.Resource, Configuration.IP2.IP2InternalSensorsResource)
      Dim definition As Configuration.IP2.IIP2InternalSensorDefinitionInfo = If(resource IsNot Nothing, resource.Definition, Nothing)
      If definition IsNot Nothing Then
        For Each link As Port In Me.OutputPorts
          ' Ports are matched to sensors by name, so a port whose name is not in the definition is
          ' skipped.
          Dim sensor = definition.Sensors.GetSensorFromName(link.Name)
          ' Only numeric sensors with an SI or US unit are reformatted. Enumeration or unitless
          ' ports, such as a numeric sensor with NoUnits for both systems, keep their format.
          If sensor IsNot Nothing AndAlso sensor.DataType = Configuration.IP2.IP2InternalSensorDataType.Numeric AndAlso (sensor.SiUnit <> Network.Data.Units.EngineeringUnits.NoUnits OrElse sensor.UsUnit <> Network.Data.Units.EngineeringUnits.NoUnits) Then
            link.Format = sensor.GetPortFormat(Me.Project)
          End If
        Next
      End If
    End Sub
  End Class

End Namespace
