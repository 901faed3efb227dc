' Models a ShortStack space comfort controller as a diagram block tied to one limited
' ShortStackSpaceComfortControllerResource, picked through the "Index" property. Both constructors
' build a fixed set of nine input and nine output ports. Each input has a matching output of the
' same name, and the port objects are the keys the INetworkVariablePoint members use to map ports
' to network points. GetAllPoints lists the connected ports, and GetPointName, GetFieldName and
' GetNetworkVariable then resolve each port by identity against the typed accessors. UpdateContent
' switches the temperature output formats between Celsius and Fahrenheit to follow the project's
' measurement system.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Metadata
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks.ShortStack
  ''' <summary>
  ''' ShortStack Space Comfort Controller Block
  ''' </summary>
  <System.Serializable()> _
  <SinglePlatformRequirement("ShortStack")> _
  <ContextualHelp(1112)> _
  Public Class ShortStackSpaceComfortController
    Inherits CollapsibleBlock
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements INetworkVariablePoint
    Implements IResourceDrivenContent

#Region "Declarations"

    ''' <summary>
    ''' Not stored with the block. Every constructor, including the deserialization one, runs this
    ''' initializer, so a loaded block starts with management enabled again.
    ''' </summary>
    <NonSerialized()> _
    Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Prefers the name supplied by the assigned resource. That needs both a document and a
    ''' resource, so a block outside a document or without an index assignment falls back to the
    ''' generic display name of the resource type.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        If Me.Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return CType(IndexProperty.Resource, Configuration.ShortStack.ShortStackSpaceComfortControllerResource).GetDefaultNameToDisplay
        Else
          Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.ShortStack.ShortStackSpaceComfortControllerResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return Shape.GetBlockImage("SpaceComfortController")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.NetworkVariableInput
      End Get
    End Property

    ''' <summary>
    ''' Shadows the base member and returns the "Index" property added in CreateProperties. The cast
    ''' fails if that property is missing or of another type.
    ''' </summary>
    Public Shadows ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return CType(Me.Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    ''' <summary>
    ''' Reads and writes the value of the "Index" property, which selects which resource instance
    ''' the block uses.
    ''' </summary>
    Public Shadows Property Index() As Integer Implements ILimitedResource.Index
      Get
        Return CType(IndexProperty.Value, Integer)
      End Get

      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(Configuration.ShortStack.ShortStackSpaceComfortControllerResource)
      End Get
    End Property

    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return Me.m_ResourceManagementEnabled
      End Get
      Set(ByVal value As Boolean)
        Me.m_ResourceManagementEnabled = value
      End Set
    End Property

#Region "InputPorts"

    ''' <summary>
    ''' nviSpaceTemp input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NviSpaceTempInput() As InputPort
      Get
        ' Every port accessor looks its port up by the name given in CreatePorts, so renaming a
        ' port there also requires changing its accessor and the matching logic in the
        ' INetworkVariablePoint methods.
        Return CType(InputPorts("nviSpaceTemp"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' nvoSpaceTemp input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NvoSpaceTempInput() As InputPort
      Get
        Return CType(InputPorts("nvoSpaceTemp"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitMode input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitModeInput() As InputPort
      Get
        Return CType(InputPorts("UnitMode"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitHeatOutputPrimary input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitHeatOutputPrimaryInput() As InputPort
      Get
        Return CType(InputPorts("UnitHeatOutputPrimary"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitHeatOutputSecondary input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitHeatOutputSecondaryInput() As InputPort
      Get
        Return CType(InputPorts("UnitHeatOutputSecondary"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitCoolOutput input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitCoolOutputInput() As InputPort
      Get
        Return CType(InputPorts("UnitCoolOutput"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitEconOutput input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitEconOutputInput() As InputPort
      Get
        Return CType(InputPorts("UnitEconOutput"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitFanOutput input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitFanOutputInput() As InputPort
      Get
        Return CType(InputPorts("UnitFanOutput"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitInAlarm input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitInAlarmInput() As InputPort
      Get
        Return CType(InputPorts("UnitInAlarm"), InputPort)
      End Get
    End Property
#End Region

#Region "OutputPorts"

    ''' <summary>
    ''' nviSpaceTemp output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NviSpaceTempOutput() As OutputPort
      Get
        Return CType(OutputPorts("nviSpaceTemp"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' nvoSpaceTemp output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NvoSpaceTempOutput() As OutputPort
      Get
        Return CType(OutputPorts("nvoSpaceTemp"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitMode output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitModeOutput() As OutputPort
      Get
        Return CType(OutputPorts("UnitMode"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitHeatOutputPrimary output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitHeatOutputPrimaryOutput() As OutputPort
      Get
        Return CType(OutputPorts("UnitHeatOutputPrimary"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitHeatOutputSecondary output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitHeatOutputSecondaryOutput() As OutputPort
      Get
        Return CType(OutputPorts("UnitHeatOutputSecondary"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitCoolOutput output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitCoolOutputOutput() As OutputPort
      Get
        Return CType(OutputPorts("UnitCoolOutput"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitEconOutput output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitEconOutputOutput() As OutputPort
      Get
        Return CType(OutputPorts("UnitEconOutput"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitFanOutput output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitFanOutputOutput() As OutputPort
      Get
        Return CType(OutputPorts("UnitFanOutput"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' UnitInAlarm output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UnitInAlarmOutput() As OutputPort
      Get
        Return CType(OutputPorts("UnitInAlarm"), OutputPort)
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns False because the port set is fixed and built in CreatePorts rather than generated
    ''' at run time.
    ''' </summary>
    Private ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        Return False
      End Get
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
      ' Ports must exist before the format assignments below, because each accessor fetches its
      ' port by name from the collections.
      CreatePorts()

      Me.Width = 240
      ' The temperature outputs start in Celsius. UpdateContent later replaces these formats with
      ' Fahrenheit when the project uses the US measurement system.
      NviSpaceTempOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
      NvoSpaceTempOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
      UnitHeatOutputPrimaryOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
      UnitHeatOutputSecondaryOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
      UnitCoolOutputOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
      UnitEconOutputOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
      UnitFanOutputOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
      UnitInAlarmOutput.Format = New BooleanFormat

      ' UnitMode is shown through an enumeration taken from the standard file scope of the DRF
      ' enumeration manager, with an empty program id, rather than as a plain number.
      UnitModeOutput.Format = New EnumFormat("DE", CustomEnumerations.Lon.DrfEnumerationManager.Instance.GetEnumeration(Braretix.Network.Data.Lon.Drf.FileScope.Standard, Braretix.Network.Data.Lon.ProgramIdInfo.Empty, 14).Key)
    End Sub

#Region "Serialization"

    ''' <summary>
    ''' deserialization constructor
    ''' </summary>
    ''' <param name="info">serialization info</param>
    ''' <param name="context">context</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      ' The deserialization path also calls CreatePorts, so the port accessors and point mapping
      ' work on a loaded block just as on a new one. Formats are not set here, unlike in the
      ' public constructor.
      MyBase.New(info, context)
      CreatePorts()
    End Sub

