' Defines a layout container that stacks its children along one axis and holds four settings as
' GenericProperty objects: requested width, height, margins and orientation. InitializeProperties
' builds each property object and registers it with AddProperty, adding to the base class's set;
' the public getters only hand out those stored objects. Width, height and margins also satisfy
' ISmartSenseLayoutExtentsRequestable, so callers using the interface share the same instances as
' callers using the class.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml

''' <summary>
''' A container that stacks its children along one axis and requests its own size and margins.
''' </summary>
<XmlElementName("StackContainer")>
<ObjectXmlWriter(GetType(SmartSenseLayoutStackContainerXmlWriter))>
Public Class SmartSenseLayoutStackContainer
    Inherits SmartSenseLayoutContainer
    Implements Layout.Model.ISmartSenseLayoutExtentsRequestable

    ''' <summary>
    ''' Passes the manager and id straight to the base container; this class keeps no construction
    ''' state of its own.
    ''' </summary>
    Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    ''' <summary>
    ''' Has the (SerializationInfo, StreamingContext) signature that .NET serialization uses to
    ''' rebuild ISerializable objects; restoring state is left entirely to the base.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#Region "Properties"

    ' RequestedWidth
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property RequestedWidth As GenericProperty(Of SmartSenseLayoutExtent) Implements Layout.Model.ISmartSenseLayoutExtentsRequestable.RequestedWidth
        Get
            ' Returns Nothing if read before InitializeProperties has assigned the field.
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

    ' Orientation
    <XmlRepresentation(XmlRepresentation.AsElement)>
    <ValueRepresentation(ValueRepresentation.AsString)>
    Public ReadOnly Property Orientation As GenericProperty(Of SmartSenseLayoutStackContainerOrientation)
        Get
            Return _OrientationProp
        End Get
    End Property
    Private _OrientationProp As GenericProperty(Of SmartSenseLayoutStackContainerOrientation)

#End Region

    ''' <summary>
    ''' The base properties are registered first and Save runs last, after every property of
    ''' this class.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        ' Each property is given this container as owner and a name string matching its public
        ' property name; unlike Orientation, no default value is passed.
        _RequestedWidthProp = New GenericProperty(Of SmartSenseLayoutExtent)(Me, "RequestedWidth")
        AddProperty(_RequestedWidthProp)
        _RequestedHeightProp = New GenericProperty(Of SmartSenseLayoutExtent)(Me, "RequestedHeight")
        AddProperty(_RequestedHeightProp)
        _RequestedMarginsProp = New GenericProperty(Of SmartSenseLayoutMargins)(Me, "RequestedMargins")
        AddProperty(_RequestedMarginsProp)
        ' A new stack container is Vertical by default. Its requested width, height and
        ' margins start with no default value.
        _OrientationProp = New GenericProperty(Of SmartSenseLayoutStackContainerOrientation)(Me, "Orientation", SmartSenseLayoutStackContainerOrientation.Vertical)
        AddProperty(_OrientationProp)
        Save()
    End Sub

End Class
