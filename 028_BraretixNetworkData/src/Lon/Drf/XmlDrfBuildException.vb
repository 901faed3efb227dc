Imports System.Runtime.Serialization

Namespace Lon.Drf
    ''' <summary>
    ''' Represents the exceptions of Data Resource Files (DRF for short) Schema Conversion from Xsd to an intermediate format file (ifx) used by Lon Builder.
    ''' </summary>
    <Serializable()>
    Friend Class XmlDrfBuildException
        Inherits AggregateException

#Region " Ctors "

        ''' <summary>
        ''' Constructs a new instance of <see cref="XmlDrfBuildException"/>.
        ''' </summary>
        Public Sub New()
            ' InnerExceptions is empty, and the base default message is used.
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Constructs a new instance of <see cref="XmlDrfBuildException"/> with a reference to the inner exceptions that are the cause of this exception.
        ''' </summary>
        ''' <param name="innerExceptions">The exceptions that are the cause of the current <see cref="System.AggregateException"/> exception.</param>
        Public Sub New(ByVal innerExceptions As IEnumerable(Of Exception))
            ' AggregateException throws ArgumentNullException for a Nothing sequence and
            ' ArgumentException if any element is Nothing.
            MyBase.New(innerExceptions)
        End Sub

        ''' <summary>
        ''' Constructs a new instance of <see cref="XmlDrfBuildException"/> with a reference to the inner exception that is the cause of this exception.
        ''' </summary>
        ''' <param name="innerException">The exceptions that are the cause of the current <see cref="System.AggregateException"/> exception.</param>
        Public Sub New(ByVal innerException As Exception)
            ' The single exception is wrapped in a one-element array so that it appears in
            ' InnerExceptions. A Nothing innerException makes the base constructor throw
            ' ArgumentException.
            MyBase.New(New Exception() {innerException})
        End Sub
        ''' <summary>
        ''' Constructs a new instance of <see cref="XmlDrfBuildException"/> with a specified error message.
        ''' </summary>
        ''' <param name="message">The error message that explains the reason for the exception.</param>
        Public Sub New(ByVal message As String)
            ' InnerExceptions is empty with this constructor.
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' Constructs a new instance of <see cref="XmlDrfBuildException"/> class with serialized data.
        ''' </summary>
        ''' <param name="info">The <see cref="System.Runtime.Serialization.SerializationInfo"/> that holds the serialized object data about the exception being thrown.</param>
        ''' <param name="context">The <see cref="System.Runtime.Serialization.StreamingContext"/> that contains contextual information about the source or destination.</param>
        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' This constructor is Public, so serialization code can call it without a subclass.
            MyBase.New(info, context)
        End Sub
        ''' <summary>
        ''' Constructs a new instance of the <see cref="XmlDrfBuildException"/> class with a reference to the inner exceptions that are the cause of this exception.
        ''' </summary>
        ''' <param name="message">The error message that explains the reason for the exception.</param>
        ''' <param name="innerExceptions">The exceptions that are the cause of the current <see cref="System.AggregateException"/> exception.</param>
        Public Sub New(ByVal message As String, ByVal innerExceptions As IEnumerable(Of Exception))
            ' The message replaces the default one, and the same null rules apply as for the
            ' sequence-only overload.
            MyBase.New(message, innerExceptions)
        End Sub

        ''' <summary>
        ''' Constructs a new instance of the <see cref="XmlDrfBuildException"/> class with a reference to the inner exceptions that are the cause of this exception.
        ''' </summary>
        ''' <param name="message">The error message that explains the reason for the exception.</param>
        ''' <param name="innerExceptions">The exceptions that are the cause of the current <see cref="System.AggregateException"/> exception.</param>
        Public Sub New(ByVal message As String, ByVal ParamArray innerExceptions() As Exception)
            ' ParamArray lets callers list the causes inline. The same null rules apply as for the
            ' sequence overload.
            MyBase.New(message, innerExceptions)
        End Sub

#End Region

    End Class
End Namespace
