' Models a BACnet light-and-sunblind module input as an Input-category diagram block. The block
' binds to one BacnetLightAndSunblindModuleInputResource through a LimitedResourceProperty named
' "Index" and exposes five numeric output ports. Both constructors turn resource management on and
' call CreatePorts. Only the default constructor then sets the width and the Boolean and
' reliability formats on the status outputs. ProgrammaticName and DeattachFromResource both work
' through IndexProperty: while the block is in a document with a bound resource, its name comes
' from that resource, and detaching releases the resource and resets the name.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports RALNEZO.Shared.v1.Attributes
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Controls

Namespace Shapes.Blocks.Bacnet
    ''' <summary>
    ''' Bacnet Light and Sunblind Module Input Resource
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("Bacnet")>
    <SinglePlatformRequirement("Template:LightSunblindInput")>
    <ContextualHelp(Help.Pages.html_page479)>
    Public Class BacnetLightSunblindModuleInput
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

            ' CreatePorts must run before the format assignments below, because FaultOutput,
            ' ReliabilityOutput and OutOfServiceOutput look their ports up by name in OutputPorts.
            CreatePorts()

            Width = 140

            ' Fault and OutOfService are formatted as Boolean values. Reliability uses the shared
            ' "Bacnet.Standard.Reliability" enumeration format from the GeneralEnumerationManager
            ' singleton.
            FaultOutput.Format = New BooleanFormat()
            ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            OutOfServiceOutput.Format = New BooleanFormat()
        End Sub

        ''' <summary>
        ''' This is used inside the deserialization process.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' The management flag is NonSerialized, so a deserialized block gets True here
            ' whatever it held when saved. CreatePorts rebuilds the ports, but this path assigns
            ' no width or port formats.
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
                    ' Reached only when the block belongs to a document and Index is bound to a
                    ' resource, so the block is named after that resource's default display name.
                    name = IndexProperty.Resource.GetDefaultNameToDisplay()
                Else
                    ' This fallback covers a block outside a document or one with no bound
                    ' resource, for example a new block that has not been placed yet: it uses the
                    ' generic display name of the resource type.
                    name = ResourceManager.GetResourceDisplayName(GetType(BacnetLightAndSunblindModuleInputResource))
                End If

                Return name
            End Get
        End Property

        ''' <summary>
        ''' Block Category.
        ''' </summary>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Input
            End Get
        End Property

        ''' <summary>
        ''' Provides access to the resource index.
        ''' </summary>
        ''' <value>Integer representing index of the resource.</value>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                ' CInt converts whatever value the LimitedResourceProperty holds. The setter
                ' writes straight back into the same property, so Index is only a typed view of
                ' IndexProperty.Value.
                Return CInt(IndexProperty.Value)
            End Get
            Set(Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' DirectCast throws InvalidCastException if the "Index" entry is not a
                ' LimitedResourceProperty. CreateProperties adds it with that type.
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
                Return GetType(BacnetLightAndSunblindModuleInputResource)
            End Get
        End Property

        ''' <summary>
        ''' NonSerialized, and set to True by both constructors. Every new, cloned or deserialized
        ''' instance therefore starts with resource management enabled until it is changed through
        ''' ISelfResourceManageable.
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
        ''' Always False: the port set is fixed and is built only by CreatePorts in the
        ''' constructors.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IResourceDrivenContent.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

#Region "Pins"

        ''' <summary>
        ''' Each pin accessor looks its port up by the literal name used in CreatePorts, so renaming
        ''' a port there needs the matching change here.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutputOutput As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return OutputPorts("Number")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("OutOfService")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FaultOutput As OutputPort
            Get
                Return OutputPorts("Fault")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return OutputPorts("Reliability")
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

        ''' <summary>
        ''' Create some properties specific to this block.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetLightAndSunblindModuleInputResource)))
            ' Reads the entry added on the previous line back by name to turn off AutoAssign, so
            ' the cast depends on that Add having run first.
            DirectCast(Properties("Index"), LimitedResourceProperty).AutoAssign = False
        End Sub

        ''' <summary>
        ''' Create ports.
        ''' </summary>
        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))

            ' Only Output is marked primary and left visible. The Number, OutOfService, Fault and
            ' Reliability outputs are hidden by default.
            OutputOutput.SetIsPrimary(True)

            NumberOutput.Visible = False
            OutOfServiceOutput.Visible = False
            FaultOutput.Visible = False
            ReliabilityOutput.Visible = False
        End Sub

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("LightSunblindInput")
        End Function

        ''' <summary>
        ''' Clones this shape
        ''' </summary>
        ''' <returns>Cloned shape</returns>
        Public Overrides Function Clone() As Shape
            ' Clone starts from a default-constructed instance, so the copy takes its ports, width
            ' and formats from that constructor before CopyShapeProperties transfers this block's
            ' properties onto it.
            Dim clonedBlock = New BacnetLightSunblindModuleInput()
            CopyShapeProperties(clonedBlock)

            Return clonedBlock
        End Function


        ''' <summary>
        ''' Deattach resource from the <see cref="Block"></see>.
        ''' </summary>
        ''' <param name="resource"></param>
        Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            ' The resource is released before ResetName runs. Afterwards, ProgrammaticName no
            ' longer finds a bound resource and returns the resource type's display name.
            IndexProperty.ReleaseResource()

            ResetName()
        End Sub

        ''' <summary>
        ''' Has no body, so a resource update changes nothing on this block.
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
