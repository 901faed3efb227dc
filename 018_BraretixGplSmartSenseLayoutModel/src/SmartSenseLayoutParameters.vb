' Component that holds layout-wide integer Width and Height values. Both are created in
' InitializeProperties and written as XML attributes. Name is hidden from XML and from property
' browsing. The owning layout is found through the owner chain and exposed through
' ILayoutOwnedObject.
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

<ObjectXmlWriter(GetType(SmartSenseLayoutParametersXmlWriter))>
Public Class SmartSenseLayoutParameters
    Inherits Component
    Implements ILayoutParameters

#Region "Members"

    ''' <summary>
    ''' Assigned only in InitializeProperties; the getters return these fields as they stand.
    ''' </summary>
    Private m_WidthProp As GenericProperty(Of Integer)
    Private m_HeightProp As GenericProperty(Of Integer)

#End Region

#Region "Properties"

    Public ReadOnly Property Layout As SmartSenseLayout
        Get
            Return Me.NearestOwner(Of SmartSenseLayout)()
        End Get
    End Property

    ''' <summary>
    ''' Hidden from XML output and from the designer's property browser.
    ''' </summary>
    <XmlVisible(False)>
    <System.ComponentModel.Browsable(False)>
    Overrides ReadOnly Property [Name] As Braretix.Shared.Properties.GenericProperty(Of String)
        Get
            Return MyBase.Name
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    ReadOnly Property Width As GenericProperty(Of Integer)
        Get
            Return Me.m_WidthProp
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    ReadOnly Property Height As GenericProperty(Of Integer)
        Get
            Return Me.m_HeightProp
        End Get
    End Property

#End Region

#Region " Ctor "

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Protected constructor used while deserializing this instance or inherited instance.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub


#End Region

#Region "Protected Methods"

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' NameOf keeps the registered property name the same as the public property name.
        Me.m_WidthProp = New GenericProperty(Of Integer)(Me, NameOf(Width))
        AddProperty(Me.m_WidthProp)

        Me.m_HeightProp = New GenericProperty(Of Integer)(Me, NameOf(Height))
        AddProperty(Me.m_HeightProp)

        Save()
    End Sub

    ''' <summary>
    ''' Explicit implementation that forwards to the typed Layout property.
    ''' </summary>
    Private ReadOnly Property ILayoutOwnedObject_Layout As ILayout Implements ILayoutOwnedObject.Layout
        Get
            Return Me.Layout
        End Get
    End Property

#End Region

End Class
