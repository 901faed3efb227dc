' Models a ShortStack hardware input block bound to a ShortStackHardwareInputResource through the
' limited-resource "Index" property. It exposes one hidden ClrPulse input and a primary Output,
' plus status outputs that start hidden. When UpdateContent runs, it makes ports program-only
' according to the resource's options and signal interpretation. The property-grid members Format,
' NetworkName and ManualNetworkName keep no state of their own: they read and write the bound
' resource, and with no resource they return Nothing, an empty string or False and ignore writes.
' ManualNetworkName decides, through IsNetworkNameReadOnly, whether NetworkName can be edited.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Composites
Imports Braretix.Gpl.Model.Ports
Imports Braretix.Gpl.Model.CustomEnumerations
Imports System.Drawing
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports System.Runtime.Serialization
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Attributes
Imports Braretix.Shared.ComponentModel


Namespace Shapes.Blocks.ShortStack
    <Serializable(), SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:HardwareInput"), ContextualHelp(543)> _
    Public Class ShortStackHardwareInput
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable
        Implements ILimitedResource
        Implements IResourceDrivenContent

        ''' <summary>
        ''' Falls back to the resource type's display name while the shape has no document or no
        ''' bound resource; otherwise the resource supplies its own default name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                If Me.Document Is Nothing OrElse Me.IndexProperty.Resource Is Nothing Then
                    Return ResourceManager.GetResourceDisplayName(GetType(ShortStackHardwareInputResource))
                Else
                    Return DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource).GetDefaultNameToDisplay()
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("HardwareInput")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Input
            End Get
        End Property

#Region "ILimitedResource Members"

        ''' <summary>
        ''' Fetches the property that CreateProperties registered as "Index"; Index and every
        ''' resource-backed property below go through it.
        ''' </summary>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return Properties("Index")
            End Get
        End Property

        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return IndexProperty.Value
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(ShortStackHardwareInputResource)
            End Get
        End Property

#End Region

#Region "IResourceManageable"

        ''' <summary>
        ''' Not serialized. Its initializer sets it to True again in each constructor, and only the
        ''' ISelfResourceManageable property reads or writes it.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

        Private Property ISelfResourceManageable_ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_ResourceManagementEnabled = Value
            End Set
        End Property

#End Region

        <Browsable(False)> _
        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IResourceDrivenContent.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

