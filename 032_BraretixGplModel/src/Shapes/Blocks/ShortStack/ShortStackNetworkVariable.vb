' Defines the designer blocks that stand for ShortStack network variables: an abstract base, an
' input block and an output block, plus an enumerated constant block. Each variable block reads
' everything from the resource held by its "Index" property. When UpdateContent runs, it snapshots
' the block state, clears the ports and builds one input/output pair per field node of the
' resource's type. It then adds block-specific extra ports and restores the snapshot. The pairs
' are recorded in two port-to-position maps, and the field-port queries, the INetworkVariablePoint
' members and the input block's default-value wiring all rely on those maps to tell field ports
' from extra ports.
Imports System
Imports System.Drawing
Imports Braretix.Network.Data.Lon
Imports System.Collections.Generic
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports System.ComponentModel
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data
Imports Braretix.Shared.ComponentModel
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.CustomEnumerations.Lon

Namespace Shapes.Blocks.ShortStack

  ''' <summary>
  ''' Base for the input and output variable blocks. The subclasses supply IndexProperty and
  ''' ResourceType, and they call ResetAllPorts followed by AddCommonBlockPorts when their resource
  ''' changes.
  ''' </summary>
  <Serializable()>
  <SinglePlatformRequirement("ShortStack")>
  Public MustInherit Class ShortStackNetworkVariable
    Inherits CollapsibleBlock
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements INetworkVariablePoint

#Region "Private members"

    ''' <summary>
    ''' Backing flag for ISelfResourceManageable. It is not serialized, so it starts as True on any
    ''' new instance.
    ''' </summary>
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Maps each field input port to its zero-based position in node order. Extra ports such as
    ''' Trigger or FanInNumber are never added, which is how field ports are told apart. It is not
    ''' serialized and is filled only by AddCommonPortFromNode.
    ''' </summary>
    <NonSerialized()>
    Private m_InputPortsIndexMap As Dictionary(Of IPort, Integer) = New Dictionary(Of IPort, Integer)

    ''' <summary>
    ''' Output counterpart of the input map. Its positions match the input map, because both are
    ''' added in the same call.
    ''' </summary>
    <NonSerialized()>
    Private m_OutputPortsIndexMap As Dictionary(Of IPort, Integer) = New Dictionary(Of IPort, Integer)

#End Region

