' Defines an exception that carries a message, an optional inner exception and an optional image
' file path, the path being held only in this instance's field.
Namespace Lon
<Serializable()>
Public Class InvalidImageFileException
	Inherits Exception

    ''' <summary>
    ''' Empty unless a constructor taking a path is used. The serialization constructor does not
    ''' restore it.
    ''' </summary>
    Private m_ImageFilePath As String = String.Empty

    Public ReadOnly Property ImageFilePath()
        Get
            Return Me.m_ImageFilePath
        End Get
    End Property

    ''' <summary>
    ''' Leaves the message to the base Exception default and the path empty.
    ''' </summary>
    Public Sub New()
    End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

    ''' <summary>
    ''' A Nothing path is stored as given, so ImageFilePath can then return Nothing rather than an
    ''' empty string.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal imageFilePath As String)
        MyBase.New(message)
        Me.m_ImageFilePath = imageFilePath
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(ByVal message As String, ByVal imageFilePath As String, ByVal inner As Exception)
        MyBase.New(message, inner)
        Me.m_ImageFilePath = imageFilePath
    End Sub

	Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
	End Sub
End Class
End Namespace
