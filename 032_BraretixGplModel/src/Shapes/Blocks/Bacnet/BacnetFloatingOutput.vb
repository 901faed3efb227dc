' Defines a diagram block that drives a floating output: an open and close output pair described
' by a BacnetFloatingOutputResource that the block's Index property selects. The default
' constructor builds the fixed set of ports and gives them formats. The deserialization
' constructor only rebuilds the ports. When the resource changes, UpdateContent makes the six
' override and effective-output ports program-only on platforms without HOA support. It then
' copies the Close and Open port formats onto the mapped hardware output resources.
' OnPortFormatChanged makes the same copy whenever the user reformats either of those two ports.
Imports System.ComponentModel
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Validation
Imports Braretix.Gpl.Shared
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.Bacnet

  <Serializable()>
  <SinglePlatformRequirement("Bacnet"), _
  SinglePlatformRequirement("Template:HardwareOutput"), ContextualHelp(1022)> _
  Public Class BacnetFloatingOutput
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent

#Region "Private members"

    ''' <summary>
    ''' Marked NonSerialized, so it is not stored with the block; in VB the initializer runs in
    ''' every constructor, so after loading it is True again.
    ''' </summary>
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    <NonSerialized()>
    Private m_BackupResourceIndex As Integer = -1

#End Region

