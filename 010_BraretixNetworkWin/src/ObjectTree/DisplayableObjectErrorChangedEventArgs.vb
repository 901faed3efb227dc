' Event data for an object whose error message changed, holding the message before and after the
' change, both fixed at construction.
Namespace ObjectTree

  Public Class DisplayableObjectErrorChangedEventArgs
    Inherits DisplayableObjectEventArgs

    Private m_OldErrorMessage As String
    Public ReadOnly Property OldErrorMessage() As String
      Get
        Return m_OldErrorMessage
      End Get
    End Property

    Private m_NewErrorMessage As String
    Public ReadOnly Property NewErrorMessage() As String
      Get
        Return m_NewErrorMessage
      End Get
    End Property

    ''' <summary>
    ''' The object goes to the base event data, and the two messages are stored as given, including
    ''' Nothing, with no check.
    ''' </summary>
    Public Sub New(ByVal obj As IDisplayableObject, ByVal oldErrorMessage As String, ByVal newErrorMessage As String)
      MyBase.New(obj)

      m_OldErrorMessage = oldErrorMessage
      m_NewErrorMessage = newErrorMessage
    End Sub

  End Class

End Namespace
