' Exposes the network variables and configuration properties of one selected LonMark profile
' object as block ports. The chosen profile id lives in the "LonMarkObject" integer property. When
' that id changes, or when resources are assigned after loading, CreatePorts snapshots the current
' links and formats, rebuilds every port through AddCommonBlockPorts, and restores the snapshot.
' Each port is mapped to a PortInfo in a non-serialized dictionary, and the INetworkVariablePoint
' members answer point names, fields and network variables from that map. The project's
' measurement system chooses the SI or US format at creation and again when it changes. Blocks
' whose LonMark object names match are kept under one shared Name.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.CustomEnumerations.Lon
Imports Braretix.Gpl.Model.Platforms.ShortStack.LonMarkProfile
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.ShortStack
  ''' <summary>
  ''' Represents an object that handles all other lonmark objects types.
  ''' </summary>
  <Serializable, SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:LonMarkProfile"), ContextualHelp(770)> _
  Public Class ShortStackGenericLonMarkObject
    Inherits CollapsibleBlock
    Implements INetworkVariablePoint
    Implements IDynamicIOBlock
    Implements IMeasurementConvertible

#Region " Fields "
    <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True
    ''' <summary>
    ''' Snapshot of links and port formats taken just before a rebuild. It is kept after the
    ''' restore, and OnPortFormatChanged removes from it the format of any port whose format changes
    ''' later.
    ''' </summary>
    <NonSerialized()> Private m_CurrentState As BlockState

    ''' <summary>
    ''' Maps every created input and output port to the PortInfo of its NV or CP field, and both
    ''' ports of a pair share one PortInfo. It is not serialized, so after loading it is refilled by
    ''' CreatePorts.
    ''' </summary>
    <NonSerialized()> Private m_PortInfos As New Dictionary(Of IPort, PortInfo)
    ''' <summary>
    ''' When True, OnPropertyChanged does not rebuild ports for a change to LonMarkObject.
    ''' </summary>
    <NonSerialized()> Private m_InternalChange As Boolean = False
    ''' <summary>
    ''' Profile id the current ports were built for. Integer.MinValue marks the first build, which
    ''' skips the state backup. A value of 0 lets a later CreatePorts call rebuild ports for a
    ''' nonzero id.
    ''' </summary>
    <NonSerialized()> Private m_PortsCreatedById As Integer = 0
    ''' <summary>
    ''' Set when the block is deserialized, so that AssignResources builds the ports once.
    ''' </summary>
    <NonSerialized()> Private m_NeedToCreatePorts As Boolean
#End Region

#Region " Properties "

    Public Overrides Property Name() As String
      Get
        Return MyBase.Name
      End Get
      Set(ByVal Value As String)
        ' Skipping equal values also ends the recursion. SetGroupName assigns Name to every
        ' matching block, including this one, and that assignment arrives here with an unchanged
        ' value.
        If Not String.Equals(MyBase.Name, Value) Then
          MyBase.Name = Value
          Me.SetGroupName(Value)
        End If
      End Set
    End Property

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' Derived from the profile id. For example, generic name "G" and display name "D" give "G
        ' - D".
        Return Me.GetDefaultGroupName(Me.LonMarkObjectProperty.Value)
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("NetworkVariableInput")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.NetworkVariableInput
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property LonMarkObjectProperty() As IntegerProperty
      Get
        ' The property is registered in CreateProperties, so this cast does not fail on a
        ' constructed block.
        Return DirectCast(Me.Properties("LonMarkObject"), IntegerProperty)
      End Get
    End Property

    <TypeConverter(GetType(LonMarkObjectNameConverter)), Description("The name of the LonMark object to select."), DCCategory("General_CategoryAttribute_Design")> _
    Public Property LonMarkObjectName() As String
      Get
        Return ShortStackLonMarkProfileTemplateManager.GetLonMarkProfileObject(CInt(Me.LonMarkObjectProperty.Value)).DisplayName
      End Get
      Set(ByVal value As String)
        ' Mapping the name to an id and assigning it raises OnPropertyChanged, which rebuilds the
        ' ports for the new profile object.
        Me.LonMarkObjectProperty.Value = ShortStackLonMarkProfileTemplateManager.GetLonMarkProfileObjectID(value)
      End Set
    End Property

    Private ReadOnly Property PortInfos() As Dictionary(Of IPort, PortInfo)
      Get
        Return m_PortInfos
      End Get
    End Property

    Private ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        Return True
      End Get
    End Property
