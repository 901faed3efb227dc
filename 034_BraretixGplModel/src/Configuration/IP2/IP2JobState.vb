' Job state for the IP2 platform, built on the BACnet IP job state. It adds Description and Status
' properties and derives the inherited Type and Running values from Name and Status whenever those
' change. IP2JobStateJsonReader reads the job from JSON. Its attribute points to
' IP2JobStateJsonAttributeProvider, which hides Type and Running and maps the remaining properties
' to lowercase JSON names.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2

<ObjectJsonReader(GetType(IP2JobStateJsonReader))>
Public Class IP2JobState
    Inherits BacnetIPJobState

    Public Overrides ReadOnly Property Name As Braretix.Shared.Properties.GenericProperty(Of String)
        Get
            Return MyBase.Name
        End Get
    End Property

    Public ReadOnly Property Description As Braretix.Shared.Properties.GenericProperty(Of String)
        Get
            Return CType(Me.Properties("Description"), GenericProperty(Of String))
        End Get
    End Property

    Public ReadOnly Property Status As Braretix.Shared.Properties.GenericProperty(Of IP2JobStatus)
        Get
            Return CType(Me.Properties("Status"), GenericProperty(Of IP2JobStatus))
        End Get
    End Property

    ''' <summary>
    ''' Both properties are added after the base properties, so they are found by name through
    ''' Properties.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        MyBase.AddProperty(New GenericProperty(Of String)(Me,
                                                          "Description"))

        MyBase.AddProperty(New GenericProperty(Of IP2JobStatus)(Me,
                                                          "Status"))
    End Sub

    ''' <summary>
    ''' A Name change is copied into Type. A Status change sets Running True for Idle, Waiting or
    ''' Running and False for any other status. The derived values are set before the base handler
    ''' runs.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
        If e.Property Is Me.Name Then
            Me.Type.Value = Me.Name.Value
        ElseIf e.Property Is Me.Status Then
            Me.Running.Value = Me.Status.Value = IP2JobStatus.Idle OrElse
                                Me.Status.Value = IP2JobStatus.Waiting OrElse
                                Me.Status.Value = IP2JobStatus.Running
        End If

        MyBase.OnPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Diagnostic text listing the current value of each job property.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"Job Type={Me.Type.Value} Description={Me.Description.Value} Status={Me.Status.Value} Running={Me.Running.Value} Progress={Me.Progress.Value} Cancelable={Me.Cancelable.Value}"
    End Function
End Class

#Region "Json Serialization"

Public Class IP2JobStateJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

#Region "ObjectAttributeProvider"

    ''' <summary>
    ''' Accepts IP2JobState and any subclass.
    ''' </summary>
    Public Overrides Function CanProvide(objectType As System.Type) As Boolean
        Return GetType(IP2JobState).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer,
                                                 propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        MyBase.GetPropertiesAttributes(container,
                                       propertyAttributes)
        Dim job = TryCast(container, IP2JobState)
        If job IsNot Nothing Then
            ' Type and Running are computed by OnPropertyChanged from Name and Status, so they are
            ' hidden from JSON.
            propertyAttributes.AddAttribute(job.Type, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(job.Running, New JsonVisibleAttribute(False))

            propertyAttributes.AddAttribute(job.Name, New JsonPropertyNameAttribute("name"))
            propertyAttributes.AddAttribute(job.Description, New JsonPropertyNameAttribute("description"))
            propertyAttributes.AddAttribute(job.Status, New JsonPropertyNameAttribute("status"))
            propertyAttributes.AddAttribute(job.Progress, New JsonPropertyNameAttribute("progress"))
            ' The JSON key is spelled "cancellable" while the property is Cancelable, so the key
            ' must match the incoming data as written here.
            propertyAttributes.AddAttribute(job.Cancelable, New JsonPropertyNameAttribute("cancellable"))
        End If
    End Sub
#End Region
End Class

''' <summary>
''' The attribute ties this reader to the provider above. The typed ObjectToRead casts the base
''' object with CType, so an object of another type raises InvalidCastException.
''' </summary>
<ObjectAttributeProvider(GetType(IP2JobStateJsonAttributeProvider))>
Public Class IP2JobStateJsonReader
    Inherits ComponentJsonReader

    Public Overloads Property ObjectToRead As IP2JobState
        Get
            Return CType(MyBase.ObjectToRead, IP2JobState)
        End Get
        Set(value As IP2JobState)
            MyBase.ObjectToRead = value
        End Set
    End Property

    ''' <summary>
    ''' Reads IP2JobState and any subclass.
    ''' </summary>
    Public Overrides Function CanRead(objectType As System.Type) As Boolean
        Return GetType(IP2JobState).IsAssignableFrom(objectType)
    End Function
End Class
#End Region
End Namespace
