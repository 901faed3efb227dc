Namespace Runtime

  ''' <summary>
  ''' Provides event arguments that carry an exception.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class ErrorEventArgs
    Inherits EventArgs

#Region " Methods "

#Region " Properties "

    ''' <summary>
    ''' Gets the exception carried by the event.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property [Error]() As System.Exception
      Get
        ' Read-only after construction.
        Return m_Error
      End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates an instance of <see cref="ErrorEventArgs"/> 
    ''' </summary>
    ''' <param name="error"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal [error] As System.Exception)
      ' The exception is stored as given, including Nothing.
      Me.m_Error = [error]
    End Sub

#End Region

#End Region

#Region " Fields "

    Private m_Error As System.Exception

#End Region

  End Class

End Namespace
