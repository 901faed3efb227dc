Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration


Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' BACnet/IP notification class (fault notification)
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("IP.Bacnet")>
    <ContextualHelp(ContextualHelpId.Sht10IOListing_NotificationClass)>
    Public Class BacnetIPNotificationClass
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource

#Region "Attributes"
        ''' <summary>
        ''' Not serialized, so nothing is saved; the field initializer runs in both constructors, so
        ''' every new or deserialized block starts with management enabled.
        ''' </summary>
        <NonSerialized>
        Private m_ResourceManagementEnabled As Boolean = True
#End Region

#Region "Properties"

        ''' <summary>
        ''' Return programmatic name (get expression)
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Falls back to the generic resource name while the block is outside a document or
                ' no resource is assigned to Index yet.
                If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    ' Assumes the assigned resource is of ResourceType, the type CreateProperties
                    ' gives the Index property; any other resource type throws here.
                    Return DirectCast(Me.IndexProperty.Resource, Configuration.IP.BacnetIPNotificationClassResource).GetDefaultNameToDisplay()
                End If

                Return ResourceManager.GetResourceDisplayName(GetType(Configuration.IP.BacnetIPNotificationClassResource))
            End Get
        End Property

        ''' <summary>
        ''' Gets the block image.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("NotificationClass")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        ''' <summary>
        ''' Gets the index property (notification class)
        ''' </summary>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' Relies on CreateProperties having added "Index" as a LimitedResourceProperty; a
                ' missing key or another property class fails here.
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the notification class index
        ''' </summary>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' CInt turns a Nothing value into 0.
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                Me.IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the limited resource type
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                ' Overriding this changes the resource type given to the Index property, but
                ' ProgrammaticName still casts the resource to BacnetIPNotificationClassResource.
                Return GetType(Configuration.IP.BacnetIPNotificationClassResource)
            End Get
        End Property

        ''' <summary>
        ''' enable/disable resource management stuff on this shape
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                ' The property is Private, so it can only be reached through
                ' ISelfResourceManageable.
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the notification object instance number port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return Me.OutputPorts("Number")
            End Get
        End Property

        ''' <summary>
        ''' Gets the fault unack count port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property FaultUnackCountOutput() As OutputPort
            Get
                Return Me.OutputPorts("FaultUnackCount")
            End Get
        End Property

        ''' <summary>
        ''' Gets the fault ack count port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property FaultAckCountOutput() As OutputPort
            Get
                Return Me.OutputPorts("FaultAckCount")
            End Get
        End Property

        ''' <summary>
        ''' Gets the off normal unack count port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OffNormalUnackCountOutput() As OutputPort
            Get
                Return Me.OutputPorts("OffNormalUnackCount")
            End Get
        End Property

        ''' <summary>
        ''' Gets the off normal ack count port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OffNormalAckCountOutput() As OutputPort
            Get
                Return Me.OutputPorts("OffNormalAckCount")
            End Get
        End Property

        ''' <summary>
        ''' Gets the NO event unack count port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property NormalUnackCountOutput() As OutputPort
            Get
                Return Me.OutputPorts("NormalUnackCount")
            End Get
        End Property

        ''' <summary>
        ''' Gets the unack fault flag port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HasUnackFaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("HasUnackFault")
            End Get
        End Property

        ''' <summary>
        ''' Gets the unack off normal flag port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HasUnackOffNormalOutput() As OutputPort
            Get
                Return Me.OutputPorts("HasUnackOffNormal")
            End Get
        End Property
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Creates a bacnet notification class
        ''' </summary>
        Public Sub New()
            ' Must run before the With blocks below, because their getters look the ports up by
            ' name.
            Me.CreatePorts()

            ' The port stays PortType.Analog; only its display format becomes boolean.
            With Me.HasUnackFaultOutput
                .Format = New BooleanFormat()
            End With

            With Me.HasUnackOffNormalOutput
                .Format = New BooleanFormat()
            End With

            ' Change shape width
            Me.Width = 204
        End Sub

        ''' <summary>
        ''' Initializes from serialization
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Ports are rebuilt after deserialization the same way as in the public constructor.
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub
#End Region

        ''' <summary>
        ''' Create properties
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            ' Keyed "Index"; IndexProperty and Index read it back by this name.
            Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
            MyBase.CreateProperties()
        End Sub

        ''' <summary>
        ''' Create new ports
        ''' </summary>
        Private Sub CreatePorts()
            ' These names are the keys the port getters above use; renaming one breaks its getter.
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "FaultUnackCount", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "FaultAckCount", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "OffNormalUnackCount", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "OffNormalAckCount", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "NormalUnackCount", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "HasUnackFault", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "HasUnackOffNormal", PortType.Analog))

            ' Number is the block's primary output.
            Me.NumberOutput.SetIsPrimary(True)
        End Sub

        ''' <summary>
        ''' Clone shape
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' Building through the public constructor gives the clone fresh ports, boolean formats
            ' and width before the properties are copied onto it.
            Dim clonedShape = New BacnetIPNotificationClass
            Me.CopyShapeProperties(clonedShape)
            Return clonedShape
        End Function

    End Class

End Namespace