#End Region

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Create properties
    ''' </summary>
    Protected Overrides Sub CreateProperties()
      Me.Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.ShortStack.ShortStackSpaceComfortControllerResource)))
    End Sub

    ''' <summary>
    ''' Create ports
    ''' </summary>
    Private Sub CreatePorts()
      ' All eighteen ports are numeric, and every input/output pair shares a name. The
      ' network-point methods rely on that pairing to give both ports of a pair the same field and
      ' variable.
      InputPorts.Add(New InputPort(Me, "nviSpaceTemp", PortType.Numeric, False, 1))
      InputPorts.Add(New InputPort(Me, "nvoSpaceTemp", PortType.Numeric, False, 2))
      InputPorts.Add(New InputPort(Me, "UnitMode", PortType.Numeric, False, 3))
      InputPorts.Add(New InputPort(Me, "UnitHeatOutputPrimary", PortType.Numeric, False, 4))
      InputPorts.Add(New InputPort(Me, "UnitHeatOutputSecondary", PortType.Numeric, False, 5))
      InputPorts.Add(New InputPort(Me, "UnitCoolOutput", PortType.Numeric, False, 6))
      InputPorts.Add(New InputPort(Me, "UnitEconOutput", PortType.Numeric, False, 7))
      InputPorts.Add(New InputPort(Me, "UnitFanOutput", PortType.Numeric, False, 8))
      InputPorts.Add(New InputPort(Me, "UnitInAlarm", PortType.Numeric, False, 9))
      OutputPorts.Add(New OutputPort(Me, "nviSpaceTemp", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "nvoSpaceTemp", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "UnitMode", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "UnitHeatOutputPrimary", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "UnitHeatOutputSecondary", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "UnitCoolOutput", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "UnitEconOutput", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "UnitFanOutput", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "UnitInAlarm", PortType.Numeric))

      ' Both temperature inputs and both temperature outputs get Celsius-to-Celsius conversion
      ' info. The two boolean flags are True, False on the inputs and False, True on the outputs.
      NviSpaceTempInput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, True, False)
      NvoSpaceTempInput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, True, False)
      NviSpaceTempOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, False, True)
      NvoSpaceTempOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, False, True)

      ' By default the block shows eight inputs (nvoSpaceTemp and the seven unit values) and one
      ' output (nviSpaceTemp). The other ports stay hidden.
      Me.NviSpaceTempInput.Visible = False
      Me.NvoSpaceTempOutput.Visible = False
      Me.UnitModeOutput.Visible = False
      Me.UnitHeatOutputPrimaryOutput.Visible = False
      Me.UnitHeatOutputSecondaryOutput.Visible = False
      Me.UnitCoolOutputOutput.Visible = False
      Me.UnitEconOutputOutput.Visible = False
      Me.UnitFanOutputOutput.Visible = False
      Me.UnitInAlarmOutput.Visible = False
    End Sub

    ''' <summary>
    ''' Create clone of shape
    ''' </summary>
    ''' <returns>clone</returns>
    Public Overrides Function Clone() As Shape
      ' Builds the copy through the public constructor, so it gets fresh ports and formats, then
      ' copies the shape properties onto it.
      Dim oShape As New ShortStackSpaceComfortController
      CopyShapeProperties(oShape)
      Return oShape
    End Function

    ''' <summary>
    ''' Collects only the physically connected ports and always leaves out both nviSpaceTemp ports.
    ''' For example, with the UnitMode input and the nviSpaceTemp output connected, the result holds
    ''' just the UnitMode input.
    ''' </summary>
    Private Function GetAllPoints() As System.Collections.Generic.List(Of IPort) Implements INetworkVariablePoint.GetAllPoints
      Dim result As New List(Of IPort)

      For Each oPort As InputPort In InputPorts
        If oPort.IsConnectedPhysically Then
          If oPort IsNot NviSpaceTempInput Then
            result.Add(oPort)
          End If
        End If
      Next

      For Each oPort As OutputPort In OutputPorts
        If oPort.IsConnectedPhysically Then
          If oPort IsNot NviSpaceTempOutput Then
            result.Add(oPort)
          End If
        End If
      Next

      Return result
    End Function

    ''' <summary>
    ''' Both nvoSpaceTemp ports are named "SpaceTemp". Every other port uses its DisplayName.
    ''' </summary>
    Private Function GetPointName(ByVal port As IPort) As String Implements INetworkVariablePoint.GetPointName
      Dim sVariableName As String = ""

      Select Case True
        Case (port Is NvoSpaceTempInput) OrElse (port Is NvoSpaceTempOutput)
          sVariableName = "SpaceTemp"

        Case Else
          sVariableName = port.DisplayName
      End Select

      Return sVariableName
    End Function

    ''' <summary>
    ''' Gives each of the seven unit-status port pairs its field name inside the shared unit-status
    ''' variable. The space temperature ports match no case and get String.Empty, since they map to
    ''' whole variables.
    ''' </summary>
    Private Function GetFieldName(ByVal port As IPort) As String Implements INetworkVariablePoint.GetFieldName
      Dim vsFieldName As String = String.Empty

      Select Case True
        Case (port Is UnitCoolOutputInput) OrElse (port Is UnitCoolOutputOutput)
          vsFieldName = "cool_output"

        Case (port Is UnitEconOutputInput) OrElse (port Is UnitEconOutputOutput)
          vsFieldName = "econ_output"

        Case (port Is UnitFanOutputInput) OrElse (port Is UnitFanOutputOutput)
          vsFieldName = "fan_output"

        Case (port Is UnitHeatOutputPrimaryInput) OrElse (port Is UnitHeatOutputPrimaryOutput)
          vsFieldName = "heat_output_primary"

        Case (port Is UnitHeatOutputSecondaryInput) OrElse (port Is UnitHeatOutputSecondaryOutput)
          vsFieldName = "heat_output_secondary"

        Case (port Is UnitInAlarmInput) OrElse (port Is UnitInAlarmOutput)
          vsFieldName = "in_alarm"

        Case (port Is UnitModeInput) OrElse (port Is UnitModeOutput)
          vsFieldName = "mode"
      End Select

      Return vsFieldName
    End Function

    ''' <summary>
    ''' Takes the type from the variable chosen by GetNetworkVariable, so it gives a result only for
    ''' ports that method recognises.
    ''' </summary>
    Private Function GetPointType(ByVal port As IPort) As Braretix.Network.Data.Lon.TypeFormatInfo Implements INetworkVariablePoint.GetPointType
      Return GetNetworkVariable(port).Type
    End Function

    ''' <summary>
    ''' Fourteen ports, the seven unit pairs, resolve to the single unit-status variable of the
    ''' resource, and GetFieldName picks the field within it. The nvi and nvo space temperature
    ''' pairs each get their own variable. A port not belonging to this block leaves the result
    ''' Nothing.
    ''' </summary>
    Private Function GetNetworkVariable(ByVal port As IPort) As Braretix.Network.Data.Lon.INetworkVariable Implements INetworkVariablePoint.GetNetworkVariable
      Dim nv As Braretix.Network.Data.Lon.INetworkVariable = Nothing

      Select Case True
        Case (port Is UnitCoolOutputInput) OrElse (port Is UnitCoolOutputOutput) OrElse _
             (port Is UnitEconOutputInput) OrElse (port Is UnitEconOutputOutput) OrElse _
             (port Is UnitFanOutputInput) OrElse (port Is UnitFanOutputOutput) OrElse _
             (port Is UnitHeatOutputPrimaryInput) OrElse (port Is UnitHeatOutputPrimaryOutput) OrElse _
             (port Is UnitHeatOutputSecondaryInput) OrElse (port Is UnitHeatOutputSecondaryOutput) OrElse _
             (port Is UnitInAlarmInput) OrElse (port Is UnitInAlarmOutput) OrElse _
             (port Is UnitModeInput) OrElse (port Is UnitModeOutput)
          nv = CType(IndexProperty.Resource, Configuration.ShortStack.ShortStackSpaceComfortControllerResource).GetUnitStatusNetworkVariableInput

        Case (port Is NviSpaceTempInput) OrElse (port Is NviSpaceTempOutput)
          nv = CType(IndexProperty.Resource, Configuration.ShortStack.ShortStackSpaceComfortControllerResource).GetSpaceTempNetworkVariableInput

        Case (port Is NvoSpaceTempInput) OrElse (port Is NvoSpaceTempOutput)
          nv = CType(IndexProperty.Resource, Configuration.ShortStack.ShortStackSpaceComfortControllerResource).GetSpaceTempNetworkVariableOutput
      End Select

      Return nv
    End Function

    Private Sub DeattachFromResource(ByVal resource As Braretix.Gpl.Model.Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

    End Sub

    ''' <summary>
    ''' Only the two temperature output formats follow the project's measurement system. For
    ''' example, a US project shows them in degrees Fahrenheit, and any other system shows degrees
    ''' Celsius. The input conversion info set in CreatePorts is left unchanged.
    ''' </summary>
    Private Sub UpdateContent(ByVal resource As Braretix.Gpl.Model.Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      If resource.Project.MeasurementSystem = MeasurementSystem.US Then
        NviSpaceTempOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeFahrenheit)
        NvoSpaceTempOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeFahrenheit)
      Else
        NviSpaceTempOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
        NvoSpaceTempOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
      End If
    End Sub

#End Region

  End Class
End Namespace