#Region "Public members"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return ResourceManager.GetResourceDisplayName(GetType(BacnetFloatingOutputResource))
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("FloatingOutput")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Output
      End Get
    End Property

    ''' <summary>
    ''' Reachable only through the ISelfResourceManageable interface, because the implementing
    ''' member is Private; it only stores the flag, and nothing in this class reads it.
    ''' </summary>
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        ' Relies on CreateProperties having added "Index" as a LimitedResourceProperty; the other
        ' Index members and ExtraInformation all go through this lookup.
        Return CType(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    <Browsable(False)>
    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(BacnetFloatingOutputResource)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PositionInput() As InputPort
      Get
        ' Port accessors look ports up by name, so these strings must match CreatePorts exactly.
        ' "Position" exists both as an input and as an output, but in separate collections.
        Return CType(InputPorts("Position"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PriorityInput() As InputPort
      Get
        Return CType(InputPorts("Priority"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PositionOutput() As OutputPort
      Get
        Return CType(OutputPorts("Position"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput() As OutputPort
      Get
        Return CType(OutputPorts("Number"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OpenStateOutput() As OutputPort
      Get
        Return CType(OutputPorts("Open"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property CloseStateOutput() As OutputPort
      Get
        Return CType(OutputPorts("Close"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OpenPriorityOutput() As OutputPort
      Get
        Return CType(OutputPorts("OpenPriority"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ClosePriorityOutput() As OutputPort
      Get
        Return CType(OutputPorts("ClosePriority"), OutputPort)
      End Get
    End Property


    <Browsable(False)>
    Public ReadOnly Property OpenOverrideSwitch() As OutputPort
      Get
        Return CType(OutputPorts("OpenOverrideSwitch"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OpenOverridePotentiometer() As OutputPort
      Get
        Return CType(OutputPorts("OpenOverridePotentiometer"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OpenEffectiveOutput() As OutputPort
      Get
        Return CType(OutputPorts("OpenEffectiveOutput"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property CloseOverrideSwitch() As OutputPort
      Get
        Return CType(OutputPorts("CloseOverrideSwitch"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property CloseOverridePotentiometer() As OutputPort
      Get
        Return CType(OutputPorts("CloseOverridePotentiometer"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property CloseEffectiveOutput() As OutputPort
      Get
        Return CType(OutputPorts("CloseEffectiveOutput"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' Returning False keeps the port set fixed to the ones built in CreatePorts.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        Return False
      End Get
    End Property

    Public Overloads Overrides ReadOnly Property ExtraInformation As String
      Get
        ' The resource is Nothing when no floating output resource is assigned to Index.
        Dim res As BacnetFloatingOutputResource = CType(IndexProperty.Resource, BacnetFloatingOutputResource)
        If res Is Nothing Then
          Return "Unconfigured"
        End If

        ' Each stored output index is resolved to a hardware output. Example: close unmapped and
        ' open shown as 3 gives "Close: Not set  Open: 3"; the close side is always listed first.
        Dim hwOpen As BacnetHardwareOutputResource = res.GetHardwareOutputResource(CInt(res.OpenOutput.Value))
        Dim hwClose As BacnetHardwareOutputResource = res.GetHardwareOutputResource(CInt(res.CloseOutput.Value))
        If hwOpen Is Nothing AndAlso hwClose Is Nothing Then
          Return "Outputs not set"
        End If

        Dim hwOpenName As String = If(hwOpen Is Nothing, "Not set", hwOpen.GetIndexToDisplay().ToString)
        Dim hwCloseName As String = If(hwClose Is Nothing, "Not set", hwClose.GetIndexToDisplay().ToString)
        Return String.Format("Close: {0}  Open: {1}", hwCloseName, hwOpenName)
      End Get
    End Property

    Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation As Boolean
      Get
        Return False
      End Get
    End Property
#End Region

#Region "Construction"

    ''' <summary>
    ''' CreatePorts must come first, because every port accessor below looks its port up by name.
    ''' </summary>
    Public Sub New()

      CreatePorts()
      OpenStateOutput.Format = New BooleanFormat()
      CloseStateOutput.Format = New BooleanFormat()
      ' The two override switches use the shared enumeration format, the potentiometers use
      ' percent, the effective outputs are boolean, and the two priority ports use the standard
      ' priority enumeration.
      OpenOverrideSwitch.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.OverrideSwitch")
      OpenOverridePotentiometer.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percent))
      OpenEffectiveOutput.Format = New BooleanFormat()
      CloseOverrideSwitch.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.OverrideSwitch")
      CloseOverridePotentiometer.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percent))
      CloseEffectiveOutput.Format = New BooleanFormat()
      OpenPriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
      ClosePriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
      Width = 120

    End Sub

    ''' <summary>
    ''' Unlike the default constructor, this one assigns no port formats and no width after
    ''' rebuilding the ports.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

#End Region

#Region "Public Methods"

    Protected Overrides Sub CreateProperties()
      ' AutoAssign is off, so no resource index is picked automatically for a new block.
      Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetFloatingOutputResource)))
      IndexProperty.AutoAssign = False
    End Sub

    Private Sub CreatePorts()
      InputPorts.Add(New InputPort(Me, "Position", PortType.Numeric, False))
      ' The Priority input gets the extra constructor argument 1, which the Position input does
      ' not have.
      InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 1))
      OutputPorts.Add(New OutputPort(Me, "Position", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "Close", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "Open", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "ClosePriority", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OpenPriority", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "CloseOverrideSwitch", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "CloseOverridePotentiometer", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "CloseEffectiveOutput", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "OpenOverrideSwitch", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OpenOverridePotentiometer", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OpenEffectiveOutput", PortType.Numeric))

      ' Priority defaults to 14.0, and the Position input is registered as a conditional linked
      ' port of that default.
      PriorityInput.DefaultValue = New DefaultValueInfo(14.0)
      PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(PositionInput)

      ' Position is the only primary output; every other output except Close and Open is hidden,
      ' along with the Priority input.
      PositionOutput.SetIsPrimary(True)

      NumberOutput.Visible = False
      PriorityInput.Visible = False
      OpenPriorityOutput.Visible = False
      ClosePriorityOutput.Visible = False

      OpenOverrideSwitch.Visible = False
      OpenOverridePotentiometer.Visible = False
      OpenEffectiveOutput.Visible = False

      CloseOverrideSwitch.Visible = False
      CloseOverridePotentiometer.Visible = False
      CloseEffectiveOutput.Visible = False
    End Sub

    Public Function IsPositionInputConnected() As Boolean
      Return Me.PositionInput.IsConnectedPhysically
    End Function

    Public Function IsPriorityConnected() As Boolean
      Return Me.PriorityInput.IsConnectedPhysically
    End Function

    ''' <summary>
    ''' The default constructor gives the copy freshly built ports and formats, and
    ''' CopyShapeProperties then brings over this block's state.
    ''' </summary>
    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
      Dim newBlock As New BacnetFloatingOutput
      CopyShapeProperties(newBlock)
      Return newBlock
    End Function


    Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      ' The resource argument is ignored; the block releases whatever resource its Index property
      ' holds.
      IndexProperty.ReleaseResource()
    End Sub

    Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      ' Does nothing for a missing resource or for a block that is not placed in a document.
      If resource Is Nothing OrElse Me.Document Is Nothing Then
        Exit Sub
      End If

      ' Without HOA support the override and effective-output ports become program-only. The CType
      ' calls below assume the resource is a BacnetFloatingOutputResource.
      Dim bIsDigital As Boolean = resource.DevicePlatform.SupportsRequirement("HOA")
      OpenOverrideSwitch.SetProgramOnly(Not bIsDigital)
      OpenOverridePotentiometer.SetProgramOnly(Not bIsDigital)
      OpenEffectiveOutput.SetProgramOnly(Not bIsDigital)
      CloseOverrideSwitch.SetProgramOnly(Not bIsDigital)
      CloseOverridePotentiometer.SetProgramOnly(Not bIsDigital)
      CloseEffectiveOutput.SetProgramOnly(Not bIsDigital)

      ChangeCloseOpenOutputResourceFormat(CType(resource, BacnetFloatingOutputResource), True, CloseStateOutput.Format)
      ChangeCloseOpenOutputResourceFormat(CType(resource, BacnetFloatingOutputResource), False, OpenStateOutput.Format)

    End Sub


    Protected Overrides Sub OnPortFormatChanged(e As PortFormatChangedEventArgs)
      MyBase.OnPortFormatChanged(e)

      ' Only the Close and Open state ports are mirrored to hardware; format changes on any other
      ' port stop at the base handler.
      If e.Port Is CloseStateOutput Then
        ChangeCloseOpenOutputResourceFormat(CType(IndexProperty.Resource, BacnetFloatingOutputResource), True, e.NewFormat)
      ElseIf e.Port Is OpenStateOutput Then
        ChangeCloseOpenOutputResourceFormat(CType(IndexProperty.Resource, BacnetFloatingOutputResource), False, e.NewFormat)
      End If

    End Sub

    Private Sub ChangeCloseOpenOutputResourceFormat(resource As BacnetFloatingOutputResource, isCloseOutput As Boolean, newFormat As PortFormat)
      ' An output index of -1 means that side is not mapped to hardware, so nothing is updated.
      If resource Is Nothing OrElse (isCloseOutput AndAlso resource.CloseOutput.Value = -1) OrElse (Not isCloseOutput AndAlso resource.OpenOutput.Value = -1) Then
        Exit Sub
      End If

      Dim hw As BacnetHardwareOutputResource
      ' While deserializing, the hardware resource is fetched straight from the resource manager
      ' by type and index; otherwise it is fetched through the floating output resource. In both
      ' cases a missing hardware resource leaves everything unchanged.
      If (Me.Deserializing = True) Then
        If isCloseOutput Then
          hw = CType(resource.ResourceManager.GetResourceInfo(GetType(BacnetHardwareOutputResource), CInt(resource.CloseOutput.Value)), BacnetHardwareOutputResource)
        Else
          hw = CType(resource.ResourceManager.GetResourceInfo(GetType(BacnetHardwareOutputResource), CInt(resource.OpenOutput.Value)), BacnetHardwareOutputResource)
        End If
        If hw IsNot Nothing Then
          hw.ResourceFormat = newFormat
        End If
      Else

        If isCloseOutput Then
          hw = resource.GetHardwareOutputResource(CInt(resource.CloseOutput.Value))
        Else
          hw = resource.GetHardwareOutputResource(CInt(resource.OpenOutput.Value))
        End If
        If hw IsNot Nothing Then
          hw.ResourceFormat = newFormat
        End If
      End If

    End Sub

#End Region

  End Class
End Namespace
