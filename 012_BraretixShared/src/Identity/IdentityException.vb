' Exception raised by the identity code for key conflicts and exhausted key numbering. The
' parameterless form uses a generic message.
Namespace Identity
Public Class IdentityException
    Inherits Exception

Public Sub New()
    MyBase.New("Identity exception")
End Sub

Public Sub New(message As String)
    MyBase.New(message)
End Sub

Public Sub New(message As String, innerException As Exception)
    MyBase.New(message, innerException)
End Sub
End Class
End Namespace
