' Defines a page viewer: a container that accepts only pages as children. It is serialized as a
' "PageViewer" element by its own XML writer, with its children under "Pages". It implements
' ISmartSenseLayoutExtentsRequestable through requested width, height and margins, and adds a
' navigation mode, a default page reference and a default timeout. The properties are created and
' registered in InitializeProperties, and the page-only rule is enforced in OnChildNodeAdding
' before the base handler runs.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml

<XmlElementName("PageViewer")>
<ObjectXmlWriter(GetType(SmartSenseLayoutPageViewerXmlWriter))>
Public Class SmartSenseLayoutPageViewer
    Inherits SmartSenseLayoutContainer
    Implements Layout.Model.ISmartSenseLayoutExtentsRequestable

    Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#Region "Properties"

    ' Pages
    <XmlElementName("Pages")>
    Public Overrides ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of SmartSenseLayoutComponent))
        Get
            ' Overridden only to rename the serialized child element from the base "Components" to
            ' "Pages".
            Return MyBase.ChildNodesProp
        End Get
    End Property

    ' RequestedWidth
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property RequestedWidth As GenericProperty(Of SmartSenseLayoutExtent) Implements Layout.Model.ISmartSenseLayoutExtentsRequestable.RequestedWidth
        Get
            Return _RequestedWidthProp
        End Get
    End Property
    Private _RequestedWidthProp As GenericProperty(Of SmartSenseLayoutExtent)

    ' RequestedHeight
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property RequestedHeight As GenericProperty(Of SmartSenseLayoutExtent) Implements Layout.Model.ISmartSenseLayoutExtentsRequestable.RequestedHeight
        Get
            Return _RequestedHeightProp
        End Get
    End Property
    Private _RequestedHeightProp As GenericProperty(Of SmartSenseLayoutExtent)

    ' RequestedMargins
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property RequestedMargins As GenericProperty(Of SmartSenseLayoutMargins) Implements Layout.Model.ISmartSenseLayoutExtentsRequestable.RequestedMargins
        Get
            Return _RequestedMarginsProp
        End Get
    End Property
    Private _RequestedMarginsProp As GenericProperty(Of SmartSenseLayoutMargins)

    ' NavigationMode
    <XmlRepresentation(XmlRepresentation.AsElement)>
    <ValueRepresentation(ValueRepresentation.AsString)>
    Public ReadOnly Property NavigationMode As GenericProperty(Of SmartSenseLayoutPageViewerNavigationMode)
        Get
            Return _NavigationModeProp
        End Get
    End Property
    Private _NavigationModeProp As GenericProperty(Of SmartSenseLayoutPageViewerNavigationMode)

    ' DefaultPage
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property DefaultPage As GenericProperty(Of SmartSenseLayoutPageReference)
        Get
            Return _DefaultPageProp
        End Get
    End Property
    Private _DefaultPageProp As GenericProperty(Of SmartSenseLayoutPageReference)

    ' DefaultTimeout
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property DefaultTimeout As GenericProperty(Of Integer)
        Get
            Return _DefaultTimeoutProp
        End Get
    End Property
    Private _DefaultTimeoutProp As GenericProperty(Of Integer)

#End Region

    Protected Overrides Sub InitializeProperties()
        ' The base properties are set up first, so these follow them.
        MyBase.InitializeProperties()
        ' Width, height and margins are created without a default value.
        _RequestedWidthProp = New GenericProperty(Of SmartSenseLayoutExtent)(Me, "RequestedWidth")
        AddProperty(_RequestedWidthProp)
        _RequestedHeightProp = New GenericProperty(Of SmartSenseLayoutExtent)(Me, "RequestedHeight")
        AddProperty(_RequestedHeightProp)
        _RequestedMarginsProp = New GenericProperty(Of SmartSenseLayoutMargins)(Me, "RequestedMargins")
        AddProperty(_RequestedMarginsProp)
        ' New viewers start in Stacked mode; the ValueRepresentation attribute on the property
        ' writes this enum as a string.
        _NavigationModeProp = New GenericProperty(Of SmartSenseLayoutPageViewerNavigationMode)(Me, "NavigationMode", SmartSenseLayoutPageViewerNavigationMode.Stacked)
        AddProperty(_NavigationModeProp)
        ' The default page starts as a newly constructed page reference.
        _DefaultPageProp = New GenericProperty(Of SmartSenseLayoutPageReference)(Me, "DefaultPage", New SmartSenseLayoutPageReference())
        AddProperty(_DefaultPageProp)
        ' Starts at 0, while a page's own Timeout property is created without a default.
        _DefaultTimeoutProp = New GenericProperty(Of Integer)(Me, "DefaultTimeout", 0)
        AddProperty(_DefaultTimeoutProp)
        Save()
    End Sub

#Region "ILayoutContainer support"

    Protected Overrides Sub OnChildNodeAdding(sender As Object, e As CancelPowerListEventArgs(Of SmartSenseLayoutComponent))
        ' TypeOf accepts SmartSenseLayoutPage and any subclass of it. Any other component, or a
        ' Nothing element, makes the test false, and the addition throws instead of being
        ' cancelled through e.
        If Not TypeOf e.Element Is SmartSenseLayoutPage Then
            Throw New LayoutContainerAdditionException(Me, e.Element, String.Format("Only components of type {0} can be added to a {1}.", GetType(SmartSenseLayoutPage).Name, GetType(SmartSenseLayoutPageViewer).Name))
        End If
        ' Only page elements reach the base handler.
        MyBase.OnChildNodeAdding(sender, e)
    End Sub

#End Region

End Class
