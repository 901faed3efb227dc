' Represents the state of a job as a component, stored as a "Job" element and read back through
' ComponentXmlReader. It exposes progress, type, a cancelable flag and a running flag, each
' registered by key in InitializeProperties and fetched by the same key in its getter.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml

Namespace Configuration.IP
    <XmlElementName("Job")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    Public Class BacnetIPJobState
        Inherits Component

        ''' <summary>
        ''' Name is overridden only to attach attributes that keep it out of the XML and out of the
        ''' property browser; the value still comes from the base.
        ''' </summary>
        <XmlVisible(False)>
        <System.ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        Public ReadOnly Property Progress As GenericProperty(Of Integer)
            Get
                Return Properties("Progress")
            End Get
        End Property

        Public ReadOnly Property Type As GenericProperty(Of String)
            Get
                Return Properties("Type")
            End Get
        End Property

        Public ReadOnly Property Cancelable As GenericProperty(Of Boolean)
            Get
                Return Properties("Cancelable")
            End Get
        End Property

        Public ReadOnly Property Running As GenericProperty(Of Boolean)
            Get
                Return Properties("Running")
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            AddProperty(New GenericProperty(Of Integer)(Me, "Progress"))
            AddProperty(New GenericProperty(Of String)(Me, "Type"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "Cancelable"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "Running"))
        End Sub

        ''' <summary>
        ''' Gives a one-line summary; with type X, running True, progress 40 and cancelable False it
        ''' returns "Job Type=X Running=True Progress=40 Cancelable=False".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return $"Job Type={Type.Value} Running={Running.Value} Progress={Progress.Value} Cancelable={Cancelable.Value}"
        End Function
    End Class
End Namespace