#Region "public properties"

    ''' <summary>
    ''' Every resource read in this class goes through this property's Resource, cast to
    ''' ShortStackNetworkVariableResource; a resource of another type makes those casts throw.
    ''' </summary>
    Public MustOverride ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty

    <Browsable(False)>
    Public MustOverride ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType

    ''' <summary>
    ''' Declared Private, so it is reachable only through an ISelfResourceManageable reference.
    ''' </summary>
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(ByVal value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        ' Index is only a view of the Index property's value; it keeps no state of its own.
        Return IndexProperty.Value
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    Public Overrides ReadOnly Property ExtraInformation() As String
      Get
        ' Yields the type name of the variable's type for display, and an empty string when either
        ' the resource or its type is missing.
        If IndexProperty.Resource IsNot Nothing Then
          Dim nvResource As ShortStackNetworkVariableResource = CType(IndexProperty.Resource, ShortStackNetworkVariableResource)
          If nvResource.Type IsNot Nothing Then
            Return nvResource.Type.TypeName
          End If
        End If
        Return String.Empty
      End Get
    End Property

    ''' <summary>
    ''' Overridden only to add RefreshProperties.All, so a rename makes the property grid re-read
    ''' the other properties, such as NetworkName.
    ''' </summary>
    <RefreshProperties(RefreshProperties.All)>
    Public Overrides Property Name As String
      Get
        Return MyBase.Name
      End Get
      Set(ByVal value As String)
        MyBase.Name = value
      End Set
    End Property

    <DCDescription("Whether the current object name visible on the network interface can be set to a different value than the object name in the code.")>
    <DCCategory("General_CategoryAttribute_Design")>
    <RefreshProperties(RefreshProperties.All)>
    <DefaultValue(GetType(Boolean), "False")>
    Public Property ManualNetworkName() As Boolean
      Get
        ' Without a resource the getter reports False and the setter does nothing.
        Dim nvResource As ShortStackNetworkVariableResource = CType(IndexProperty.Resource, ShortStackNetworkVariableResource)
        If nvResource Is Nothing Then Return False
        Return nvResource.ManualNetworkName.Value
      End Get
      Set(ByVal value As Boolean)
        Dim nvResource As ShortStackNetworkVariableResource = CType(IndexProperty.Resource, ShortStackNetworkVariableResource)
        If nvResource IsNot Nothing Then
          ' The new value is saved straight after assignment, in the same setter.
          nvResource.ManualNetworkName.Value = value
          nvResource.ManualNetworkName.Save()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Whether this is editable is decided by IsNetworkNameReadOnly, named in DynamicReadOnly: it
    ''' is editable only while ManualNetworkName is True and a resource exists.
    ''' </summary>
    <DCDescription("Whether the current object network name can be set to somehing other than the object name.")>
    <DynamicReadOnly("IsNetworkNameReadOnly")>
    <DCCategory("General_CategoryAttribute_Design")>
    <MergableProperty(False)>
    Public Property NetworkName() As String
      Get
        Dim nvResource As ShortStackNetworkVariableResource = CType(IndexProperty.Resource, ShortStackNetworkVariableResource)
        If nvResource Is Nothing Then Return String.Empty
        Return nvResource.NetworkName.Value
      End Get
      Set(ByVal value As String)
        Dim nvResource As ShortStackNetworkVariableResource = CType(IndexProperty.Resource, ShortStackNetworkVariableResource)
        If nvResource IsNot Nothing Then
          ' Goes through SetNvName instead of assigning NetworkName.Value directly.
          nvResource.SetNvName(value)
        End If
      End Set
    End Property

    <DCDescription("The format to use to convert to and from the SI value of the network variable.")>
    <DCCategory("General_CategoryAttribute_Design")>
    <TypeConverter(GetType(NetworkVariableFormatTypeConverter))>
    <MergableProperty(False)>
    Public Property Format As TypeFormatInfo
      Get
        ' Returns Nothing without a resource; ApplyUnitConversionForPorts and
        ' ApplySpecialFormatForPorts later read this same resource Format to scale and format
        ' ports.
        Dim nvResource As ShortStackNetworkVariableResource = CType(IndexProperty.Resource, ShortStackNetworkVariableResource)
        If nvResource Is Nothing Then Return Nothing
        Return nvResource.Format
      End Get
      Set(ByVal value As TypeFormatInfo)
        Dim nvResource As ShortStackNetworkVariableResource = CType(IndexProperty.Resource, ShortStackNetworkVariableResource)
        If nvResource IsNot Nothing Then
          nvResource.Format = value
        End If
      End Set
    End Property

#End Region

#Region "constructor"

    Public Sub New()
      MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "public methods"

    ''' <summary>
    ''' Returns the field position of an input port, or -1 for any port not built from a type node,
    ''' such as Trigger.
    ''' </summary>
    Public Function GetInputPortFieldIndex(ByVal port As IInputPort) As Integer
      Dim index As Integer = -1
      If m_InputPortsIndexMap.TryGetValue(port, index) Then
        Return index
      End If
      Return -1
    End Function

    ''' <summary>
    ''' Output-side twin of GetInputPortFieldIndex, also returning -1 for extra ports.
    ''' </summary>
    Public Function GetOutputPortFieldIndex(ByVal port As IOutputPort) As Integer
      Dim index As Integer = -1
      If m_OutputPortsIndexMap.TryGetValue(port, index) Then
        Return index
      End If
      Return -1
    End Function

    Public Function IsInputInFieldPorts(ByVal port As IInputPort) As Boolean
      Return m_InputPortsIndexMap.ContainsKey(port)
    End Function

    Public Function IsOutputInFieldPorts(ByVal port As IOutputPort) As Boolean
      Return m_OutputPortsIndexMap.ContainsKey(port)
    End Function

#End Region

