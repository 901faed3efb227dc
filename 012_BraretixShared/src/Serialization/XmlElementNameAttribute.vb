Namespace Serialization
''' <summary>
''' Indicates a tag name to use for the specific element into the formatted Xml.
''' </summary>
<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
Public Class XmlElementNameAttribute
    Inherits Attribute

    Private m_Name As String
    Public ReadOnly Property Name As String
        Get
            Return Me.m_Name
        End Get
    End Property

    Public Sub New(name As String)
        Me.m_Name = name
    End Sub
End Class
End Namespace
