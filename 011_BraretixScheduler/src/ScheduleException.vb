''' <summary>
''' Scheudle Exception that is used in this namespace. See ScheduleException Constructor for details on using this class when throwing an exception.
''' </summary>
Public Class ScheduleException
    Inherits Exception

    ''' <summary>
    ''' Standard Exception with Description
    ''' </summary>
    ''' <param name="value">String that describes the exception.</param>
    Public Sub New(ByVal value As String)
        MyBase.New(value)
    End Sub

    ''' <summary>
    ''' Exception created with inner exception, typically as a result of catching an underlying exception.
    ''' </summary>
    Public Sub New(ByVal value As String, ByVal ex As Exception)
        ' Keeps the caught exception as InnerException, so its message and stack trace stay
        ' available to handlers.
        MyBase.New(value, ex)
    End Sub

End Class