#Region "rebuild ports"

    ''' <summary>
    ''' Clears the port collections and both maps together, so positions restart at zero and no map
    ''' entry outlives its port.
    ''' </summary>
    Protected Sub ResetAllPorts()
      OutputPorts.Clear()
      InputPorts.Clear()
      m_InputPortsIndexMap.Clear()
      m_OutputPortsIndexMap.Clear()
    End Sub

    ''' <summary>
    ''' Builds the field ports from the type tree. A missing resource or type adds nothing, and a
    ''' type not found in the DRF leaves nodeList empty, so no field ports are built. Visible ports
    ''' are capped at ten, and hidden reserved nodes do not count toward the cap. For example, with
    ''' 12 nodes where node 3 is reserved, nodes 1, 2 and 4 to 11 are shown and nodes 3 and 12 are
    ''' hidden.
    ''' </summary>
    Protected Sub AddCommonBlockPorts(resource As ConfigurableResource)
      Dim nvResource As ShortStackNetworkVariableResource = CType(resource, ShortStackNetworkVariableResource)
      If nvResource IsNot Nothing AndAlso nvResource.Type IsNot Nothing Then
        Dim nodeList As List(Of Drf.TreeNodeBase) = New List(Of TreeNodeBase)()
        If nvResource.Type.ExistsInDrf() Then
          ShortStackNetworkVariableResource.FillTreeNodeList(nodeList, nvResource.Type.TypeRootNode)
        End If

        'We limit the number of ports to be visible on block to be less than or equal to 10.
        Dim visiblePortsCount As Integer
        For Each node In nodeList
          ' A single-node type (nodeList.Count = 1) makes a unique pair named Input and Output
          ' instead of using the node's full name.
          If AddCommonPortFromNode(node, nvResource, nodeList.Count = 1, visiblePortsCount < 10) Then visiblePortsCount += 1
        Next
      End If
    End Sub

    ''' <summary>
    ''' Creates one input and one output for a node, sets their scaling or format, registers them in
    ''' the maps and collections, and returns whether they ended up visible.
    ''' </summary>
    Private Function AddCommonPortFromNode(node As TreeNodeBase, resource As ShortStackNetworkVariableResource, isUniquePort As Boolean, canBeVisible As Boolean) As Boolean
      Dim isReservedNode As Boolean = IsReservedTreeNodeName(node.Name)
      ' Field inputs get ordinal InputPorts.Count + 1, one after the ports already present, so
      ' they are numbered 1, 2, 3 in node order.
      Dim inputPort As InputPort = New InputPort(Me, IIf(isUniquePort, "Input", node.FullName), PortType.Numeric, False, InputPorts.Count + 1)
      Dim outputPort As OutputPort = New OutputPort(Me, IIf(isUniquePort, "Output", node.FullName), PortType.Numeric)
      ' Only the output of a unique single-node pair is marked primary.
      outputPort.SetIsPrimary(isUniquePort)

      If TypeOf (node) Is ScalarTreeNode Then
        ApplyUnitConversionForPorts(CType(node, ScalarTreeNode), inputPort, outputPort, resource, isUniquePort)
      ElseIf TypeOf (node) Is EnumTreeNode AndAlso Project IsNot Nothing AndAlso Not Project.ChangingDevicePlatform Then
        outputPort.Format = New EnumFormat("DE", DrfEnumerationManager.Instance.GetEnumeration(CType(node, EnumTreeNode).Enumeration).Key)
      End If

      ' The value stored is the map count before the add, which gives positions 0, 1, 2 matching
      ' the order the nodes were processed.
      m_InputPortsIndexMap.Add(inputPort, m_InputPortsIndexMap.Count)
      InputPorts.Add(inputPort)
      ' Input and output always share the same visibility, so GetAllPoints can pair them by name.
      inputPort.Visible = canBeVisible AndAlso Not isReservedNode
      m_OutputPortsIndexMap.Add(outputPort, m_OutputPortsIndexMap.Count)
      OutputPorts.Add(outputPort)
      outputPort.Visible = canBeVisible AndAlso Not isReservedNode
      Return inputPort.Visible
    End Function

    ''' <summary>
    ''' Matches three spellings as case-sensitive substrings; for example "reserved2" is matched and
    ''' "Reserved2" is not.
    ''' </summary>
    Private Function IsReservedTreeNodeName(name As String) As Boolean
      If name.Contains("reserved") OrElse name.Contains("rervd") OrElse name.Contains("rsrvd") = True Then
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Sets the port scaling from the format's conversion info, then picks an output display
    ''' format.
    ''' </summary>
    Private Sub ApplyUnitConversionForPorts(node As ScalarTreeNode, inputPort As InputPort, outputPort As OutputPort, resource As ShortStackNetworkVariableResource, isUniquePort As Boolean)
      Dim conversionInfo As FormatConversionInfo = Nothing
      ' A unique pair uses the whole type's conversion. A field looks up its lower-cased full name
      ' in the Fields table, and a field with no entry gets no scaling.
      If isUniquePort Then
        conversionInfo = resource.Format.ConversionInfo
      Else
        If resource.Format.ConversionInfo.Fields.ContainsKey(node.FullName.ToLower()) Then
          conversionInfo = resource.Format.ConversionInfo.Fields(node.FullName.ToLower())
        End If
      End If

      If conversionInfo IsNot Nothing Then
        ' The input pair is the inverse of the output pair under value*multiplier+offset. With
        ' multiplier 0.1 and offset -40, a raw 500 outputs 10, and the input factors 10 and 400
        ' turn 10 back into 500.
        inputPort.Configuration.UnitConversion = New PortScalingConversionInfo(1.0 / conversionInfo.Multiplier, -(conversionInfo.Offset / conversionInfo.Multiplier))
        outputPort.Configuration.UnitConversion = New PortScalingConversionInfo(conversionInfo.Multiplier, conversionInfo.Offset)
      End If

      Dim units As String
      Dim languageindex As Integer
      Dim languageScope As DRF.FileScope
      ' Units come from the conversion info only when it exists and has a LanguageIndex above
      ' zero; otherwise the node's own unit text, index and scope are used.
      If conversionInfo IsNot Nothing AndAlso conversionInfo.LanguageIndex > 0 Then
        units = conversionInfo.Units
        languageindex = conversionInfo.LanguageIndex
        languageScope = conversionInfo.LanguageScope
      Else
        units = node.NodeInfo.Units
        languageindex = node.NodeInfo.LangUnitIndex
        languageScope = node.NodeInfo.LangUnitScope
      End If
      ' Looks up a unit from the language index, scope and program id; the result may be Nothing,
      ' which the chain below handles.
      Dim unit As Unit = LonUnitMappingManager.GetUnit(languageindex, languageScope, resource.Format.ProgramId)

      ' Nothing is formatted without a project or while the platform is changing. Otherwise the
      ' order is: special cases first, then a mapped unit, then a one-bit bit field as Boolean,
      ' then the unit text. A non-structure root gets a DRF format with AutoSelect off, and a
      ' structure field gets constant text. With no unit text the format stays as it is.
      If Project IsNot Nothing AndAlso Not Project.ChangingDevicePlatform AndAlso Not ApplySpecialFormatForPorts(node, inputPort, outputPort, resource, isUniquePort) Then
        If unit IsNot Nothing Then
          outputPort.Format = New EngineeringUnitsFormat(unit)
        ElseIf TypeOf (node) Is BitFieldTreeNode AndAlso CType(node, BitFieldTreeNode).BitSize = 1 Then
          outputPort.Format = New BooleanFormat()
        Else
          If Not String.IsNullOrEmpty(units) AndAlso Not node.RootNode.IsStructure Then
            outputPort.Format = New DrfFormat(resource.Format.Clone())
            CType(outputPort.Format, DrfFormat).AutoSelect = False
          ElseIf Not String.IsNullOrEmpty(units) Then
            outputPort.Format = New ConstantTextFormat(units)
          End If
        End If
      End If

    End Sub


    ''' <summary>
    ''' Handles two named types ahead of the generic chain and returns True only when it set a
    ''' format, which stops ApplyUnitConversionForPorts from overwriting it.
    ''' </summary>
    Private Function ApplySpecialFormatForPorts(node As ScalarTreeNode, inputPort As InputPort, outputPort As OutputPort, resource As ShortStackNetworkVariableResource, isUniquePort As Boolean) As Boolean
      If resource.Format Is Nothing Then Return False
      Dim specialFormatApplied As Boolean = True
      ' Like with a lower-cased name: for instance "SNVT_temp_diff_p" becomes "snvt_temp_diff_p"
      ' and matches. US measurement gives Fahrenheit, and any other system gives Kelvin.
      If resource.Format.FormatName.ToLower Like "snvt_temp*diff*" Then
        If resource.Format.ConversionInfo.MeasurementSystem = MeasurementSystem.US Then
          outputPort.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
        Else
          outputPort.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesKelvin))
        End If
      ElseIf resource.Format.TypeName.ToLower() = "snvt_switch" AndAlso node.Name.ToLower() = "state" Then
        outputPort.Format = New EnumFormat("DE", DrfEnumerationManager.Instance.GetEnumeration(0, ProgramIdInfo.Empty, 41).Key)
      Else
        specialFormatApplied = False
      End If
      Return specialFormatApplied
    End Function

#End Region

#Region "INetworkVariablePoint"

    ''' <summary>
    ''' Target of the DynamicReadOnly attribute on NetworkName. It stays read-only without a
    ''' resource or while ManualNetworkName is False.
    ''' </summary>
    Protected Function IsNetworkNameReadOnly() As Boolean
      If IndexProperty.Resource Is Nothing Then Return True
      Return Not CType(IndexProperty.Resource, ShortStackNetworkVariableResource).ManualNetworkName.Value
    End Function

    ''' <summary>
    ''' Returns the output port of every physically connected field pair once. A connected field
    ''' input is reported through its same-named output ("Input" maps to "Output"). The second loop
    ''' adds connected field outputs not already listed, so a field wired on both sides appears
    ''' once, and extra ports never appear.
    ''' </summary>
    Private Function INetworkVariablePoint_GetAllPoints() As System.Collections.Generic.List(Of IPort) Implements INetworkVariablePoint.GetAllPoints
      Dim pointList As List(Of IPort) = New List(Of IPort)
      For Each inputPort As InputPort In CType(InputPorts, IEnumerable(Of IPort))
        If inputPort.IsConnectedPhysically() AndAlso IsInputInFieldPorts(inputPort) Then
          If String.Equals(inputPort.Name, "input", StringComparison.InvariantCultureIgnoreCase) Then
            pointList.Add(OutputPorts("Output"))
          Else
            ' Relies on AddCommonPortFromNode naming a field's input and output alike with the
            ' node's full name.
            pointList.Add(OutputPorts(inputPort.Name))
          End If
        End If
      Next
      For Each outputPort As OutputPort In CType(OutputPorts, IEnumerable(Of IPort))
        If Not pointList.Contains(outputPort) AndAlso outputPort.IsConnectedPhysically() AndAlso IsOutputInFieldPorts(outputPort) Then
          pointList.Add(outputPort)
        End If
      Next

      Return pointList
    End Function

    ''' <summary>
    ''' A unique pair is named after the resource alone; a field adds an underscore and its display
    ''' name, so resource nvoTemp with field value gives nvoTemp_value.
    ''' </summary>
    Private Function INetworkVariablePoint_GetPointName(port As IPort) As String Implements INetworkVariablePoint.GetPointName
      If String.Equals(port.DisplayName, "Output") Or String.Equals(port.DisplayName, "Input") Then
        Return IndexProperty.Resource.Name
      Else
        Return IndexProperty.Resource.Name + "_" + port.DisplayName
      End If
    End Function

    ''' <summary>
    ''' Unique pairs have no field name. For fields the check uses the display name while the
    ''' returned value is the port's Name.
    ''' </summary>
    Private Function INetworkVariablePoint_GetFieldName(port As IPort) As String Implements INetworkVariablePoint.GetFieldName
      If String.Equals(port.DisplayName, "Output") Or String.Equals(port.DisplayName, "Input") Then
        Return String.Empty
      End If

      Return port.Name
    End Function

    ''' <summary>
    ''' Every port, field or not, reports the same resource type.
    ''' </summary>
    Private Function INetworkVariablePoint_GetPointType(port As IPort) As TypeFormatInfo Implements INetworkVariablePoint.GetPointType
      Return CType(IndexProperty.Resource, ShortStackNetworkVariableResource).Type
    End Function

    ''' <summary>
    ''' Field ports map to the first network variable of the resource; extra ports such as Trigger
    ''' or ComFailure get Nothing.
    ''' </summary>
    Private Function INetworkVariablePoint_GetNetworkVariable(port As IPort) As INetworkVariable Implements INetworkVariablePoint.GetNetworkVariable
      Dim nv As INetworkVariable = Nothing
      If (TypeOf port Is IInputPort AndAlso IsInputInFieldPorts(CType(port, IInputPort))) OrElse (TypeOf port Is IOutputPort AndAlso IsOutputInFieldPorts(CType(port, IOutputPort))) Then
        nv = CType(IndexProperty.Resource, ShortStackNetworkVariableResource).GetNetworkVariables()(0)
      End If
      Return nv
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Output variable block: field ports plus a hidden Trigger input and hidden Number and TypeIndex
  ''' outputs.
  ''' </summary>
  <Serializable()>
  <SinglePlatformRequirement("ShortStack")>
  <ContextualHelp(808)>
  Public Class ShortStackNetworkVariableOutput
    Inherits ShortStackNetworkVariable
    Implements IResourceDrivenContent

