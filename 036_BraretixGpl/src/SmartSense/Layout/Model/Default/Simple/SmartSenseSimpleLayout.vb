Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.Xml

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml

Namespace SmartSense.Layout.Model.Default.Simple

    ''' <summary>
    ''' Provides an basic implementation for a layout.
    ''' </summary>
    ''' <remarks />
    <ObjectXmlWriter(GetType(SmartSenseLayoutSimpleComponentXmlWriter))>
    Public Class SmartSenseLayoutSimpleComponent
        Inherits SmartSenseLayoutComponent

        ''' <summary>
        ''' Gets the child nodes property.
        ''' </summary>
        ''' <value>
        ''' The child nodes property.
        ''' </value>
        ''' <remarks />
        <Browsable(False)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of SmartSenseLayoutComponent))
            Get
                ' Hidden from the property grid and left out of the XML, so a simple component
                ' never writes its children.
                Return MyBase.ChildNodesProp
            End Get
        End Property

        ''' <summary>
        ''' Gets the name property.
        ''' </summary>
        ''' <value>
        ''' The name property.
        ''' </value>
        ''' <remarks />
        <Browsable(False)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                ' The name is hidden and not saved either, so simple components cannot be told
                ' apart by name in the XML.
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartSenseLayoutSimpleComponent" /> class.
        ''' </summary>
        ''' <param name="componentManager">The component manager.</param>
        ''' <param name="id">The component identifier.</param>
        ''' <remarks />
        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartSenseLayoutSimpleComponent" /> class.
        ''' </summary>
        ''' <param name="info">Serialization info.</param>
        ''' <param name="context">Serialization context.</param>
        ''' <remarks />
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

    ''' <summary>
    ''' Provides an XML Writer for items of type <see cref="SmartSenseLayoutSimpleComponent" />.
    ''' </summary>
    ''' <remarks />
    Public Class SmartSenseLayoutSimpleComponentXmlWriter
        Inherits SmartSenseLayoutComponentXmlWriter

        ''' <summary>
        ''' Gets or sets the object component to write.
        ''' </summary>
        ''' <value>
        ''' The object component to write.
        ''' </value>
        ''' <remarks />
        Public Overloads Property ObjectToWrite As SmartSenseLayoutSimpleComponent
            Get
                ' DirectCast throws if the base object is set to some other type. Nothing passes
                ' through as Nothing.
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseLayoutSimpleComponent)
            End Get
            Set(value As SmartSenseLayoutSimpleComponent)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether this instance can write an object of a specified type.
        ''' </summary>
        ''' <param name="objectType">Type of the object.</param>
        ''' <returns>
        ''' <c>true</c> if this instance can write the specified object type; <c>false</c> otherwise.
        ''' </returns>
        ''' <remarks />
        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            ' Also accepts derived types, so subclasses use this writer too. The empty
            ' WriteIdToXmlNode below means no identifier is written.
            Return GetType(SmartSenseLayoutSimpleComponent).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Writes the identifier to an XML node.
        ''' </summary>
        ''' <param name="node">The XML node.</param>
        ''' <remarks />
        Protected Overrides Sub WriteIdToXmlNode(node As Object)
        End Sub

    End Class

    ''' <summary>
    ''' Provides an basic implementation for a layout.
    ''' </summary>
    ''' <remarks />
    <ObjectXmlWriter(GetType(SmartSenseLayoutSimpleContainerXmlWriter))>
    Public Class SmartSenseLayoutSimpleContainer
        Inherits SmartSenseLayoutContainer


        ''' <summary>
        ''' Gets the child nodes property.
        ''' </summary>
        ''' <value>
        ''' The child nodes property.
        ''' </value>
        ''' <remarks />
        <XmlElementName("")>
        Public Overrides ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of SmartSenseLayoutComponent))
            Get
                ' The empty element name replaces the wrapping name that other layouts use, such
                ' as "Views" in the advanced layout.
                Return MyBase.ChildNodesProp
            End Get
        End Property

        ''' <summary>
        ''' Gets the name property.
        ''' </summary>
        ''' <value>
        ''' The name property.
        ''' </value>
        ''' <remarks />
        <Browsable(False)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartSenseLayoutSimpleContainer" /> class.
        ''' </summary>
        ''' <param name="componentManager">The component manager.</param>
        ''' <param name="id">The component identifier.</param>
        ''' <remarks />
        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)

            ' Called only from this constructor. Components an override creates are not built
            ' again when an instance is deserialized. The override runs before a derived
            ' constructor body.
            Me.InitializeComponents()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartSenseLayoutSimpleContainer" /> class.
        ''' </summary>
        ''' <param name="info">Serialization info.</param>
        ''' <param name="context">Serialization context.</param>
        ''' <remarks />
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' InitializeComponents is not called here. Child components come from the serialized
            ' data instead.
            MyBase.New(info, context)

        End Sub

        ''' <summary>
        ''' Initializes the components.
        ''' </summary>
        ''' <remarks />
        Protected Overridable Sub InitializeComponents()
        End Sub

    End Class

    ''' <summary>
    ''' Provides an XML Writer for items of type <see cref="SmartSenseLayoutSimpleContainer" />.
    ''' </summary>
    ''' <remarks />
    Public Class SmartSenseLayoutSimpleContainerXmlWriter
        Inherits SmartSenseLayoutContainerXmlWriter

        ''' <summary>
        ''' Gets or sets the object component to write.
        ''' </summary>
        ''' <value>
        ''' The object component to write.
        ''' </value>
        ''' <remarks />
        Public Overloads Property ObjectToWrite As SmartSenseLayoutSimpleContainer
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseLayoutSimpleContainer)
            End Get
            Set(value As SmartSenseLayoutSimpleContainer)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether this instance can write an object of a specified type.
        ''' </summary>
        ''' <param name="objectType">Type of the object.</param>
        ''' <returns>
        ''' <c>true</c> if this instance can write the specified object type; <c>false</c> otherwise.
        ''' </returns>
        ''' <remarks />
        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            ' Also accepts derived containers. Like the component writer, it writes no identifier.
            Return GetType(SmartSenseLayoutSimpleContainer).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Writes the identifier to an XML node.
        ''' </summary>
        ''' <param name="node">The XML node.</param>
        ''' <remarks />
        Protected Overrides Sub WriteIdToXmlNode(node As Object)
        End Sub

    End Class

End Namespace
