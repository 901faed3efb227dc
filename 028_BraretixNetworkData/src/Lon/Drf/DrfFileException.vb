Imports System.Runtime.Serialization

Namespace Lon.Drf
    ''' <summary>
    ''' Represents the exceptions regarding Data Resource Files (DRF for short) related exceptions. E.g.: Invalid data is given.
    ''' </summary>
    <Serializable()>
    Friend Class DrfFileException
        Inherits Exception

#Region " Property Filename "

        ''' <summary>
        ''' No constructor sets Filename, Scope or ProgramId. The thrower assigns them after
        ''' construction, and unset values stay Nothing or the default scope.
        ''' </summary>
        Private _Filename As String

        ''' <summary>
        ''' Filename where the exception occured.
        ''' </summary>
        Public Property Filename() As String
            Get
                Return _Filename
            End Get
            Set(value As String)
                _Filename = value
            End Set
        End Property

#End Region


#Region " Property Scope "

        Private _Scope As FileScope

        ''' <summary>
        ''' Scope of the file where the exception occured.
        ''' </summary>
        Public Property Scope() As FileScope
            Get
                Return _Scope
            End Get
            Set(value As FileScope)
                _Scope = value
            End Set
        End Property

#End Region

#Region " Property Program Id "

        ''' <summary>
        ''' The program id is stored as text, not as a ProgramIdInfo.
        ''' </summary>
        Private _ProgramId As String

        ''' <summary>
        ''' ProgramId of the file where the exception occured.
        ''' </summary>
        Public Property ProgramId() As String
            Get
                Return _ProgramId
            End Get
            Set(value As String)
                _ProgramId = value
            End Set
        End Property

#End Region

#Region " Ctors "

        ''' <summary>
        ''' Constructs a <see cref="DrfFileException" /> instance.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="DrfFileException" /> instance.
        ''' </summary>
        ''' <param name="message">The message that describes the error.</param>
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="DrfFileException" /> instance.
        ''' </summary>
        ''' <param name="info">A <see cref="System.Runtime.Serialization.SerializationInfo"/> that contains the information necessary to serialize the <see cref="DrfFileException"/>.</param>
        ''' <param name="context">A <see cref="System.Runtime.Serialization.StreamingContext"/> that contains the context for the serialization.</param>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            ' This constructor is Public here, while DrfException keeps its serialization
            ' constructor Protected. It rebuilds the base exception data only.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="DrfFileException" /> instance.
        ''' </summary>
        ''' <param name="message">The message that describes the error.</param>
        ''' <param name="innerException">The <see cref="Exception" /> that is the cause of the current exception, or Nothing if no inner exception is specified.</param>
        Public Sub New(message As String, innerException As Exception)
            ' The causing exception is kept as InnerException; Filename, Scope and ProgramId still
            ' have to be assigned separately.
            MyBase.New(message, innerException)
        End Sub

#End Region
    End Class
End Namespace