#Region "private members"

    ''' <summary>
    ''' Set only while UpdateContent runs; OnPortFormatChanged uses it to know that a rebuild is in
    ''' progress.
    ''' </summary>
    <NonSerialized()>
    Private m_CurrentState As BlockState

#End Region

#Region "public properties"

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' Uses the resource's default display name when the block sits in a document with a
        ' resource, and otherwise the generic display name of the resource type.
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return CType(IndexProperty.Resource, ShortStackNetworkVariableOutputResource).GetDefaultNameToDisplay()
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(ShortStackNetworkVariableOutputResource))
        End If
      End Get
    End Property

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.NetworkVariableOutput
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("NetworkVariableOutput")
    End Function

    <Browsable(False)>
    Public Overrides ReadOnly Property IndexProperty() As LimitedResourceProperty
      Get
        ' Finds the property added under "Index" in CreateProperties.
        Return CType(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    <Browsable(False)>
    Public Overrides ReadOnly Property ResourceType() As Type
      Get
        Return GetType(ShortStackNetworkVariableOutputResource)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TriggerInput() As InputPort
      Get
        ' Trigger, Number and TypeIndex exist only after UpdateContent has added them.
        Return InputPorts("Trigger")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput() As OutputPort
      Get
        Return OutputPorts("Number")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TypeIndex() As OutputPort
      Get
        Return OutputPorts("TypeIndex")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        ' Always True; ports are rebuilt from the resource by UpdateContent.
        Return True
      End Get
    End Property

#End Region

#Region "constructor"

    Public Sub New()
      MyBase.New()
      Me.Width = 168
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "public methods"

    Protected Overrides Sub CreateProperties()
      ' Registers the "Index" property that IndexProperty looks up by name, tied to output
      ' resources.
      Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackNetworkVariableOutputResource)))
    End Sub

    Public Overrides Function Clone() As Shape
      Dim c As New ShortStackNetworkVariableOutput
      ' Returns a new block with this block's shape properties copied onto it.
      CopyShapeProperties(c)
      Return c
    End Function

    ''' <summary>
    ''' Intentionally empty: this block holds nothing that needs to be released when its resource
    ''' goes away.
    ''' </summary>
    Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

    End Sub

    ''' <summary>
    ''' Order matters here. The snapshot is taken before ports are cleared so that Restore can
    ''' reapply the earlier settings, and the extra ports come after the field ports so the field
    ''' positions start at zero.
    ''' </summary>
    Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      m_CurrentState = New BlockState(Me)
      ResetAllPorts()
      AddCommonBlockPorts(resource)

      ' Trigger's ordinal follows the field inputs, one past their count.
      InputPorts.Add(New InputPort(Me, "Trigger", PortType.Numeric, False, InputPorts.Count + 1))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "TypeIndex", PortType.Numeric))
      TriggerInput.Visible = False


      ' Hides every output, including the field outputs AddCommonPortFromNode made visible, before
      ' the snapshot is restored.
      For Each port As IPort In OutputPorts
        CType(port, OutputPort).Visible = False
      Next

      m_CurrentState.Restore(Me)
      m_CurrentState = Nothing
    End Sub

    ''' <summary>
    ''' Acts only during a rebuild: each port whose format changes is passed to RemovePortFormat on
    ''' the snapshot before Restore runs.
    ''' </summary>
    Protected Overrides Sub OnPortFormatChanged(ByVal e As PortFormatChangedEventArgs)
      MyBase.OnPortFormatChanged(e)
      If m_CurrentState IsNot Nothing Then
        m_CurrentState.RemovePortFormat(e.Port)
      End If
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Input variable block: field ports plus a FanInNumber input and six status outputs, with
  ''' default-value links that depend on FanInNumber.
  ''' </summary>
  <Serializable()>
  <SinglePlatformRequirement("ShortStack")>
  <ContextualHelp(805)>
  Public Class ShortStackNetworkVariableInput
    Inherits ShortStackNetworkVariable
    Implements IResourceDrivenContent
    Implements INetworkVariablePointWithDefaultValue

#Region "private members"

    ''' <summary>
    ''' Non-null only inside UpdateContent, which clears it in its Finally block.
    ''' </summary>
    <NonSerialized()>
    Private m_CurrentState As BlockState

