Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports RALNEZO.Shared.v1.Attributes
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.Bacnet
    ''' <summary>
    ''' Bacnet LCD Resource
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("LcdScreen")>
    <SinglePlatformRequirement("Bacnet")>
    <SinglePlatformRequirement("Template:LcdConfig")>
    <ContextualHelp(Help.Pages.html_page1957)>
    Public Class BacnetLcdScreen
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource

#Region "Constructors"

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Backing fields
            m_ResourceManagementEnabled = True

            ' The port must exist before its format is set below, because ReliabilityOutput looks
            ' it up by name.
            CreatePorts()

            Width = 156

            ' Reliability values are shown through the standard BACnet reliability enumeration.
            ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
        End Sub

        ''' <summary>
        ''' This is used inside the deserialization process.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' m_ResourceManagementEnabled is NonSerialized. It would be False after loading unless
            ' it is set here as well.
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
                    name = IndexProperty.Resource.GetDefaultNameToDisplay()
                Else
                    name = ResourceManager.GetResourceDisplayName(GetType(BacnetLcdScreenResource))
                End If

                Return name
            End Get
        End Property

        ''' <summary>
        ''' Block Category.
        ''' </summary>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        ''' <summary>
        ''' Provides access to the resource index.
        ''' </summary>
        ''' <value>Integer representing index of the resource.</value>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                ' CInt turns a Nothing value into 0, so an unassigned index reads as 0.
                Return CInt(IndexProperty.Value)
            End Get
            Set(Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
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
                Return GetType(BacnetLcdScreenResource)
            End Get
        End Property

        ''' <summary>
        ''' This flag is never restored from a stream, which is why both constructors set it.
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

#Region "Pins"

        <Browsable(False)>
        Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return OutputPorts("Reliability")
            End Get
        End Property

        ''' <summary>
        ''' This block demands no connection. Its only port is the Reliability output.
        ''' </summary>
        Public Overrides ReadOnly Property RequiresAtLeastOneConnection As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

        ''' <summary>
        ''' Create some properties specific to this block.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            ' AutoAssign is left at its default here, while the other resource blocks in this
            ' folder set it to False.
            Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetLcdScreenResource)))
        End Sub

        ''' <summary>
        ''' Create ports.
        ''' </summary>
        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
        End Sub

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("LcdScreen")
        End Function

        ''' <summary>
        ''' Clones this shape
        ''' </summary>
        ''' <returns>Cloned shape</returns>
        Public Overrides Function Clone() As Shape
            ' The clone starts from the default constructor, so it has its port, format and width
            ' before the shape properties are copied.
            Dim clonedBlock = New BacnetLcdScreen()
            CopyShapeProperties(clonedBlock)

            Return clonedBlock
        End Function

#End Region
    End Class
End Namespace
