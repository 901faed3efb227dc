Namespace Platforms

    ''' <summary>
    ''' Exceptions that indicates a limitation on how a device should be used.
    ''' </summary>
    <Serializable()> _
    Public Class DeviceRequirementException
        Inherits Exception

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceRequirementException"/> class.
        ''' </summary>
        ''' <param name="info">The <see cref="SerializationInfo"/> that holds the serialized
        ''' object data about the exception being thrown.</param>
        ''' <param name="context">The <see cref="StreamingContext"/> that contains contextual
        ''' information about the source or destination.</param>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, _
                          context As Runtime.Serialization.StreamingContext)
            ' Deserialization constructor that the Serializable attribute depends on; it is
            ' protected so only the runtime and derived exception classes call it.
            MyBase.New(info, context)

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceRequirementException"/> class with a 
        ''' specified error message.
        ''' </summary>
        ''' <param name="message">The message that describes the error.</param>
        Public Sub New(message As String)
            ' Use this overload when no other exception caused the requirement failure.
            MyBase.New(message)

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceRequirementException"/> class with a 
        ''' specified error message and a reference to the inner exception that is the cause of this
        ''' exception.
        ''' </summary>
        ''' <param name="message">The message that describes the error.</param>
        ''' <param name="innerException">The exception that is the cause of the current exception. If 
        ''' the innerException parameter is not a null reference, the current exception is raised in a
        ''' catch block that handles the inner exception.</param>
        Public Sub New(message As String, _
                       innerException As Exception)
            ' Keeps the causing exception as InnerException, so its stack trace survives when this
            ' exception is rethrown up to the caller.
            MyBase.New(message, _
                       innerException)

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceRequirementException"/> class.
        ''' </summary>
        Public Sub New()
            ' Keeps the standard set of exception constructors; the message is then the default
            ' one supplied by Exception.
            MyBase.New

        End Sub

#End Region

    End Class

End Namespace