#End Region

#Region "pulbic properties"

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' Same naming rule as the output block, using input resources.
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return CType(IndexProperty.Resource, ShortStackNetworkVariableInputResource).GetDefaultNameToDisplay()
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(ShortStackNetworkVariableInputResource))
        End If
      End Get
    End Property

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.NetworkVariableInput
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("NetworkVariableInput")
    End Function

    <Browsable(False)>
    Public Overrides ReadOnly Property IndexProperty() As LimitedResourceProperty
      Get
        Return CType(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    <Browsable(False)>
    Public Overrides ReadOnly Property ResourceType() As Type
      Get
        Return GetType(ShortStackNetworkVariableInputResource)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FanInNumber() As InputPort
      Get
        ' FanInNumber and the status outputs exist only after UpdateContent has run.
        Return InputPorts("FanInNumber")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput() As OutputPort
      Get
        Return OutputPorts("Number")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TypeIndex() As OutputPort
      Get
        Return OutputPorts("TypeIndex")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FanInCount() As OutputPort
      Get
        Return OutputPorts("FanInCount")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ComFailure() As OutputPort
      Get
        Return OutputPorts("ComFailure")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property Update() As OutputPort
      Get
        Return OutputPorts("Update")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SubnetNodeId() As OutputPort
      Get
        Return OutputPorts("SubnetNodeId")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        ' Always True; ports come from UpdateContent.
        Return True
      End Get
    End Property

#End Region

#Region "constructor"

    Public Sub New()
      MyBase.New()
      Me.Width = 168
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "public methods"

    Protected Overrides Sub CreateProperties()
      ' Registers "Index" for input resources; IndexProperty finds it by that name.
      Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackNetworkVariableInputResource)))
    End Sub

    Public Overrides Function Clone() As Shape
      Dim c As New ShortStackNetworkVariableInput()
      CopyShapeProperties(c)
      Return c
    End Function

    ''' <summary>
    ''' Empty: nothing is released on detachment.
    ''' </summary>
    Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
    End Sub

    ''' <summary>
    ''' Same snapshot, rebuild and restore sequence as the output block. The Try/Finally means
    ''' Restore runs and m_CurrentState is cleared even when building the ports throws.
    ''' </summary>
    Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      m_CurrentState = New BlockState(Me)
      Try
        ResetAllPorts()
        AddCommonBlockPorts(resource)

        ' FanInNumber gets the fixed ordinal 1000 instead of following the field inputs.
        InputPorts.Add(New InputPort(Me, "FanInNumber", PortType.Numeric, False, 1000))
        OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "TypeIndex", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "FanInCount", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "ComFailure", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "SubnetNodeId", PortType.Numeric))

        ' FanInNumber is marked DependencyOnly, and it gets a fresh default value that the loop
        ' below links to.
        CType(FanInNumber.Configuration, InputPortConfiguration).DependencyOnly = True
        FanInNumber.DefaultValue = New DefaultValueInfo()
        ' Each field output gets FanInNumber as an input dependency and is listed among its
        ' conditional linked ports; IsOutputInFieldPorts excludes the status outputs.
        For Each port As IOutputPort In CType(OutputPorts, IEnumerable(Of IPort))
          If IsOutputInFieldPorts(port) Then
            port.Configuration.InputDependencies.Add(FanInNumber)
            FanInNumber.DefaultValue.ConditionalLinkedPorts.Add(port)
          End If
        Next
        ' The default value is 0, and ComFailure and SubnetNodeId are the only status outputs also
        ' linked to FanInNumber; Number, TypeIndex, FanInCount and Update are not.
        FanInNumber.DefaultValue.Value = 0
        FanInNumber.DefaultValue.ConditionalLinkedPorts.Add(ComFailure)
        FanInNumber.DefaultValue.ConditionalLinkedPorts.Add(SubnetNodeId)
        ComFailure.Configuration.InputDependencies.Add(FanInNumber)
        SubnetNodeId.Configuration.InputDependencies.Add(FanInNumber)

        ' Hides every input, including field inputs and FanInNumber.
        For Each port As IPort In InputPorts
          CType(port, InputPort).Visible = False
        Next

        ' Only the status outputs are hidden here; the field outputs keep the visibility from
        ' AddCommonPortFromNode, unlike in the output block.
        FanInCount.Visible = False
        NumberOutput.Visible = False
        TypeIndex.Visible = False
        [Update].Visible = False
        ComFailure.Visible = False
        SubnetNodeId.Visible = False
      Finally
        m_CurrentState.Restore(Me)
        m_CurrentState = Nothing
      End Try
    End Sub

    Protected Overrides Sub OnPortFormatChanged(ByVal e As PortFormatChangedEventArgs)
      MyBase.OnPortFormatChanged(e)
      If m_CurrentState IsNot Nothing Then
        m_CurrentState.RemovePortFormat(e.Port)
      End If
    End Sub

    ''' <summary>
    ''' Reads the default value for one port from the resource's DefaultOutput tree.
    ''' </summary>
    Public Function GetPointDefaultValue(port As IPort) As String Implements INetworkVariablePointWithDefaultValue.GetPointDefaultValue
      Dim value As String = String.Empty
      Dim resource As ShortStackNetworkVariableInputResource = CType(IndexProperty.Resource, ShortStackNetworkVariableInputResource)
      Dim node As TreeNodeBase
      ' For a structure, the port name (the field's full name) is used as a path into the value
      ' tree. For a scalar the port is Input or Output, so the whole value node is used.
      If resource.DefaultOutput.ValueNode.IsStructure Then
        node = resource.DefaultOutput.ValueNode.GetNodeFromPath(port.Name)
      Else
        node = resource.DefaultOutput.ValueNode
      End If

      ' An enumeration node gives its numeric value and any other node gives the Value of its
      ' ObjectProperty, each converted to a String.
      If TypeOf (node) Is EnumTreeNode Then
        value = CType(node, EnumTreeNode).NumericValue
      Else
        value = CType(node, Braretix.Shared.Properties.ObjectProperty).Value
      End If

      Return value
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Enumerated constant block whose resource is a ShortStackEnumValueResource and whose output
  ''' format is exposed through IEnumeratedConstant.
  ''' </summary>
  <Serializable()>
  <SinglePlatformRequirement("ShortStack")>
  <ContextualHelp(816)>
  Public Class ShortStackEnumValue
    Inherits ShortStackValueObject
    Implements IEnumeratedConstant

