' Defines the StartJob XML element, written by ComponentXmlWriter, which carries one string
' property, JobId.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP
    <XmlElementName("StartJob")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class BacnetIPJobStartResponse
        Inherits Component

        Public ReadOnly Property JobId As GenericProperty(Of String)
            Get
                Return Me.Properties("JobId")
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' The name registered here must match the "JobId" key that the JobId property looks
            ' up.
            AddProperty(New GenericProperty(Of String)(Me, "JobId"))
        End Sub

    End Class
End Namespace
