Option Strict On
Option Explicit On 
Option Infer Off

''' <summary>
''' The exception thrown when two layout components are attributed the same identifier. 
''' </summary>
Public Class SmartSenseLayoutDuplicateIdException
    Inherits Exception

    ''' <summary>
    ''' Creates a new <see cref="SmartSenseLayoutDuplicateIdException"/> instance. 
    ''' </summary>
    ''' <param name="id">The duplicate identifier.</param>
    Public Sub New(ByVal id As Integer)
        MyBase.New()
        _Id = id
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="SmartSenseLayoutDuplicateIdException"/> instance. 
    ''' </summary>
    ''' <param name="id">The duplicate identifier.</param>
    ''' <param name="message">The exception message.</param>
    Public Sub New(ByVal id As Integer, ByVal message As String)
        MyBase.New(message)
        _Id = id
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="SmartSenseLayoutDuplicateIdException"/> instance.
    ''' </summary>
    ''' <param name="id">The duplicate identifier.</param>
    ''' <param name="message">The exception message.</param>
    ''' <param name="innerException">The inner exception.</param>
    Public Sub New(ByVal id As Integer, ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        _Id = id
    End Sub

    ''' <summary>
    ''' Gets the duplicate identifier. 
    ''' </summary>
    Public ReadOnly Property Id As Integer
        Get
            Return _Id
        End Get
    End Property
    Private _Id As Integer

End Class