#End Region

#Region " Constructors "
    Public Sub New()
      MyBase.New()
      Me.Width = 320
      Dim defaultIndex As Integer = 0
      ' With no platform information, the block is built for profile id 0.
      If Platforms.ShortStack.ShortStackPlatform.PlatformInformation IsNot Nothing Then
        defaultIndex = Platforms.ShortStack.ShortStackPlatform.PlatformInformation.GenericLonMarkObjectMainTypeIndex
      End If
      ' MinValue makes CreatePorts treat this call as initialization: the id always differs, and
      ' no BlockState backup is taken.
      m_PortsCreatedById = Integer.MinValue
      CreatePorts(defaultIndex)
    End Sub

    ''' <summary>
    ''' Used for deserialization.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)

      ' Ports are not rebuilt here. AssignResources builds them from the deserialized
      ' LonMarkObject value.
      m_NeedToCreatePorts = True

      m_PortsCreatedById = 0
    End Sub


#End Region

    Protected Overrides Sub CreateProperties()
      ' Default value 0 is treated by AssignResources as "no profile chosen yet".
      Me.Properties.Add(New IntegerProperty("LonMarkObject", 0, 0))
    End Sub

#Region " Ports Management "
    ''' <summary>
    ''' Does nothing when the ports already match the id. Otherwise it backs up state (except on the
    ''' first build), clears everything, rebuilds, restores, and records the id.
    ''' </summary>
    Private Sub CreatePorts(ByVal id As Integer)
      ' Is there a port update pending
      If m_PortsCreatedById <> id Then
        ' Clears any snapshot from an earlier rebuild so that it is not restored again.
        m_CurrentState = Nothing

        ' Don't restore ports state on initialization
        If m_PortsCreatedById <> Integer.MinValue Then
          ' Back up all and only output ports that are used (i.e links or formats)
          m_CurrentState = New BlockState(Me, BlockStateOptions.All)
        End If

        ' Create the ports according to the id
        Me.ResetAllPorts()
        AddCommonBlockPorts(id)

        ' Reconnect links and restore port formats
        If m_CurrentState IsNot Nothing Then
          m_CurrentState.Restore(Me)
        End If

        m_PortsCreatedById = id
      End If
    End Sub

    ''' <summary>
    ''' PortInfos is cleared together with the port lists so that removed ports do not stay as keys.
    ''' </summary>
    Protected Sub ResetAllPorts()
      Me.OutputPorts.Clear()
      Me.InputPorts.Clear()

      Me.PortInfos.Clear()
    End Sub

    ''' <summary>
    ''' For each NV, the type's tree nodes are gathered and one input/output port pair is created
    ''' per node. CPs follow, but only those that ask for ports. A profile id with no profile object
    ''' yields no ports.
    ''' </summary>
    Protected Sub AddCommonBlockPorts(ByVal id As Integer)
      ' Create the output ports
      Dim profileObject As ShortStackLonMarkProfileObject = ShortStackLonMarkProfileTemplateManager.GetLonMarkProfileObject(id)

      If profileObject IsNot Nothing Then
        Dim nodes As New List(Of TreeNodeBase)
        Dim portRank As Integer = 0
        For Each nv As ShortStackLonMarkProfileNetworkVariable In profileObject.NetworkVariables
          nodes.Clear()

          ' SI is used when there is no project, no project properties, or a metric project.
          ' Otherwise US is used.
          Dim typeInfo As TypeFormatInfo = If(Project Is Nothing OrElse Project.Properties Is Nothing OrElse Project.MeasurementSystem = MeasurementSystem.Metric, nv.SiFormat, nv.UsFormat)
          ShortStackNetworkVariableResource.FillTreeNodeList(nodes, typeInfo.TypeRootNode)

          ' Only add the field index if there is more than one output port
          Dim fieldIndex As Integer = If(nodes.Count > 1, 0, -1)

          ' Set the unique port flag if only one port is added
          Dim isUniquePort As Boolean = nodes.Count = 1 AndAlso profileObject.NetworkVariables.Count = 1

          For Each node As TreeNodeBase In nodes
            ' portRank counts only calls that return True, meaning visible input ports. Once 10
            ' are counted, later ports are created hidden. fieldIndex still advances for every
            ' node. For example, three nodes get 0, 1 and 2, while a single node keeps -1.
            If (Me.AddCommonPortFromNode(node, nv, isUniquePort, (portRank < 10), fieldIndex)) Then
              portRank += 1
            End If
            fieldIndex += 1
          Next
        Next

        ' Create the output ports for configuration properties
        For Each cp As ShortStackLonMarkProfileConfigurationProperty In profileObject.ConfigurationProperties
          ' A CP with neither flag set gets no ports and no PortInfo.
          If cp.OutputPorts OrElse cp.InputPorts Then
            nodes.Clear()

            Dim format As TypeFormatInfo = cp.Format
            ShortStackNetworkVariableResource.FillTreeNodeList(nodes, format.TypeRootNode)

            ' Only add the field index if there is more than one output port
            Dim fieldIndex As Integer = If(nodes.Count > 1, 0, -1)

            For Each node As TreeNodeBase In nodes
              ' CP ports are never unique, so they always take the field's display name.
              If (Me.AddCommonCpPortFromNode(node, cp, False, (portRank < 10), fieldIndex)) Then
                portRank += 1
              End If
              fieldIndex += 1
            Next
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Both ports are always created and mapped, but only one can be visible. An NV flagged Input
    ''' shows its output port, and any other NV shows its input port. The result is the input port's
    ''' visibility, so only non-input NVs advance portRank.
    ''' </summary>
    Private Function AddCommonPortFromNode(ByVal node As TreeNodeBase, ByVal nv As ShortStackLonMarkProfileNetworkVariable, ByVal isUniquePort As Boolean, ByVal canBeVisible As Boolean, ByVal fieldIndex As Integer) As Boolean
      Dim info As PortInfo = New NvPortInfo(nv, node, fieldIndex)

      Dim newInputPort As New InputPort(Me, If(isUniquePort, "Input", info.DisplayName), PortType.Numeric, False, System.Math.Min(15, Me.InputPorts.Count + 1))
      Dim newOutputPort As New OutputPort(Me, If(isUniquePort, "Output", info.DisplayName), PortType.Numeric)
      ' Reserved fields keep their ports, but those ports stay hidden.
      Dim isReserved As Boolean = IsReservedTreeNodeName(node.Name)

      Me.PortInfos.Add(newInputPort, info)
      Me.PortInfos.Add(newOutputPort, info)

      newOutputPort.SetIsPrimary(isUniquePort)

      If (TypeOf node Is ScalarTreeNode) Then
        ' Scalar fields get scaling and a units format from the SI or US format. The project test
        ' is the same one used in AddCommonBlockPorts.
        Me.ApplyUnitConversionForPorts(DirectCast(node, ScalarTreeNode), newInputPort, newOutputPort, If(Project Is Nothing OrElse Project.Properties Is Nothing OrElse Project.MeasurementSystem = MeasurementSystem.Metric, nv.SiFormat, nv.UsFormat))
      ElseIf (TypeOf node Is EnumTreeNode) AndAlso (Project IsNot Nothing AndAlso Not Project.ChangingDevicePlatform) Then
        newOutputPort.Format = New EnumFormat("DE", DrfEnumerationManager.Instance.GetEnumeration(DirectCast(node, EnumTreeNode).Enumeration).Key)
      End If

      Me.InputPorts.Add(newInputPort)
      newInputPort.Visible = (canBeVisible AndAlso Not isReserved AndAlso Not nv.Input)

      Me.OutputPorts.Add(newOutputPort)
      newOutputPort.Visible = (canBeVisible AndAlso Not isReserved AndAlso nv.Input)

      Return newInputPort.Visible
    End Function

    ''' <summary>
    ''' Unlike NV ports, each port exists only if the CP enables it, and visibility ignores
    ''' direction. The result is True only for a visible input port, so output-only CPs never
    ''' advance portRank.
    ''' </summary>
    Private Function AddCommonCpPortFromNode(ByVal node As TreeNodeBase, ByVal cp As ShortStackLonMarkProfileConfigurationProperty, ByVal isUniquePort As Boolean, ByVal canBeVisible As Boolean, ByVal fieldIndex As Integer) As Boolean
      Dim info As PortInfo = New CpPortInfo(cp, node, fieldIndex)

      Dim newInputPort As InputPort = If(cp.InputPorts, New InputPort(Me, If(isUniquePort, "Input", info.DisplayName), PortType.Numeric, False, System.Math.Min(15, Me.InputPorts.Count + 1)), Nothing)
      Dim newOutputPort As OutputPort = If(cp.OutputPorts, New OutputPort(Me, If(isUniquePort, "Output", info.DisplayName), PortType.Numeric), Nothing)
      Dim isReserved As Boolean = IsReservedTreeNodeName(node.Name)

      If newInputPort IsNot Nothing Then
        Me.PortInfos.Add(newInputPort, info)
      End If

      If newOutputPort IsNot Nothing Then
        Me.PortInfos.Add(newOutputPort, info)
        newOutputPort.SetIsPrimary(isUniquePort)
      End If

      If (TypeOf node Is ScalarTreeNode) Then
        ' Either port may be Nothing here. ApplyUnitConversionForPorts checks each one separately.
        Me.ApplyUnitConversionForPorts(DirectCast(node, ScalarTreeNode), newInputPort, newOutputPort, cp.Format)
      ElseIf (TypeOf node Is EnumTreeNode) AndAlso newOutputPort IsNot Nothing AndAlso (Project IsNot Nothing AndAlso Not Project.ChangingDevicePlatform) Then
        newOutputPort.Format = New EnumFormat("DE", DrfEnumerationManager.Instance.GetEnumeration(DirectCast(node, EnumTreeNode).Enumeration).Key)
      End If

      If newInputPort IsNot Nothing Then
        Me.InputPorts.Add(newInputPort)
        newInputPort.Visible = (canBeVisible AndAlso Not isReserved)
      End If

      If newOutputPort IsNot Nothing Then
        Me.OutputPorts.Add(newOutputPort)
        newOutputPort.Visible = (canBeVisible AndAlso Not isReserved)
      End If

      Return (newInputPort IsNot Nothing AndAlso newInputPort.Visible)
    End Function

    Private Function IsReservedTreeNodeName(ByVal nodeName As String) As Boolean
      ' The match is case-sensitive and substring-based. "reserved2" matches, but "Reserved" does
      ' not.
      Return (nodeName.Contains("reserved") OrElse nodeName.Contains("rervd") OrElse nodeName.Contains("rsrvd"))
    End Function

    ''' <summary>
    ''' Chooses the conversion for the field, sets port scaling, then picks an output format. The
    ''' format step is skipped for missing output ports, missing projects and platform changes.
    ''' </summary>
    Private Sub ApplyUnitConversionForPorts(ByVal node As ScalarTreeNode, ByVal inPort As InputPort, ByVal outPort As OutputPort, ByVal format As TypeFormatInfo)
      Dim fci As FormatConversionInfo = Nothing
      ' A node with no full name uses the whole-format conversion. Otherwise a per-field entry is
      ' looked up by the lowercased full name, and if none exists no scaling is set.
      If String.IsNullOrEmpty(node.FullName) Then
        fci = format.ConversionInfo
      ElseIf format.ConversionInfo.Fields.ContainsKey(node.FullName.ToLower()) Then
        fci = format.ConversionInfo.Fields(node.FullName.ToLower())
      End If

      If (fci IsNot Nothing) Then
        ' The input pair is the inverse of the output one. With Multiplier 2 and Offset 10, output
        ' maps 5 to 20, and input maps 20 back to 20×0.5 − 5 = 5.
        If (inPort IsNot Nothing) Then inPort.Configuration.UnitConversion = New PortScalingConversionInfo(1 / fci.Multiplier, -(fci.Offset / fci.Multiplier))
        If (outPort IsNot Nothing) Then outPort.Configuration.UnitConversion = New PortScalingConversionInfo(fci.Multiplier, fci.Offset)
      End If

      Dim units As String
      Dim languageIndex As Integer
      Dim languageScope As FileScope

      ' Unit text and language data come from the conversion info only when it carries a positive
      ' language index. Otherwise the node's own unit data is used.
      If fci IsNot Nothing AndAlso fci.LanguageIndex > 0 Then
        units = fci.Units
        languageIndex = fci.LanguageIndex
        languageScope = fci.LanguageScope
      Else
        units = node.NodeInfo.Units
        languageIndex = node.NodeInfo.LangUnitIndex
        languageScope = CType(node.NodeInfo.LangUnitScope, FileScope)
      End If

      Dim foundUnit As Unit = LonUnitMappingManager.GetUnit(languageIndex, languageScope, format.ProgramId)
      ' Because AndAlso short-circuits, ApplySpecialFormatForPorts runs, and may set a format,
      ' only when the earlier conditions hold. When it returns True, the general formats below are
      ' not applied.
      If (outPort IsNot Nothing) AndAlso (Project IsNot Nothing AndAlso Not Project.ChangingDevicePlatform AndAlso Not ApplySpecialFormatForPorts(node, outPort, format)) Then
        ' Priority: a mapped engineering unit, then a Boolean format for a 1-bit bit field, then a
        ' DRF format for a non-structure type with units, then plain unit text for structure
        ' fields. With none of these, the format is left unchanged.
        If (foundUnit IsNot Nothing) Then
          outPort.Format = New EngineeringUnitsFormat(foundUnit)
        ElseIf (TypeOf node Is BitFieldTreeNode AndAlso DirectCast(node, BitFieldTreeNode).BitSize = 1) Then
          outPort.Format = New BooleanFormat()
        ElseIf Not String.IsNullOrEmpty(units) AndAlso Not node.RootNode.IsStructure Then
          ' The output gets its own clone of the type format, and AutoSelect is turned off on the
          ' new DRF format.
          outPort.Format = New DrfFormat(format.Clone())
          DirectCast(outPort.Format, DrfFormat).AutoSelect = False
        ElseIf Not String.IsNullOrEmpty(units) Then
          outPort.Format = New ConstantTextFormat(units)
        End If
      End If
    End Sub

    Private Function ApplySpecialFormatForPorts(ByVal node As ScalarTreeNode, ByVal outPort As OutputPort, ByVal format As TypeFormatInfo) As Boolean
      If (format Is Nothing) Then
        Return False
      End If

      Dim specialFormat As Boolean = True
      ' The lowercased format name is matched with a VB Like pattern, so any name starting
      ' "snvt_temp" and containing "diff" gets a delta temperature unit. The unit is chosen from
      ' the conversion's measurement system.
      If (format.FormatName.ToLower Like "snvt_temp*diff*") Then
        If (format.ConversionInfo.MeasurementSystem = Braretix.Network.Data.MeasurementSystem.US) Then
          outPort.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesFahrenheit))
        Else
          outPort.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesCelsius))
        End If
      ElseIf format.TypeName.ToLower = "snvt_switch" AndAlso node.Name.ToLower = "state" Then
        ' Only the "state" field of the switch type gets this standard enumeration. Other fields
        ' fall through to the general formats.
        outPort.Format = New EnumFormat("DE", DrfEnumerationManager.Instance.GetEnumeration(FileScope.Standard, ProgramIdInfo.Empty, 41).Key)
      Else
        specialFormat = False
      End If
      Return specialFormat
    End Function

    Public Overrides Function Clone() As Shape
      ' The copy starts with the default constructor's ports before the shape properties are
      ' copied onto it.
      Dim result As New ShortStackGenericLonMarkObject
      Me.CopyShapeProperties(result)
      Return result
    End Function

