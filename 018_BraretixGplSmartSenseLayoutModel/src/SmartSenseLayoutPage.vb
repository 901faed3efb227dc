' Defines a page: a container serialized as a "Page" element. It adds a timeout and three page
' references to the base container: the page to go to on timeout, the previous page and the next
' page. Each is a GenericProperty created in InitializeProperties, registered with AddProperty,
' exposed read-only and written as a child XML element.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml

<XmlElementName("Page")>
Public Class SmartSenseLayoutPage
    Inherits SmartSenseLayoutContainer

    Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#Region "Properties"

    ' Timeout
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property Timeout As GenericProperty(Of Integer)
        Get
            Return _TimeoutProp
        End Get
    End Property
    Private _TimeoutProp As GenericProperty(Of Integer)

    ' TimeoutPage
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property TimeoutPage As GenericProperty(Of SmartSenseLayoutPageReference)
        Get
            Return _TimeoutPageProp
        End Get
    End Property
    Private _TimeoutPageProp As GenericProperty(Of SmartSenseLayoutPageReference)

    ' PreviousPage
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property PreviousPage As GenericProperty(Of SmartSenseLayoutPageReference)
        Get
            Return _PreviousPageProp
        End Get
    End Property
    Private _PreviousPageProp As GenericProperty(Of SmartSenseLayoutPageReference)

    ' NextPage
    <XmlRepresentation(XmlRepresentation.AsElement)>
    Public ReadOnly Property NextPage As GenericProperty(Of SmartSenseLayoutPageReference)
        Get
            Return _NextPageProp
        End Get
    End Property
    Private _NextPageProp As GenericProperty(Of SmartSenseLayoutPageReference)

#End Region

    Protected Overrides Sub InitializeProperties()
        ' The base properties are set up first, so this class's four properties are added after
        ' them.
        MyBase.InitializeProperties()
        ' Created without a default value, unlike the three page references and the page viewer's
        ' DefaultTimeout.
        _TimeoutProp = New GenericProperty(Of Integer)(Me, "Timeout")
        AddProperty(_TimeoutProp)
        ' Each reference property is handed its own new SmartSenseLayoutPageReference rather than
        ' one shared object.
        _TimeoutPageProp = New GenericProperty(Of SmartSenseLayoutPageReference)(Me, "TimeoutPage", New SmartSenseLayoutPageReference())
        AddProperty(_TimeoutPageProp)
        _PreviousPageProp = New GenericProperty(Of SmartSenseLayoutPageReference)(Me, "PreviousPage", New SmartSenseLayoutPageReference())
        AddProperty(_PreviousPageProp)
        _NextPageProp = New GenericProperty(Of SmartSenseLayoutPageReference)(Me, "NextPage", New SmartSenseLayoutPageReference())
        AddProperty(_NextPageProp)
        ' Called once, after all four properties have been registered.
        Save()
    End Sub

End Class
