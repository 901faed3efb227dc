Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

''' <summary>
''' Points at an image set (standard or custom) by its id. It is written inside the element of
''' the property holding it, as an Id child; -1 means none.
''' </summary>
Public Class SmartSenseLayoutImageSetReference
    Inherits Component

#Region "Members"

    Private m_IdProp As GenericProperty(Of Integer)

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

    ReadOnly Property Id As GenericProperty(Of Integer)
        Get
            Return Me.m_IdProp
        End Get
    End Property

#End Region

#Region " Ctor "

    Public Sub New()
    End Sub

    Public Sub New(id As Integer)
        Me.m_IdProp.Value = id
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

        Me.m_IdProp = New GenericProperty(Of Integer)(Me, NameOf(Id), -1)
        AddProperty(Me.m_IdProp)

        Save()
    End Sub

#End Region

End Class
