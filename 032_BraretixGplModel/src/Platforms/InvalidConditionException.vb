' Declares two exception types that derive from InvalidConstraintException and pass their message,
' inner exception and serialization data straight to the base. DeviceNoInitialSetupException adds
' nothing else. InvalidConditionException also carries a read-only Title, which only its
' message-taking constructors set.
Imports System.Data
Imports System.Runtime.Serialization

Namespace Platforms
    <Serializable()>
    Public Class DeviceNoInitialSetupException
        Inherits InvalidConstraintException
        Public Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    <Serializable()>
    Public Class InvalidConditionException
        Inherits InvalidConstraintException

        Private m_Title As String
        Public ReadOnly Property Title() As String
            Get
                Return m_Title
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Only the base restores state here. m_Title is not read from info, so Title stays Nothing
        ''' after deserialization, just as it does after the parameterless constructor.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(message As String, ByVal title As String)
            MyBase.New(message)

            m_Title = title
        End Sub

        Public Sub New(message As String, ByVal title As String, innerException As Exception)
            MyBase.New(message, innerException)

            m_Title = title
        End Sub

    End Class
End Namespace
