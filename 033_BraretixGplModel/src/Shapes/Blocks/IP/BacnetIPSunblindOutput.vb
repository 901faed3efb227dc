' Defines a serializable diagram block for a BACnet/IP sunblind output that is bound to one
' indexed resource of type BacnetIPSunblindOutputResource. The parameterless constructor builds
' the fixed port set through CreatePorts and then gives the output ports their display formats.
' Every port is found by its string name, so the names in CreatePorts, the typed accessor
' properties and the constructor must stay identical. The Index property links the block to its
' resource. UpdateContent reads that resource's translation and rotation object settings to decide
' which trigger and SMI ports are program-only, and DeattachFromResource drops the link and resets
' the name.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data.Units
Imports Braretix.Shared

Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' The two requirement attributes tie the block to the "IP.Bacnet" platform and to the named
    ''' sunblind template. The class implements three resource interfaces, and this file provides
    ''' their members below.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirementAttribute("IP.Bacnet")>
    <SinglePlatformRequirementAttribute("Template:BacnetSunblindOutput")>
    <ContextualHelpAttribute(425)>
    Public Class BacnetIPSunblindOutput
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

        #Region "Member variables"
        ''' <summary>
        ''' Excluded from serialization. Because Visual Basic runs field initializers in every
        ''' constructor, including the deserialization one, a restored block also starts with
        ''' resource management enabled.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True
        #End Region

        #Region "Initializers"
        ''' <summary>
        ''' Ports must exist before their formats are assigned, so CreatePorts runs before any
        ''' lookup by name below.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.CreatePorts()
            Me.Width = 190

            ' Translation values and their feedback are shown as percentages, and rotation values
            ' are shown in angular degrees. The out-of-service and fault flags use boolean
            ' formats, while reliability and priority ports take shared enumeration formats that
            ' are looked up by key from GeneralEnumerationManager.
            DirectCast(Me.OutputPorts("Translation"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
            DirectCast(Me.OutputPorts("TranslationFeedback"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
            DirectCast(Me.OutputPorts("TranslationOutOfService"), OutputPort).Format = New BooleanFormat()
            DirectCast(Me.OutputPorts("TranslationFault"), OutputPort).Format = New BooleanFormat()
            DirectCast(Me.OutputPorts("TranslationReliability"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            DirectCast(Me.OutputPorts("TranslationPriority"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")

            DirectCast(Me.OutputPorts("Rotation"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesAngular)
            DirectCast(Me.OutputPorts("RotationFeedback"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesAngular)
            DirectCast(Me.OutputPorts("RotationOutOfService"), OutputPort).Format = New BooleanFormat()
            DirectCast(Me.OutputPorts("RotationFault"), OutputPort).Format = New BooleanFormat()
            DirectCast(Me.OutputPorts("RotationReliability"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            DirectCast(Me.OutputPorts("RotationPriority"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")

            ' The SMI reliability port uses a controller-specific enumeration key rather than the
            ' standard BACnet reliability one, and the runtime port is formatted in minutes.
            DirectCast(Me.OutputPorts("SmiFault"), OutputPort).Format = New BooleanFormat()
            DirectCast(Me.OutputPorts("SmiReliability"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.SmiReliability")
            DirectCast(Me.OutputPorts("Runtime"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.Minutes)
        End Sub

        ''' <summary>
        ''' Used during deserialization. It rebuilds the port collections through CreatePorts, but
        ''' it sets neither the width nor any output format, because those assignments happen only
        ''' in the parameterless constructor.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub
        #End Region

        #Region "Properties"
        ''' <summary>
        ''' The shape's programmatic name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Dim name As String

                ' Both conditions are needed: a block outside a document, or one with no resource
                ' assigned yet, falls back to the generic display name of the resource type.
                ' Otherwise the assigned resource supplies its own default name.
                If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    name = Me.IndexProperty.Resource.GetDefaultNameToDisplay()
                Else
                    name = ResourceManager.GetResourceDisplayName(GetType(BacnetIPSunblindOutputResource))
                End If

                Return name
            End Get
        End Property

        ''' <summary>
        ''' The shape's default image to display inside shape instances.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            ' Image lookup is by key, so the "SunblindOutput" image must exist among the block
            ' images.
            Return Shape.GetBlockImage("SunblindOutput")
        End Function

        ''' <summary>
        ''' The shape's category.
        ''' </summary>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Output
            End Get
        End Property

        #Region "Input Ports"
        ''' <summary>
        ''' Each accessor casts the entry registered under the same name in CreatePorts. Renaming a
        ''' port means changing both places as well as the format assignments in the constructor.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property FunctionInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("Function"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("Translation"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("Rotation"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PriorityInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("Priority"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("Trigger"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AlarmInhibitTranslationInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("AlarmInhibitTranslation"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AlarmInhibitRotationInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("AlarmInhibitRotation"), InputPort)
            End Get
        End Property
        #End Region

        #Region "Output ports"
        ''' <summary>
        ''' Translation output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property TranslationOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("Translation"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Rotation output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property RotationOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("Rotation"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Translation feedback output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property TranslationFeedbackOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("TranslationFeedback"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Rotation feedback output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property RotationFeedbackOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("RotationFeedback"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Runtime output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property RuntimeOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("Runtime"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("Number"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationOutOfServiceOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("TranslationOutOfService"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationPriorityOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("TranslationPriority"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationFaultOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("TranslationFault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationReliabilityOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("TranslationReliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationOutOfServiceOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("RotationOutOfService"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationPriorityOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("RotationPriority"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationFaultOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("RotationFault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationReliabilityOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("RotationReliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SmiFaultOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("SmiFault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SmiReliabilityOutput As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("SmiReliability"), OutputPort)
            End Get
        End Property
        #End Region
        #End Region

        #Region "Methods"
        ''' <inheritdoc />
        Protected Overrides Sub CreateProperties()
            ' Registers the "Index" property that IndexProperty and Index read back by that exact
            ' key. It is typed by the overridable ResourceType, so a subclass that changes
            ' ResourceType also changes which resource kind this property manages.
            MyBase.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
            Me.IndexProperty.AutoAssign = False
            Me.IndexProperty.AllowCustomBlockCopy = True
        End Sub

        ''' <summary>
        ''' Creates this shape's ports.
        ''' </summary>
        Protected Overridable Sub CreatePorts()
            'Initialize the input ports and output ports list
            Me.InputPorts.Add(New InputPort(Me, "Function", PortType.Input, False, 6))
            ' Every input port is created with the same flag value, and each gets its own trailing
            ' number.
            Me.InputPorts.Add(New InputPort(Me, "Translation", PortType.Input, False, 4))
            Me.InputPorts.Add(New InputPort(Me, "Rotation", PortType.Input, False, 3))
            Me.InputPorts.Add(New InputPort(Me, "Priority", PortType.Input, False, 5))
            Me.InputPorts.Add(New InputPort(Me, "Trigger", PortType.Input, False, 2))

            ' The four trigger ports come in one broadcast/trend-log pair for translation and one
            ' pair for rotation. UpdateContent later toggles their program-only state from the
            ' resource settings.
            Me.InputPorts.Add(New InputPort(Me, "TriggerTranslationBroadcast", PortType.Input, False, 7))
            Me.InputPorts.Add(New InputPort(Me, "TriggerTranslationTrendLog", PortType.Input, False, 8))
            Me.InputPorts.Add(New InputPort(Me, "TriggerRotationBroadcast", PortType.Input, False, 9))
            Me.InputPorts.Add(New InputPort(Me, "TriggerRotationTrendLog", PortType.Input, False, 10))

            Me.InputPorts.Add(New InputPort(Me, "AlarmInhibitTranslation", PortType.Input, False, 11))
            Me.InputPorts.Add(New InputPort(Me, "AlarmInhibitRotation", PortType.Input, False, 12))

            ' The output ports are registered in the same order their formats are set in the
            ' constructor. Number is the only output that receives no format there.
            Me.OutputPorts.Add(New OutputPort(Me, "Translation", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "TranslationFeedback", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "TranslationOutOfService", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "TranslationFault", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "TranslationReliability", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "TranslationPriority", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "Rotation", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "RotationFeedback", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "RotationOutOfService", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "RotationFault", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "RotationReliability", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "RotationPriority", PortType.Input))

            Me.OutputPorts.Add(New OutputPort(Me, "SmiFault", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "SmiReliability", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "Runtime", PortType.Input))
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Input))

            ' Function defaults to 7.0 and Trigger to 0.0. Translation and Rotation default to
            ' NaN, so no position is carried until an input is connected or set. Priority defaults
            ' to 16, the lowest of BACnet's 1 to 16 command priorities, and this matches the
            ' "Bacnet.Standard.Priority" format used on the priority outputs.
            Me.FunctionInput.DefaultValue = New DefaultValueInfo(7.0)
            Me.TranslationInput.DefaultValue = New DefaultValueInfo(Double.NaN)
            Me.RotationInput.DefaultValue = New DefaultValueInfo(Double.NaN)
            Me.PriorityInput.DefaultValue = New DefaultValueInfo(16.0)
            Me.TriggerInput.DefaultValue = New DefaultValueInfo(0.0)

            ' Priority and Trigger keep their default values but are hidden from the shape.
            Me.PriorityInput.Visible = False
            Me.TriggerInput.Visible = False

            ' The trigger ports start hidden and program-only. UpdateContent only changes their
            ' program-only state, so they stay hidden unless something else sets Visible.
            Me.TriggerTranslationBroadcastInput.Visible = False
            Me.TriggerTranslationBroadcastInput.SetProgramOnly(True)
            Me.TriggerTranslationTrendLogInput.Visible = False
            Me.TriggerTranslationTrendLogInput.SetProgramOnly(True)
            Me.TriggerRotationBroadcastInput.Visible = False
            Me.TriggerRotationBroadcastInput.SetProgramOnly(True)
            Me.TriggerRotationTrendLogInput.Visible = False
            Me.TriggerRotationTrendLogInput.SetProgramOnly(True)

            Me.AlarmInhibitRotationInput.Visible = False
            Me.AlarmInhibitTranslationInput.Visible = False

            ' All status outputs start hidden. The two SMI outputs are also program-only until
            ' UpdateContent finds an SMI output type on the resource.
            Me.NumberOutput.Visible = False
            Me.TranslationOutOfServiceOutput.Visible = False
            Me.TranslationFaultOutput.Visible = False
            Me.TranslationReliabilityOutput.Visible = False
            Me.TranslationPriorityOutput.Visible = False
            Me.RotationOutOfServiceOutput.Visible = False
            Me.RotationFaultOutput.Visible = False
            Me.RotationReliabilityOutput.Visible = False
            Me.RotationPriorityOutput.Visible = False
            Me.SmiFaultOutput.Visible = False
            Me.SmiFaultOutput.SetProgramOnly(True)
            Me.SmiReliabilityOutput.Visible = False
            Me.SmiReliabilityOutput.SetProgramOnly(True)
        End Sub

        ''' <summary>
        ''' The copy is built with the parameterless constructor, so it gets fresh ports, formats
        ''' and width before CopyShapeProperties transfers this block's state onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim shapeCopy As BacnetIPSunblindOutput = New BacnetIPSunblindOutput()
            CopyShapeProperties(shapeCopy)

            Return shapeCopy
        End Function

        ''' <summary>
        ''' The resource argument is not read; the block releases whatever IndexProperty currently
        ''' holds. The release comes before ResetName, so the name is reset after the resource link
        ''' has been dropped.
        ''' </summary>
        Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            Me.IndexProperty.ReleaseResource()

            Me.ResetName()
        End Sub
        #End Region

        #Region "ISelfResourceManageable methods and properties"
        ''' <summary>
        ''' Declared Private, so the flag is reachable only through the ISelfResourceManageable
        ''' interface. It simply reads and writes the non-serialized field above.
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property
        #End Region

        #Region "ILimitedResource methods and properties"
        ''' <summary>
        ''' Depends on CreateProperties having registered "Index". The cast yields the
        ''' LimitedResourceProperty that holds the resource link used by ProgrammaticName,
        ''' DeattachFromResource and Index.
        ''' </summary>
        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return DirectCast(MyBase.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <StoreInXml()>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                ' The stored value is converted with CInt, so a non-integer value in the property
                ' is converted or rejected by CInt rather than passed through. Marked StoreInXml
                ' so the index is persisted.
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' The single source for the resource type. CreateProperties and, through it, the Index
        ''' property use this value, while ProgrammaticName names BacnetIPSunblindOutputResource
        ''' directly.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType As System.Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetIPSunblindOutputResource)
            End Get
        End Property

        ''' <summary>
        ''' Always False: this block's ports are the fixed set built in CreatePorts, not created
        ''' dynamically.
        ''' </summary>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' These trigger accessors follow the same name-lookup rule as the port accessors above.
        ''' CreatePorts and UpdateContent both depend on them.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property TriggerTranslationBroadcastInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("TriggerTranslationBroadcast"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerTranslationTrendLogInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("TriggerTranslationTrendLog"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerRotationBroadcastInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("TriggerRotationBroadcast"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerRotationTrendLogInput As InputPort
            Get
                Return DirectCast(Me.InputPorts("TriggerRotationTrendLog"), InputPort)
            End Get
        End Property
        #End Region

        #Region "IResourceDrivenContent interface implementation"
        ''' <summary>
        ''' DirectCast throws if the resource is of another type. A Nothing argument passes through
        ''' the cast and is then skipped by the check, so no port state changes.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            Dim sunblindOutputResource As BacnetIPSunblindOutputResource = DirectCast(resource, BacnetIPSunblindOutputResource)
            If sunblindOutputResource IsNot Nothing Then
                ' Both the rotation and the translation object resources are fetched with the same
                ' flag, and their broadcast and trend-log settings drive the four trigger ports.
                Dim rotationOutputResource As BacnetIPSunblindOutputObjectResource = sunblindOutputResource.GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Rotation, True)
                Dim translationOutputResource As BacnetIPSunblindOutputObjectResource = sunblindOutputResource.GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Translation, True)

                ' Manage ports visibility according to specific resource setting
                Me.TriggerTranslationBroadcastInput.SetProgramOnly(translationOutputResource.BroadcastMode.Value = BacnetIPNetworkValueBroadcastMode.None)
                ' A broadcast trigger becomes program-only when its object's broadcast mode is
                ' None, and a trend-log trigger when trend-log generation is off. For example,
                ' translation set to None with rotation in another mode makes only the translation
                ' broadcast trigger program-only.
                Me.TriggerRotationBroadcastInput.SetProgramOnly(rotationOutputResource.BroadcastMode.Value = BacnetIPNetworkValueBroadcastMode.None)
                Me.TriggerTranslationTrendLogInput.SetProgramOnly(Not translationOutputResource.GenerateTrendLogProperty.Value)
                Me.TriggerRotationTrendLogInput.SetProgramOnly(Not rotationOutputResource.GenerateTrendLogProperty.Value)

                ' The SMI fault and reliability outputs are program-only unless the resource
                ' reports an SMI output type. This only flips program-only and leaves their
                ' Visible state as CreatePorts set it.
                Dim enableOutputs As Boolean = sunblindOutputResource.IsOutputTypeSMI

                Me.SmiFaultOutput.SetProgramOnly(Not enableOutputs)
                Me.SmiReliabilityOutput.SetProgramOnly(Not enableOutputs)
            End If
        End Sub
        #End Region
    End Class
End Namespace
