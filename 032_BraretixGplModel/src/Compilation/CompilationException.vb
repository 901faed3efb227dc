' Defines an ApplicationException raised when compilation fails. It can carry the
' CompilationOutput of the failed run, exposed read-only. Only the constructor taking a message
' and an output stores it. After any other constructor, CompilationOutput is Nothing.
Namespace Compilation
    ''' <summary>
    ''' An exception raised if the compilation fails.
    ''' </summary>
    <Serializable()> _
    Public Class CompilationException
        Inherits ApplicationException

#Region "Properties"

        Public ReadOnly Property CompilationOutput() As CompilationOutput
            Get
                Return m_CompilationOutput
            End Get
        End Property
        Private m_CompilationOutput As CompilationOutput

#End Region

#Region "Constructors"

        Public Sub New()
            ' Default constructor
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                          ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' Use this overload when callers need the failed run's errors and results, reachable
        ''' through the CompilationOutput property.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal compilationOutput As CompilationOutput)
            MyBase.New(message)

            m_CompilationOutput = compilationOutput
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

#End Region

    End Class
End Namespace