#Region "Constructors"
        ''' <summary>
        ''' The ports are created before any accessor is used, because each accessor looks up its
        ''' port by name. Override, OutOfService and Fault get boolean formats, and Reliability gets
        ''' the standard reliability enumeration format.
        ''' </summary>
        Public Sub New()
            CreatePorts()

            Me.Width = 120

            OutOutput.SetIsPrimary(True) 'Primary

            OverrideOutput.Format = New BooleanFormat()
            OutOfServiceOutput.Format = New BooleanFormat()
            FaultOutput.Format = New BooleanFormat()
            ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")

        End Sub

        ''' <summary>
        ''' The deserialization path only recreates the named ports; it sets no formats and no Width
        ''' here.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Unlike in the floating output block, AutoAssign is left at whatever
        ''' LimitedResourceProperty sets.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackHardwareInputResource)))
        End Sub

        ''' <summary>
        ''' The port names are the keys the accessor properties look up, so they must match exactly.
        ''' Apart from the primary Output, every port starts hidden: the ClrPulse input and the
        ''' Number, Override, OutOfService, Fault and Reliability outputs.
        ''' </summary>
        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "ClrPulse", PortType.Numeric))
            ClrPulse.Visible = False

            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Override", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))

            OutOutput.SetIsPrimary(True) 'Primary

            NumberOutput.Visible = False
            OverrideOutput.Visible = False
            OutOfServiceOutput.Visible = False
            FaultOutput.Visible = False
            ReliabilityOutput.Visible = False
        End Sub

        ''' <summary>
        ''' The new instance gets its ports and default formats from the parameterless constructor
        ''' before CopyShapeProperties is applied to it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim Shape As New ShortStackHardwareInput
            CopyShapeProperties(Shape)
            Return Shape
        End Function

        ''' <summary>
        ''' With a bound resource, this shows the description attached to its SignalInterpretation
        ''' enum member; otherwise it falls back to the base text.
        ''' </summary>
        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                Dim hardwareInput As ShortStackHardwareInputResource = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource)
                If hardwareInput IsNot Nothing Then
                    Return EnumTools.GetEnumMemberDescription(GetType(InputSignalInterpretation), hardwareInput.SignalInterpretation.Value)
                End If
                Return MyBase.ExtraInformation
            End Get
        End Property
#End Region

#Region "-- NetworkName --"
        ''' <summary>
        ''' Found by name through the ShouldSerialize/Reset pattern of the property grid, so the
        ''' value counts as changed whenever it differs from the resource's OutputVariableName. With
        ''' no resource it counts as unchanged, so the grid offers no reset.
        ''' </summary>
        Private Function ShouldSerializeNetworkName() As Boolean
            Return Me.IndexProperty.Resource IsNot Nothing AndAlso Me.NetworkName <> DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource).OutputVariableName
        End Function

        ''' <summary>
        ''' Sets the network name back to the resource's OutputVariableName through SetNvName, the
        ''' same call the NetworkName setter uses, so ShouldSerializeNetworkName then reports no
        ''' change.
        ''' </summary>
        Private Sub ResetNetworkName()
            Dim resource As ShortStackHardwareInputResource = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource)
            resource.SetNvName(resource.OutputVariableName)
        End Sub
#End Region

#Region "IResourceDrivenContent"

        Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
        End Sub

        ''' <summary>
        ''' A Nothing resource leaves the ports unchanged, and any type other than
        ''' ShortStackHardwareInputResource makes the DirectCast throw. Override is program-only
        ''' unless bit 2 of Options is set. With Pulse interpretation, ClrPulse is not program-only
        ''' while Fault and Reliability are; with any other interpretation it is the other way
        ''' round.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            If resource Is Nothing Then Return
            Dim AinResource As ShortStackHardwareInputResource = DirectCast(resource, ShortStackHardwareInputResource)

            Me.OverrideOutput.SetProgramOnly(Not (AinResource.Options.Bits(2).Value))

            Me.ClrPulse.SetProgramOnly(Not (AinResource.SignalInterpretation.Value = InputSignalInterpretation.Pulse))
            Me.FaultOutput.SetProgramOnly(AinResource.SignalInterpretation.Value = InputSignalInterpretation.Pulse)
            Me.ReliabilityOutput.SetProgramOnly(AinResource.SignalInterpretation.Value = InputSignalInterpretation.Pulse)
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Returns False and drops writes when no resource is bound, and a write is saved on the
        ''' resource's ManualNetworkName at once. RefreshProperties.All makes the grid re-read the
        ''' other properties, which NetworkName needs because its read-only state comes from this
        ''' value.
        ''' </summary>
        <DCDescription("Whether the current object name visible on the network interface can be set to a different value than the object name in the code.")> _
        <DCCategory("General_CategoryAttribute_Design")> _
        <RefreshProperties(RefreshProperties.All)> _
        <DefaultValue(GetType(Boolean), "False")> _
        Public Property ManualNetworkName() As Boolean
            Get
                Dim resource As ShortStackHardwareInputResource = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource)
                If resource Is Nothing Then
                    Return False
                Else
                    Return resource.ManualNetworkName.Value
                End If
            End Get
            Set(ByVal value As Boolean)
                Dim resource As ShortStackHardwareInputResource = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource)
                If resource IsNot Nothing Then
                    resource.ManualNetworkName.Value = value
                    resource.ManualNetworkName.Save()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Overridden only to add RefreshProperties.All, so the grid re-reads every property after
        ''' a rename; get and set defer to the base.
        ''' </summary>
        <RefreshProperties(RefreshProperties.All)> _
        Public Overrides Property Name As String
            Get
                Return MyBase.Name
            End Get
            Set(value As String)
                MyBase.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Returns an empty string with no resource, and writes go through the resource's SetNvName
        ''' or are dropped without one. DynamicReadOnlyAttribute names IsNetworkNameReadOnly as a
        ''' string, so that method and the string must be renamed together.
        ''' </summary>
        <DCDescription("The name of the network variable showing the status of the object on the network interface.")> _
        <DynamicReadOnlyAttribute("IsNetworkNameReadOnly")> _
        <DCCategory("General_CategoryAttribute_Design")> _
        Public Property NetworkName() As String
            Get
                Dim resource As ShortStackHardwareInputResource = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource)
                If resource Is Nothing Then
                    Return String.Empty
                Else
                    Return resource.NetworkName.Value
                End If
            End Get
            Set(ByVal value As String)
                Dim resource As ShortStackHardwareInputResource = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource)
                If resource IsNot Nothing Then
                    resource.SetNvName(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Read-only when no resource is bound, and otherwise whenever the resource's
        ''' ManualNetworkName is False.
        ''' </summary>
        Protected Function IsNetworkNameReadOnly() As Boolean
            If Me.IndexProperty.Resource Is Nothing Then
                Return True
            End If
            Return Not (DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource).ManualNetworkName.Value)
        End Function


        ''' <summary>
        ''' Gets or sets the format from which to convert the back the network variable's value to SI units.
        ''' </summary>
        <DCDescription("The format to use to convert to and from the SI value of the network variable.")> _
        <DCCategory("General_CategoryAttribute_Design")> _
        <TypeConverter(GetType(NetworkVariableFormatTypeConverter))> _
        <MergableProperty(False)> _
        Public Property Format() As Braretix.Network.Data.Lon.TypeFormatInfo
            Get
                ' Returns Nothing with no resource, and the setter hands the value to the resource
                ' or is ignored without one. MergableProperty(False) keeps the grid from showing
                ' this property when several objects are selected.
                Dim resource As ShortStackHardwareInputResource = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource)
                If resource Is Nothing Then
                    Return Nothing
                Else
                    Return resource.Format
                End If
            End Get
            Set(ByVal Value As Braretix.Network.Data.Lon.TypeFormatInfo)
                Dim resource As ShortStackHardwareInputResource = DirectCast(Me.IndexProperty.Resource, ShortStackHardwareInputResource)
                If resource IsNot Nothing Then
                    resource.Format = Value
                End If
            End Set
        End Property

#End Region

        <Browsable(False)> _
        Public ReadOnly Property ClrPulse() As InputPort
            Get
                Return Me.InputPorts("ClrPulse")
            End Get
        End Property

        ''' <summary>
        ''' The accessor is named OutOutput, but it looks up the port named "Output".
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property OutOutput() As OutputPort
            Get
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

#End Region

    End Class
End Namespace
