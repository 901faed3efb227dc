Namespace Bindings
''' <summary>
''' Represents a binding error.
''' </summary>
Public Class BindingError

#Region " Instance Data "
    ''' <summary>
    ''' Both values are fixed at construction. Binding stores the error as LastError and passes it
    ''' through the Error event.
    ''' </summary>
    Private m_Message As String
    Private m_Exception As Exception
#End Region

    ''' <summary>
    ''' The error message.
    ''' </summary>
    Public ReadOnly Property Message As String
        Get
            Return m_Message
        End Get
    End Property

    ''' <summary>
    ''' The error.
    ''' </summary>
    Public ReadOnly Property Exception As Exception
        Get
            Return m_Exception
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new <see cref="BindingError"/> object.
    ''' </summary>
    ''' <param name="message">The error message.</param>
    ''' <param name="ex">The error.</param>
    Public Sub New(ByVal message As String, ByVal ex As Exception)
        m_Message = message
        m_Exception = ex
    End Sub
End Class
End Namespace