#Region "Public properties"

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' Same display-name rule as the variable blocks, using enum value resources.
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return CType(IndexProperty.Resource, ShortStackEnumValueResource).GetDefaultNameToDisplay()
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(ShortStackEnumValueResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("VariableEnum")
    End Function

    <Browsable(False)>
    Public Overrides ReadOnly Property ResourceType() As Type
      Get
        Return GetType(ShortStackEnumValueResource)
      End Get
    End Property

    ''' <summary>
    ''' Private, so it is reached only through IEnumeratedConstant; reading and writing both go to
    ''' OutOutput's format.
    ''' </summary>
    Private Property Format() As PortFormat Implements IEnumeratedConstant.Format
      Get
        Return Me.OutOutput.Format
      End Get
      Set(value As PortFormat)
        OutOutput.Format = value
      End Set
    End Property

#End Region

#Region "constructor"

    Public Sub New()
      MyBase.New()
      ' Narrower than the variable blocks, which use a width of 168.
      Me.Width = 120
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "Public methods"

    Protected Overrides Sub CreateProperties()
      ' Adds "Index" for enum value resources before the base class registers its own properties.
      Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackEnumValueResource)))
      MyBase.CreateProperties()
    End Sub

    Public Overrides Function Clone() As Shape
      ' Returns a new instance carrying this block's shape properties.
      Dim c As New ShortStackEnumValue()
      CopyShapeProperties(c)
      Return c
    End Function
#End Region

  End Class

End Namespace
