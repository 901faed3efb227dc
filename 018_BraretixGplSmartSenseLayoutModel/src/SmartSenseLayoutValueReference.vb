Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

''' <summary>
''' Points at the value register a control is bound to, by its index. It is written inside the
''' element of the property holding it, as an Index child; -1 means none.
''' </summary>
Public Class SmartSenseLayoutValueReference
    Inherits Component

#Region "Members"

    Private m_IndexProp As GenericProperty(Of Integer)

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

    ReadOnly Property Index As GenericProperty(Of Integer)
        Get
            Return Me.m_IndexProp
        End Get
    End Property

#End Region

#Region " Ctor "

    Public Sub New()
    End Sub

    Public Sub New(index As Integer)
        Me.m_IndexProp.Value = index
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

        Me.m_IndexProp = New GenericProperty(Of Integer)(Me, NameOf(Index), -1)
        AddProperty(Me.m_IndexProp)

        Save()
    End Sub

#End Region

End Class
