''' <summary>
''' An exception that can carry the ProjectProperties of the project it concerns, next to the usual
''' message and inner exception. Constructors without that argument leave ProjectProperties as
''' Nothing. The serialization constructor restores only the base Exception state, and the class
''' writes no extra data, so the field is Nothing after deserialization.
''' </summary>
<Serializable()> _
Public Class IncompatibleProjectVersionException
    Inherits Exception

    Private m_ProjectProperties As ProjectProperties
    Public ReadOnly Property ProjectProperties() As ProjectProperties
        Get
            Return Me.m_ProjectProperties
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)

    End Sub

    Public Sub New(ByVal message As String, ByVal projectProperties As ProjectProperties)
        MyBase.New(message)
        Me.m_ProjectProperties = projectProperties
    End Sub


    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String, ByVal projectProperties As ProjectProperties, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        Me.m_ProjectProperties = projectProperties
    End Sub

End Class
