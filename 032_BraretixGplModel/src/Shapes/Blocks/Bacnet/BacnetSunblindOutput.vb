' Models a BACnet sunblind output as an Output-category diagram block bound to one
' BacnetSunblindOutputResource through a LimitedResourceProperty named "Index". CreatePorts builds
' five numeric inputs (Function, Translation, Rotation, Priority, Trigger) and fourteen numeric
' outputs. The outputs are a value, feedback, out-of-service, fault, reliability and priority port
' for each of translation and rotation, plus Runtime and Number. Both constructors enable resource
' management and call CreatePorts. Only the default constructor then sets the width and the unit,
' Boolean and enumeration formats, addressing each output by its string name. ProgrammaticName
' reads the bound resource's name, and DeattachFromResource releases that resource and resets the
' name.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports RALNEZO.Shared.v1.Attributes
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Controls
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.Bacnet
    ''' <summary>
    ''' Bacnet Sunblind Output Resource
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("Bacnet")>
    <SinglePlatformRequirement("Template:SunblindOutput")>
    <ContextualHelp(Help.Pages.html_page425)>
    Public Class BacnetSunblindOutput
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource
        Implements IResourceDrivenContent

#Region "Constructors"

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Backing fields
            m_ResourceManagementEnabled = True

            ' CreatePorts must run before the format block below, because every OutputPorts("...")
            ' lookup there needs its port to exist already.
            CreatePorts()

            Width = 190

            ' Translation ports carry lengths in millimetres and rotation ports carry angles in
            ' degrees, on both the value and the feedback output. The out-of-service and fault
            ' outputs of each axis are Boolean. The reliability and priority outputs use the
            ' shared "Bacnet.Standard.Reliability" and "Bacnet.Standard.Priority" enumeration
            ' formats.
            OutputPorts("Translation").Format = New EngineeringUnitsFormat(EngineeringUnits.Millimeters)
            OutputPorts("TranslationFeedback").Format = New EngineeringUnitsFormat(EngineeringUnits.Millimeters)
            OutputPorts("TranslationOutOfService").Format = New BooleanFormat()
            OutputPorts("TranslationFault").Format = New BooleanFormat()
            OutputPorts("TranslationReliability").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            OutputPorts("TranslationPriority").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")

            OutputPorts("Rotation").Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesAngular)
            OutputPorts("RotationFeedback").Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesAngular)
            OutputPorts("RotationOutOfService").Format = New BooleanFormat()
            OutputPorts("RotationFault").Format = New BooleanFormat()
            OutputPorts("RotationReliability").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            OutputPorts("RotationPriority").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
            ' Runtime is formatted in seconds. Number is the only output that gets no format here.
            OutputPorts("Runtime").Format = New EngineeringUnitsFormat(EngineeringUnits.Second)
        End Sub

        ''' <summary>
        ''' This is used inside the deserialization process.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' On the deserialization path, the NonSerialized management flag is forced back to
            ' True and the ports are rebuilt. Neither the width nor any output format is assigned
            ' here, unlike the default constructor.
            MyBase.New(info, context)

            ' Backing fields
            m_ResourceManagementEnabled = True

            CreatePorts()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Provides programmatic name for this block
        ''' </summary>
        ''' <value>String representing programmatic name of this block</value>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Dim name As String

                ' Check if the Index Property is currently attached to a resource
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    ' Taken only for a block placed in a document whose Index is bound to a
                    ' resource. The name then follows that resource's default display name and
                    ' changes if the binding changes.
                    name = IndexProperty.Resource.GetDefaultNameToDisplay()
                Else
                    ' Fallback for a block outside a document or with no bound resource, such as a
                    ' freshly created one: it uses the generic display name of
                    ' BacnetSunblindOutputResource.
                    name = ResourceManager.GetResourceDisplayName(GetType(BacnetSunblindOutputResource))
                End If

                Return name
            End Get
        End Property

        ''' <summary>
        ''' Block Category.
        ''' </summary>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Output
            End Get
        End Property

#Region "Pins"

        ''' <summary>
        ''' Each pin accessor fetches its port by the literal name given in CreatePorts. The input
        ''' and output collections both contain "Translation" and "Rotation", but these are separate
        ''' ports, so TranslationInput and TranslationOutput never refer to the same object.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property FunctionInput As InputPort
            Get
                Return InputPorts("Function")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationInput As InputPort
            Get
                Return InputPorts("Translation")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationInput As InputPort
            Get
                Return InputPorts("Rotation")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PriorityInput As InputPort
            Get
                Return InputPorts("Priority")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerInput As InputPort
            Get
                Return InputPorts("Trigger")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationOutput As OutputPort
            Get
                Return OutputPorts("Translation")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationOutput As OutputPort
            Get
                Return OutputPorts("Rotation")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationFeedbackOutput As OutputPort
            Get
                Return OutputPorts("TranslationFeedback")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationFeedbackOutput As OutputPort
            Get
                Return OutputPorts("RotationFeedback")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RuntimeOutput As OutputPort
            Get
                Return OutputPorts("Runtime")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return OutputPorts("Number")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationOutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("TranslationOutOfService")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationPriorityOutput As OutputPort
            Get
                Return OutputPorts("TranslationPriority")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationFaultOutput As OutputPort
            Get
                Return OutputPorts("TranslationFault")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TranslationReliabilityOutput As OutputPort
            Get
                Return OutputPorts("TranslationReliability")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationOutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("RotationOutOfService")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationPriorityOutput As OutputPort
            Get
                Return OutputPorts("RotationPriority")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationFaultOutput As OutputPort
            Get
                Return OutputPorts("RotationFault")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RotationReliabilityOutput As OutputPort
            Get
                Return OutputPorts("RotationReliability")
            End Get
        End Property

#End Region

        ''' <summary>
        ''' NonSerialized and forced to True in both constructors, so every new, cloned or
        ''' deserialized block starts with resource management enabled. Only the
        ''' ISelfResourceManageable setter below changes it afterwards.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean
        ''' <summary>
        ''' Enables or Disables resources management.
        ''' </summary>
        ''' <value>True or False indicating if resource management is enabled or disabled.</value>
        Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set
                m_ResourceManagementEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Provides access to the resource index.
        ''' </summary>
        ''' <value>Integer representing index of the resource.</value>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                ' CInt converts the value stored in the LimitedResourceProperty. The setter writes
                ' back into the same property, so Index and IndexProperty.Value cannot disagree.
                Return CInt(IndexProperty.Value)
            End Get
            Set(Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' DirectCast throws InvalidCastException if the "Index" entry is not a
                ' LimitedResourceProperty. CreateProperties adds one of that type.
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Provides access to <see cref="ConfigurableResource">resource type</see>, which is associated with this Block.
        ''' </summary>
        ''' <value>Object representing resource type, which is associated to this block.</value>
        <Browsable(False)>
        Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetSunblindOutputResource)
            End Get
        End Property

        ''' <summary>
        ''' Always False: the ports are the fixed set created by CreatePorts in both constructors.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IResourceDrivenContent.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Create some properties specific to this block.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetSunblindOutputResource)))
            ' Both flags are set on the entry added on the line above, which is found again by
            ' name. The casts therefore depend on that Add running first.
            DirectCast(Properties("Index"), LimitedResourceProperty).AutoAssign = False
            DirectCast(Properties("Index"), LimitedResourceProperty).AllowCustomBlockCopy = True
        End Sub

        ''' <summary>
        ''' Create ports.
        ''' </summary>
        Private Sub CreatePorts()
            ' Inputs are added before outputs. The named accessors used further down only work
            ' after these Add calls, which is why defaults and visibility are set at the end of
            ' the method.
            InputPorts.Add(New InputPort(Me, "Function", PortType.Numeric, False, 6))
            InputPorts.Add(New InputPort(Me, "Translation", PortType.Numeric, False, 4))
            InputPorts.Add(New InputPort(Me, "Rotation", PortType.Numeric, False, 3))
            InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 5))
            InputPorts.Add(New InputPort(Me, "Trigger", PortType.Numeric, False, 2))

            OutputPorts.Add(New OutputPort(Me, "Translation", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TranslationFeedback", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TranslationOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TranslationFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TranslationReliability", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TranslationPriority", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Rotation", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RotationFeedback", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RotationOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RotationFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RotationReliability", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RotationPriority", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Runtime", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

            ' Default values are 7 for Function, 14 for Priority and 0 for Trigger. Translation
            ' and Rotation default to NaN rather than to a number.
            DirectCast(FunctionInput, InputPort).DefaultValue = New DefaultValueInfo(7.0)
            DirectCast(TranslationInput, InputPort).DefaultValue = New DefaultValueInfo(Double.NaN)
            DirectCast(RotationInput, InputPort).DefaultValue = New DefaultValueInfo(Double.NaN)
            DirectCast(PriorityInput, InputPort).DefaultValue = New DefaultValueInfo(14.0)
            DirectCast(TriggerInput, InputPort).DefaultValue = New DefaultValueInfo(0.0)

            ' The Priority and Trigger inputs, the Number output and all eight per-axis status
            ' outputs are hidden. This leaves Function, Translation and Rotation as the visible
            ' inputs, and Translation, TranslationFeedback, Rotation, RotationFeedback and Runtime
            ' as the visible outputs.
            PriorityInput.Visible = False
            TriggerInput.Visible = False
            NumberOutput.Visible = False
            TranslationOutOfServiceOutput.Visible = False
            TranslationFaultOutput.Visible = False
            TranslationReliabilityOutput.Visible = False
            TranslationPriorityOutput.Visible = False
            RotationOutOfServiceOutput.Visible = False
            RotationFaultOutput.Visible = False
            RotationReliabilityOutput.Visible = False
            RotationPriorityOutput.Visible = False
        End Sub

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("SunblindOutput")
        End Function

        ''' <summary>
        ''' Clones this shape
        ''' </summary>
        ''' <returns>Cloned shape</returns>
        Public Overrides Function Clone() As Shape
            ' Clone builds a default instance first, so the copy gets its ports, width and formats
            ' from that constructor. CopyShapeProperties then transfers this block's properties
            ' onto it.
            Dim clonedBlock = New BacnetSunblindOutput()
            CopyShapeProperties(clonedBlock)

            Return clonedBlock
        End Function

        ''' <summary>
        ''' Deattach resource from the <see cref="Block"></see>.
        ''' </summary>
        ''' <param name="resource"></param>
        Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            ' The resource is released before ResetName runs, so the name is reset while Index
            ' holds no resource and ProgrammaticName falls back to the resource type's display
            ' name.
            IndexProperty.ReleaseResource()

            ResetName()
        End Sub

        ''' <summary>
        ''' Has no body, so a resource update leaves ports and properties unchanged.
        ''' </summary>
        Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
        End Sub

#End Region

#Region "Backing fields"

        ''' <summary>
        ''' NonSerialized. VB runs these initializers in both constructors, so a deserialized block
        ''' also starts with -1 and an empty string.
        ''' </summary>
        <NonSerialized()>
        Private m_BackupResourceIndex As Integer = -1
        <NonSerialized()>
        Private m_BackupName As String = String.Empty

#End Region

    End Class

End Namespace
