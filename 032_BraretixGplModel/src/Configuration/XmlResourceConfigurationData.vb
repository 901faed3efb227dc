' Carries a resource's configuration as an XML string, the text counterpart of
' BinaryResourceConfigurationData, together with an opaque Context object.
Imports Braretix.Gpl.Model.Configuration


Namespace Configuration
    Public Class XmlResourceConfigurationData
        Implements IXmlResourceConfigurationData

        Public Property Context As Object Implements IXmlResourceConfigurationData.Context

        Public Property XmlData As String Implements IXmlResourceConfigurationData.XmlData


        Sub New()

        End Sub

        Sub New(xmlData As String)
            Me.XmlData = xmlData
        End Sub

        Public ReadOnly Property IsEmpty As Boolean Implements IXmlResourceConfigurationData.IsEmpty
            Get
                ' Empty when the string is Nothing or has no characters.
                Return String.IsNullOrEmpty(Me.XmlData)
            End Get
        End Property

    End Class

End Namespace
