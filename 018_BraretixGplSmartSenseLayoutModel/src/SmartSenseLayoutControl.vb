' A leaf of the layout tree that carries a requested width, height and margins and an alignment,
' each kept in its own GenericProperty. InitializeProperties first lets the base class set up its
' properties, then creates these four, registers each with AddProperty and calls Save last. The
' child list inherited from the base class stays in place, but this class overrides it only to
' hide it from the property grid and from the xml. The attributes name the xml element "Control"
' and pick SmartSenseLayoutControlXmlWriter to write it.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml

''' <summary>
''' A leaf of the layout tree (viewer, editor or plain spacer) that requests its own size and
''' margins and aligns within its parent. It holds no child components.
''' </summary>
<XmlElementName("Control")>
<ObjectXmlWriter(GetType(SmartSenseLayoutControlXmlWriter))>
Public Class SmartSenseLayoutControl
    Inherits SmartSenseLayoutComponent
    Implements Layout.Model.ISmartSenseLayoutExtentsRequestable

    Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    ''' <summary>
    ''' The deserializing path, which hands info and context straight to the base class.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#Region "Properties"

    ' A control has no children: they are neither shown nor written.
    <Browsable(False)>
    <XmlVisible(False)>
    Public Overrides ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of SmartSenseLayoutComponent))
        Get
            ' Returns the base property unchanged; the override exists only to carry the Browsable
            ' and XmlVisible attributes that hide it.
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
    ''' <summary>
    ''' The four backing fields stay Nothing until InitializeProperties fills them, so the getters
    ''' return Nothing before that.
    ''' </summary>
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

    ' Alignment
    <XmlRepresentation(XmlRepresentation.AsElement)>
    <ValueRepresentation(ValueRepresentation.AsString)>
    Public ReadOnly Property Alignment As GenericProperty(Of SmartSenseLayoutComponentAlignment)
        Get
            Return _AlignmentProp
        End Get
    End Property
    Private _AlignmentProp As GenericProperty(Of SmartSenseLayoutComponentAlignment)

#End Region

    Protected Overrides Sub InitializeProperties()
        ' The base properties are registered first, so these four are added after them.
        MyBase.InitializeProperties()
        ' Width, height and margins get no default value, unlike Alignment, so a new control
        ' starts with no explicit request for them.
        _RequestedWidthProp = New GenericProperty(Of SmartSenseLayoutExtent)(Me, "RequestedWidth")
        AddProperty(_RequestedWidthProp)
        _RequestedHeightProp = New GenericProperty(Of SmartSenseLayoutExtent)(Me, "RequestedHeight")
        AddProperty(_RequestedHeightProp)
        _RequestedMarginsProp = New GenericProperty(Of SmartSenseLayoutMargins)(Me, "RequestedMargins")
        AddProperty(_RequestedMarginsProp)
        ' Like a view, a new control starts aligned TopLeft.
        _AlignmentProp = New GenericProperty(Of SmartSenseLayoutComponentAlignment)(Me, "Alignment", SmartSenseLayoutComponentAlignment.TopLeft)
        AddProperty(_AlignmentProp)
        ' Save runs only after all four properties are added, so it covers every one of them,
        ' including the TopLeft default.
        Save()
    End Sub

End Class
