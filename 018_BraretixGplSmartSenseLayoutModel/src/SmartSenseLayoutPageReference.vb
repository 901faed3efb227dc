Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

''' <summary>
''' Points at a page of the same layout by its component Id. It is written inside the element of
''' the property holding it, as a PageId attribute; -1 means no page.
''' </summary>
Public Class SmartSenseLayoutPageReference
    Inherits Component

#Region "Members"

    Private m_PageIdProp As GenericProperty(Of Integer)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Name is hidden from both the XML output and property browsers.
    ''' </summary>
    <XmlVisible(False)>
    <System.ComponentModel.Browsable(False)>
    Overrides ReadOnly Property [Name] As Braretix.Shared.Properties.GenericProperty(Of String)
        Get
            Return MyBase.Name
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    ReadOnly Property PageId As GenericProperty(Of Integer)
        Get
            Return Me.m_PageIdProp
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

#Region "Public Methods"

    ''' <summary>
    ''' Makes this reference point at the page; Nothing clears it.
    ''' </summary>
    Public Sub SetPage(page As SmartSenseLayoutPage)
        Me.m_PageIdProp.Value = If(page Is Nothing, -1, page.Id)
    End Sub

#End Region

#Region "Protected Methods"

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.m_PageIdProp = New GenericProperty(Of Integer)(Me, NameOf(PageId), -1)
        AddProperty(Me.m_PageIdProp)

        Save()
    End Sub

#End Region

End Class
