' Puts a ShortStack hardware output on the diagram as a block and ties it to a
' ShortStackHardwareOutputResource through the "Index" LimitedResourceProperty. Most designer
' properties, such as the network variable names, the manual-naming flag and the extra text under
' the block, are not stored on the block: each access reads or writes the resource that
' IndexProperty currently points at, and falls back to a neutral value when none is assigned.
' Every constructor builds the port set through CreatePorts, and only the public constructor
' assigns port formats. UpdateContent then marks ports as program-only according to the resource's
' signal type and the device platform.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.ComponentModel
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks.ShortStack

      ''' <summary>
      ''' Serializable together with the protected (SerializationInfo, StreamingContext)
      ''' constructor, so a deserialized block rebuilds its ports instead of storing them.
      ''' </summary>
      <Serializable(), SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:HardwareOutput"), ContextualHelp(548)>
      Public Class ShortStackHardwareOutput
            Inherits CollapsibleBlock
            Implements ISelfResourceManageable
            Implements ILimitedResource
            Implements IResourceDrivenContent

            ' If not = 0, tells the resource management code to ignore the property value change if the value
            ' is in fact from the previous resource index (typically used when undoing a block deletion)

            <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

            ' Almost the same as base functionement, but if no resource was selected, displays the resource type name

            Public Overrides ReadOnly Property ProgrammaticName() As String
                  Get
                        ' Both the document and an assigned resource are needed before the
                        ' resource's own display name is used; otherwise, for example on a block
                        ' with no resource selected, the generic display name of the resource type
                        ' is shown.
                        If Me.Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                              Return DirectCast(IndexProperty.Resource, ShortStackHardwareOutputResource).GetDefaultNameToDisplay()
                        Else
                              Return ResourceManager.GetResourceDisplayName(GetType(ShortStackHardwareOutputResource))
                        End If
                  End Get
            End Property

            Protected Overrides Function InternalGetImage() As System.Drawing.Image
                  Return Shape.GetBlockImage("HardwareOutput")
            End Function

            Public Overrides ReadOnly Property Category() As BlockCategory
                  Get
                        Return BlockCategory.Output
                  End Get
            End Property

            ''' <summary>
            ''' The index property, necessary to link the shape and the resource
            ''' </summary>
            <DCCategory("Configuration")>
            Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
                  Get
                        ' The "Index" entry is added in CreateProperties, so this cast relies on
                        ' CreateProperties having run; Index and every resource-backed property
                        ' below go through this accessor.
                        Return CType(Me.Properties("Index"), LimitedResourceProperty)
                  End Get
            End Property

            ''' <summary>
            ''' The associated resource
            ''' </summary>
            <DCCategory("Configuration")>
            Public Property Index() As Int32 Implements ILimitedResource.Index
                  Get
                        ' Stores the resource number as the property's Value; writing it changes
                        ' which resource all the name and flag properties below read from.
                        Return CType(Me.IndexProperty.Value, Int32)
                  End Get
                  Set(ByVal Value As Int32)
                        Me.IndexProperty.Value = Value
                  End Set
            End Property

            ' Returns the type of resource handled by this shape

            <Browsable(False)>
            Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
                  Get
                        Return GetType(ShortStackHardwareOutputResource)
                  End Get
            End Property

            ''' <summary>
            ''' When true, the resource management (number max validation...) should be aplied
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
                  Get
                        Return Me.m_ResourceManagementEnabled
                  End Get
                  Set(ByVal value As Boolean)
                        Me.m_ResourceManagementEnabled = value
                  End Set
            End Property

            ''' <summary>
            ''' Indicates if the resource creation is linked to the block creation (default value).
            ''' </summary>
            ''' <remarks></remarks>
            <Browsable(False)>
            Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
                  Get
                        Return False
                  End Get
            End Property

            ''' <summary>
            ''' Returns the extra information to display in the block
            ''' </summary>
            Public Overrides ReadOnly Property ExtraInformation As String
                  Get
                        Dim res As ShortStackHardwareOutputResource

                        ' DirectCast of Nothing yields Nothing, so a block without a resource
                        ' falls through to the base text instead of failing.
                        res = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)

                        If res IsNot Nothing Then
                              ' Shows the description of the resource's OutputSignalType member,
                              ' taken through EnumTools, rather than the raw enum value.
                              Return EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), res.SignalType.Value)
                        End If

                        Return MyBase.ExtraInformation
                  End Get
            End Property

            ''' <summary>
            ''' Overridden only to add RefreshProperties.All, which makes the property grid re-query
            ''' every property after a rename, so dependent values such as the network names are
            ''' redisplayed.
            ''' </summary>
            <RefreshProperties(RefreshProperties.All)>
            Public Overrides Property Name() As String
                  Get
                        Return MyBase.Name
                  End Get
                  Set(ByVal value As String)
                        MyBase.Name = value
                  End Set
            End Property

            ''' <summary>
            ''' Whether the current object name visible on the network interface can be set by the user
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            <RefreshProperties(RefreshProperties.All), DefaultValue(GetType(Boolean), "False"),
                DCCategory("General_CategoryAttribute_Design"),
                DCDescription("Whether the current object name visible on the network interface can be set to a different value than the object name in the code.")>
            Public Property ManualNetworkName As Boolean
                  Get
                        ' With no resource assigned the flag reads as False, which matches the
                        ' DefaultValue attribute above.
                        Dim res As ShortStackHardwareOutputResource = CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)

                        If res Is Nothing Then
                              Return False
                        End If

                        Return res.ManualNetworkName.Value
                  End Get
                  Set(ByVal value As Boolean)
                        Dim res As ShortStackHardwareOutputResource = CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)

                        If res IsNot Nothing Then
                              ' The value is saved on the resource right away; with no resource
                              ' the assignment is silently dropped.
                              res.ManualNetworkName.Value = value
                              res.ManualNetworkName.Save()
                        End If
                  End Set
            End Property

            ''' <summary>
            ''' The name of the network variable to be controlled.
            ''' </summary>
            <DynamicReadOnly("IsNetworkNameReadOnly"), DCCategory("General_CategoryAttribute_Design"),
                DCDescription("The name of the network variable allowing to control the object from the network interface.")>
            Public Property ControlNetworkName As String
                  Get
                        ' An unassigned block reports an empty name rather than Nothing, so string
                        ' comparisons on it stay valid.
                        Dim res As ShortStackHardwareOutputResource = CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)

                        If res Is Nothing Then
                              Return String.Empty
                        End If

                        Return res.ControlNetworkName.Value
                  End Get
                  Set(ByVal value As String)
                        Dim res As ShortStackHardwareOutputResource = CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)

                        If res IsNot Nothing Then
                              ' The name is set through SetControllingNvName instead of writing
                              ' ControlNetworkName.Value directly, and nothing happens when no
                              ' resource is assigned.
                              res.SetControllingNvName(value)
                        End If
                  End Set
            End Property

            ''' <summary>
            ''' The name of the network variable to display status.
            ''' </summary>
            <DynamicReadOnly("IsNetworkNameReadOnly"), DCCategory("General_CategoryAttribute_Design"),
                DCDescription("The name of the network variable showing the status of the object on the network interface.")>
            Public Property StatusNetworkName As String
                  Get
                        Dim res As ShortStackHardwareOutputResource = CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)

                        If res Is Nothing Then
                              Return String.Empty
                        End If

                        Return res.StatusNetworkName.Value
                  End Get
                  Set(ByVal value As String)
                        ' Same pattern as ControlNetworkName, but routed through SetStatusNvName.
                        Dim res As ShortStackHardwareOutputResource = CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)

                        If res IsNot Nothing Then
                              res.SetStatusNvName(value)
                        End If
                  End Set
            End Property

            ''' <summary>
            ''' Main input
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property InputInput() As InputPort
                  Get
                        Return CType(MyBase.InputPorts("Input"), InputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Priority output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property PriorityOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Priority"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' OnFor input
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property OnForInput() As InputPort
                  Get
                        Return CType(MyBase.InputPorts("OnFor"), InputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Out value output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property OutOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Output"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Time left output.
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property TimeLeftOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("TimeLeft"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Number output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property NumberOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Number"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Out of service output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property OutOfServiceOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("OutOfService"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Override switch output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property OverrideSwitch() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("OverrideSwitch"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Override potentiometer output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property OverridePotentiometer() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("OverridePotentiometer"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Effective output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property EffectiveOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("EffectiveOutput"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Reliability output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property ReliabilityOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Reliability"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' CreatePorts must run before the Format assignments below, because every port
            ''' accessor looks its port up by name and would find nothing otherwise.
            ''' </summary>
            Public Sub New()
                  MyBase.New()

                  Me.CreatePorts()

                  MyBase.Width = 120

                  ' Priority, reliability and override-switch outputs use named enumeration
                  ' formats, the time-left output uses seconds and the potentiometer output uses
                  ' volts. Output and Number keep whatever default format their ports have.
                  PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")
                  TimeLeftOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Seconds))
                  OutOfServiceOutput.Format = New BooleanFormat
                  ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
                  OverrideSwitch.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.OverrideSwitch")
                  OverridePotentiometer.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Volts))
            End Sub

            ''' <summary>
            ''' The deserialization path only recreates the ports; unlike the public constructor it
            ''' assigns no port formats. Since m_ResourceManagementEnabled is NonSerialized, its
            ''' initializer also sets it back to True here.
            ''' </summary>
            Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
                  MyBase.New(info, context)

                  Me.CreatePorts()
            End Sub

            ''' <summary>
            ''' Registers only the "Index" property, bound to ShortStackHardwareOutputResource;
            ''' IndexProperty and everything that depends on it need this entry.
            ''' </summary>
            Protected Overrides Sub CreateProperties()
                  Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackHardwareOutputResource)))
            End Sub

            ''' <summary>
            ''' Port names here must match the strings used by the accessors above, such as "Output"
            ''' for OutOutput and "Input" for InputInput. A mismatch would make the accessor cast
            ''' Nothing and fail on first use.
            ''' </summary>
            Private Sub CreatePorts()
                  InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 3))
                  InputPorts.Add(New InputPort(Me, "OnFor", PortType.Numeric, False, 2))
                  OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "TimeLeft", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "OverrideSwitch", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "OverridePotentiometer", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "EffectiveOutput", PortType.Numeric))

                  ' Output is the primary port; of the outputs, only Output and TimeLeft stay
                  ' visible. OnFor is hidden even though UpdateContent may clear its program-only
                  ' flag.
                  OutOutput.SetIsPrimary(True)

                  OnForInput.Visible = False

                  PriorityOutput.Visible = False
                  NumberOutput.Visible = False
                  OutOfServiceOutput.Visible = False
                  ReliabilityOutput.Visible = False
                  OverrideSwitch.Visible = False
                  OverridePotentiometer.Visible = False
                  EffectiveOutput.Visible = False
            End Sub

            ''' <summary>
            ''' Building the copy with the public constructor gives it fresh ports and formats; the
            ''' base class then copies the shape properties, including Index, onto it.
            ''' </summary>
            Public Overrides Function Clone() As Shape
                  Dim copy As New ShortStackHardwareOutput()
                  MyBase.CopyShapeProperties(copy)
                  Return copy
            End Function

            ''' <summary>
            ''' Follows the ShouldSerialize naming convention of System.ComponentModel: the name
            ''' counts as changed only when it differs from the resource's InputVariableName. This
            ''' reads the resource directly, so it expects a resource to be assigned.
            ''' </summary>
            Private Function ShouldSerializeControlNetworkName() As Boolean
                  Return Me.ControlNetworkName <> CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource).InputVariableName
            End Function

            ''' <summary>
            ''' Reset convention counterpart: it restores the controlling name to InputVariableName
            ''' through the same setter the property uses.
            ''' </summary>
            Private Sub ResetControlNetworkName()
                  Dim res As ShortStackHardwareOutputResource = CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)
                  res.SetControllingNvName(res.InputVariableName)
            End Sub

            ''' <summary>
            ''' Same test as ShouldSerializeControlNetworkName, compared against OutputVariableName.
            ''' </summary>
            Private Function ShouldSerializeStatusNetworkName() As Boolean
                  Return Me.StatusNetworkName <> CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource).OutputVariableName
            End Function

            Private Sub ResetStatusNetworkName()
                  Dim res As ShortStackHardwareOutputResource = CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource)
                  res.SetStatusNvName(res.OutputVariableName)
            End Sub

            ''' <summary>
            ''' Checks for a physical connection, so this refers to a real wire into Input and not
            ''' to a default value.
            ''' </summary>
            Public Function IsInputConnected() As Boolean
                  Return Me.InputInput.IsConnectedPhysically()
            End Function

            ''' <summary>
            ''' When the OnFor lookup returns Nothing, only Input is checked. Otherwise both ports
            ''' are evaluated with a non-short-circuit Or, and either connection gives True.
            ''' </summary>
            Public Function IsInputOrOnForConnected() As Boolean
                  If Me.OnForInput Is Nothing Then
                        Return Me.InputInput.IsConnectedPhysically()
                  End If

                  Return Me.OnForInput.IsConnectedPhysically() Or Me.InputInput.IsConnectedPhysically()
            End Function

            ''' <summary>
            ''' Uses the same Nothing test on the OnFor lookup as IsInputOrOnForConnected.
            ''' </summary>
            Public Function IsOnForPortExist() As Boolean
                  If Me.OnForInput Is Nothing Then
                        Return False
                  End If
                  Return True
            End Function

#Region " IResourceDrivenContent "

            ''' <summary>
            ''' Detaching does nothing here: the index and name are kept as they are.
            ''' </summary>
            Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            End Sub

            ''' <summary>
            ''' A Nothing resource casts to Nothing and returns early; a resource of another type
            ''' makes CType throw.
            ''' </summary>
            Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
                  Dim res As ShortStackHardwareOutputResource = CType(resource, ShortStackHardwareOutputResource)

                  If res Is Nothing Then
                        Return
                  End If

                  ' The program-only flags are recomputed from scratch on every call, so a later
                  ' change of signal type or platform can turn a port back on. For example, a
                  ' Pulse signal on a platform without "HOA" clears the flag on OnFor and TimeLeft
                  ' but sets it on OverrideSwitch, OverridePotentiometer and EffectiveOutput.
                  ReliabilityOutput.SetProgramOnly(Not CType(res.DevicePlatform, ShortStackPlatform).SupportsExtendedIO())
                  OnForInput.SetProgramOnly(Not (res.SignalType.Value = OutputSignalType.Pulse))
                  TimeLeftOutput.SetProgramOnly(Not (res.SignalType.Value = OutputSignalType.Pulse))
                  ' All three hand-off-auto related ports share the platform's "HOA" requirement
                  ' check.
                  OverrideSwitch.SetProgramOnly(Not resource.DevicePlatform.SupportsRequirement("HOA"))
                  OverridePotentiometer.SetProgramOnly(Not resource.DevicePlatform.SupportsRequirement("HOA"))
                  EffectiveOutput.SetProgramOnly(Not resource.DevicePlatform.SupportsRequirement("HOA"))

            End Sub

            ''' <summary>
            ''' Named by the DynamicReadOnly attribute on ControlNetworkName and StatusNetworkName.
            ''' The names are read-only when no resource is assigned, and otherwise whenever
            ''' ManualNetworkName is False.
            ''' </summary>
            Protected Function IsNetworkNameReadOnly() As Boolean
                  If Me.IndexProperty.Resource Is Nothing Then
                        Return True
                  End If
                  Return Not CType(Me.IndexProperty.Resource, ShortStackHardwareOutputResource).ManualNetworkName.Value
            End Function

#End Region

      End Class
End Namespace
