' Event data that carries one displayable object, set once in the constructor and read back
' through Object.
Namespace ObjectTree
Public Class DisplayableObjectEventArgs
  Inherits EventArgs

  Private m_Object As IDisplayableObject

  Public ReadOnly Property [Object] As IDisplayableObject
    Get
      Return m_Object
    End Get
  End Property

  Public Sub New(ByVal obj As IDisplayableObject)
    m_Object = obj
  End Sub

End Class
End Namespace
