' Defines an abstract layout that is the root of a tree of layout components. It also holds a
' component manager passed to the constructor and a Parameters property, and the type attributes
' name its XML element and its reader and writer types. The ILayout members forward to the typed
' members; RootComponents is wrapped in a proxy list typed as ILayoutComponent.
' InitializeProperties creates and registers the Parameters property, then calls Save.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Collections

''' <summary>
''' Root element "Layout". SmartSenseLayoutXmlReader and SmartSenseLayoutXmlWriter handle it.
''' </summary>
<XmlElementName("Layout")>
<ObjectXmlReader(GetType(SmartSenseLayoutXmlReader))>
<ObjectXmlWriter(GetType(SmartSenseLayoutXmlWriter))>
Public MustInherit Class SmartSenseLayout
    Inherits TreeComponent(Of SmartSenseLayoutComponent)
    Implements ILayout

#Region " Members "

    ''' <summary>
    ''' Assigned only in the public constructor, and returned by both ComponentManager and
    ''' ILayout.ComponentManager.
    ''' </summary>
    Private m_ComponentManager As SmartSenseLayoutComponentManager
    ''' <summary>
    ''' Holds Nothing until InitializeProperties creates it, so Parameters and ILayout.Parameters
    ''' depend on that override having run.
    ''' </summary>
    Private m_ParametersProperty As GenericProperty(Of SmartSenseLayoutParameters)

#End Region

#Region " Properties "

    ''' <summary>
    ''' The getter returns the base Name unchanged; the override exists so that the
    ''' XmlRepresentation attribute can be attached to this property.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
        Get
            Return MyBase.Name
        End Get
    End Property

    Public ReadOnly Property ComponentManager As SmartSenseLayoutComponentManager
        Get
            Return Me.m_ComponentManager
        End Get
    End Property

    Public ReadOnly Property Parameters As GenericProperty(Of SmartSenseLayoutParameters)
        Get
            Return Me.m_ParametersProperty
        End Get
    End Property

    ''' <summary>
    ''' With no access modifier this property is Public, and it returns the ChildNodes list itself
    ''' rather than a copy.
    ''' </summary>
    ReadOnly Property RootComponents As IList(Of SmartSenseLayoutComponent)
        Get
            Return Me.ChildNodes
        End Get
    End Property

#End Region

#Region " Ctor "

    Public Sub New(componentManager As SmartSenseLayoutComponentManager)
        Me.m_ComponentManager = componentManager
    End Sub

    ''' <summary>
    ''' This constructor leaves ComponentManager as Nothing, but the reader and writer type
    ''' resolvers dereference it.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region " Methods "

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Parameters starts with a new SmartSenseLayoutParameters instance, so its Value is
        ' set until it is replaced.
        Me.m_ParametersProperty = New GenericProperty(Of SmartSenseLayoutParameters)(Me, "Parameters", New SmartSenseLayoutParameters())
        ' Registered after MyBase.InitializeProperties, so the base class properties are added
        ' first.
        AddProperty(Me.m_ParametersProperty)

        ' Called only after Parameters has been added, so whatever Save records includes that
        ' property.
        Save()
    End Sub

    Private ReadOnly Property ILayout_ComponentManager As ILayoutComponentManager Implements ILayout.ComponentManager
        Get
            Return Me.ComponentManager
        End Get
    End Property

    Private ReadOnly Property ILayout_Parameters As ILayoutParameters Implements ILayout.Parameters
        Get
            ' Returns the wrapped SmartSenseLayoutParameters value, not the property object, so
            ' the result is Nothing if Value has been set to Nothing.
            Return Me.Parameters.Value
        End Get
    End Property


    Private ReadOnly Property ILayout_RootComponents As IList(Of ILayoutComponent) Implements ILayout.RootComponents
        Get
            ' A new proxy is built on every read, presenting ChildNodes as ILayoutComponent.
            Return New GenericListElementInheritedTypeProxy(Of SmartSenseLayoutComponent, ILayoutComponent)(Me.ChildNodes)
        End Get
    End Property

#End Region

End Class