#End Region

#Region "INetworkVariablePoint implementation"
    Public Function IsInputInFieldPorts(ByVal port As IInputPort) As Boolean
      ' Any port created by this block is in PortInfos, whether visible or not.
      Return Me.PortInfos.ContainsKey(port)
    End Function

    Public Function IsOutputInFieldPorts(ByVal port As IOutputPort) As Boolean
      Return Me.PortInfos.ContainsKey(port)
    End Function

    ''' <summary>
    ''' Returns output ports as the points. For each physically connected input, it takes the output
    ''' port with the same name, or "Output" for the unique "Input" port. Connected output ports not
    ''' already listed are then added.
    ''' </summary>
    Private Function GetAllPoints() As System.Collections.Generic.List(Of Braretix.Gpl.Model.Shapes.Blocks.IPort) Implements Braretix.Gpl.Model.Shapes.Blocks.ShortStack.INetworkVariablePoint.GetAllPoints
      Dim result As New List(Of IPort)

      For Each port As InputPort In Me.InputPorts
        If port.IsConnectedPhysically AndAlso IsInputInFieldPorts(port) Then
          If String.Equals(port.Name, "input", StringComparison.InvariantCultureIgnoreCase) Then
            result.Add(Me.OutputPorts.Item("Output"))
          Else
            result.Add(Me.OutputPorts.Item(port.Name))
          End If
        End If
      Next

      ' Some output ports can be hidden in the toolbox
      For Each outPort As OutputPort In Me.OutputPorts
        If Not result.Contains(outPort) AndAlso outPort.IsConnectedPhysically AndAlso IsOutputInFieldPorts(outPort) Then
          result.Add(outPort)
        End If
      Next

      Return result
    End Function

    ''' <summary>
    ''' Returns the resource name alone for a whole-variable port. Otherwise it returns the resource
    ''' name, "_" and the field path: resource "R" with field "a.b" gives "R_a.b". With no project,
    ''' or a port not in the map, it returns an empty string.
    ''' </summary>
    Private Function GetPointName(ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort) As String Implements Braretix.Gpl.Model.Shapes.Blocks.ShortStack.INetworkVariablePoint.GetPointName
      Dim info As PortInfo = Nothing
      If Me.Project IsNot Nothing AndAlso Me.PortInfos.TryGetValue(port, info) Then
        ' Don't use GetResource - Resources have not yet been instantiated.
        Dim resource As ShortStackGenericLonMarkObjectResource = DirectCast(Me.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackGenericLonMarkObjectResource), 0), ShortStackGenericLonMarkObjectResource)
        If String.IsNullOrEmpty(info.Field.FullName) Then
          Return resource.Name
        Else
          Return [String].Concat(resource.Name, "_", info.Field.FullName)
        End If
      End If
      Return String.Empty
    End Function

    Private Function GetFieldName(ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort) As String Implements Braretix.Gpl.Model.Shapes.Blocks.ShortStack.INetworkVariablePoint.GetFieldName
      Dim info As PortInfo = Nothing
      If Me.PortInfos.TryGetValue(port, info) Then
        Return info.Field.FullName
      End If
      Return String.Empty
    End Function

    Private Function GetPointType(ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort) As Braretix.Network.Data.Lon.TypeFormatInfo Implements Braretix.Gpl.Model.Shapes.Blocks.ShortStack.INetworkVariablePoint.GetPointType
      ' Reads the Type of whatever GetNetworkVariable resolves for the port.
      Return DirectCast(GetNetworkVariable(port), Braretix.Network.Data.Lon.INetworkVariable).Type
    End Function

    ''' <summary>
    ''' Resolves the NV through an inactive resource on first use and caches it on the shared
    ''' NvPortInfo. Later calls reuse the cached value. CP ports, unknown ports and blocks with no
    ''' project return Nothing.
    ''' </summary>
    Private Function GetNetworkVariable(ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort) As Braretix.Network.Data.Lon.INetworkVariable Implements Braretix.Gpl.Model.Shapes.Blocks.ShortStack.INetworkVariablePoint.GetNetworkVariable
      Dim info As PortInfo = Nothing
      If Me.Project IsNot Nothing AndAlso Me.PortInfos.TryGetValue(port, info) Then
        Dim resource As ShortStackGenericLonMarkObjectResource = DirectCast(Me.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackGenericLonMarkObjectResource), 0), ShortStackGenericLonMarkObjectResource)
        If TypeOf info Is NvPortInfo Then
          Dim nvInfo As NvPortInfo = DirectCast(info, NvPortInfo)
          If nvInfo.NetworkVariable Is Nothing Then
            nvInfo.NetworkVariable = resource.GetNetworkVariable(nvInfo.GetNetworkVariableQueryPath())
          End If
          Return nvInfo.NetworkVariable
        End If
      End If
      Return Nothing
    End Function
#End Region

#Region " Methods "
    Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
      ' Ports are rebuilt only for user-level changes to the profile id, not while deserializing.
      ' The name is then taken from a matching block or from ProgrammaticName.
      If Not Me.Deserializing AndAlso prop Is Me.LonMarkObjectProperty AndAlso Not Me.m_InternalChange Then
        Me.CreatePorts(CInt(newValue))
        If Me.Project IsNot Nothing Then Me.SetNameFromGroup()
      End If
      MyBase.OnPropertyChanged(prop, oldValue, newValue)
    End Sub

    Public Function GetPortInfo(ByVal port As IPort) As PortInfo
      Dim info As PortInfo = Nothing
      If Me.PortInfos.TryGetValue(port, info) Then
        Return info
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' A LonMarkObject value of 0 is replaced by the platform's default main type. Setting it may
    ''' already rebuild ports through OnPropertyChanged.
    ''' </summary>
    Friend Overrides Sub AssignResources()
      MyBase.AssignResources()
      ' When multiresources blocks are added through the code we have to manually assign the default shape's property if 
      ' that property is needed during ports creation.
      ' e.g. The Generic LonMark object needs to know if it is binded to a NVPresent MainType in order to create the good inputs.
      ' If it allready has been loaded from a file do not modifie the main type.
      If CInt(LonMarkObjectProperty.Value) = 0 Then
        Me.LonMarkObjectProperty.Value = Platforms.ShortStack.ShortStackPlatform.PlatformInformation.GenericLonMarkObjectMainTypeIndex
        ' Resetting to 0 lets a following deferred CreatePorts call rebuild for the new id.
        m_PortsCreatedById = 0
      End If
      If Me.m_NeedToCreatePorts Then
        Me.CreatePorts(CInt(Me.LonMarkObjectProperty.Value))
        Me.m_NeedToCreatePorts = False
      End If
    End Sub

    ''' <summary>
    ''' Gives every block of this type with the same LonMarkObjectName this block's Name. The Name
    ''' setter's equality check stops the cascade.
    ''' </summary>
    Protected Sub SetGroupName(ByVal newName As String)
      If Project IsNot Nothing Then
        Dim listLonMarkObjects = Project.GetShapesOfType(Me.GetType(), True)
        For Each current In listLonMarkObjects
          If [String].Equals(DirectCast(current, ShortStackGenericLonMarkObject).LonMarkObjectName, LonMarkObjectName) Then
            current.Name = Name
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Requires a project, which callers check first. It takes the Name of the first other block of
    ''' the same group, or ProgrammaticName when none exists.
    ''' </summary>
    Protected Sub SetNameFromGroup()
      Dim sameGroup As Shape = Nothing
      For Each current As Shape In Project.GetShapesOfType(Me.GetType(), True)
        If [String].Equals(DirectCast(current, ShortStackGenericLonMarkObject).LonMarkObjectName, LonMarkObjectName) AndAlso (Not ReferenceEquals(current, Me)) Then
          sameGroup = current
          Exit For
        End If
      Next
      Name = If(sameGroup IsNot Nothing, sameGroup.Name, ProgrammaticName)
    End Sub

    Public Function GetDefaultGroupName(ByVal id As Object) As String
      Dim genericName As String = Configuration.ResourceManager.GetResourceDisplayName(GetType(ShortStackGenericLonMarkObjectResource))
      Dim profileObject As ShortStackLonMarkProfileObject = ShortStackLonMarkProfileTemplateManager.GetLonMarkProfileObject(id)
      If profileObject Is Nothing Then
        Return genericName
      Else
        ' The separator appears only when DisplayName is non-empty. For example, "G" with an empty
        ' display name stays "G".
        Return String.Format("{0}{2}{1}", genericName, profileObject.DisplayName, If(String.IsNullOrEmpty(profileObject.DisplayName), "", " - "))
      End If
    End Function

    ''' <summary>
    ''' The getter reads the project's value, defaulting to Metric. The setter stores nothing and
    ''' only reconverts the ports.
    ''' </summary>
    Private Property MeasurementSystem() As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
      Get
        If Me.Project IsNot Nothing Then Return Me.Project.MeasurementSystem
        Return Braretix.Network.Data.MeasurementSystem.Metric
      End Get
      Set(ByVal value As MeasurementSystem)
        ' Update unit conversion quantities
        Me.UpdateMeasurementSystem(value)
      End Set
    End Property

    ''' <summary>
    ''' Inputs only switch their existing conversions. Scalar NV outputs rebuild their scaling and
    ''' format from the SI or US format. Other outputs switch their existing conversion.
    ''' </summary>
    Private Sub UpdateMeasurementSystem(ByVal value As MeasurementSystem)
      For Each inPort As InputPort In Me.InputPorts
        ' Update input conversions
        If (inPort.Configuration.UnitConversion IsNot Nothing) Then
          inPort.Configuration.UnitConversion.ChangeMeasurementSystem(value)
        End If
      Next

      For Each outPort As OutputPort In Me.OutputPorts
        Dim nvInfo As NvPortInfo = TryCast(Me.PortInfos(outPort), NvPortInfo)
        If nvInfo IsNot Nothing AndAlso TypeOf nvInfo.TreeNode Is ScalarTreeNode Then
          Me.ApplyUnitConversionForPorts(DirectCast(nvInfo.TreeNode, Braretix.Network.Data.Lon.Drf.ScalarTreeNode), Nothing, outPort, If(value = Braretix.Network.Data.MeasurementSystem.Metric, nvInfo.ProfileNetworkVariable.SiFormat, nvInfo.ProfileNetworkVariable.UsFormat))
        ElseIf outPort.Configuration.UnitConversion IsNot Nothing Then
          ' Update output conversions
          outPort.Configuration.UnitConversion.ChangeMeasurementSystem(value)
        End If
      Next
    End Sub

    Protected Overrides Sub OnPortFormatChanged(ByVal e As PortFormatChangedEventArgs)
      MyBase.OnPortFormatChanged(e)
      ' Keeps the snapshot from holding a format that was just changed on this port.
      If Me.m_CurrentState IsNot Nothing Then Me.m_CurrentState.RemovePortFormat(DirectCast(e.Port, IOutputPort))
    End Sub
#End Region

  End Class
End Namespace
