' Carries the displayable objects whose selection is requested; the constructor copies any number
' of them, in order, into a list that handlers can read.
Namespace ObjectTree
Public Class SelectionRequestedEventArgs
    Inherits EventArgs

    Private m_Objects As New List(Of IDisplayableObject)
    Public ReadOnly Property Objects As List(Of IDisplayableObject)
        Get
            Return m_Objects
        End Get
    End Property
    Public Sub New(ByVal ParamArray objects() As IDisplayableObject)
        m_Objects.AddRange(objects)
    End Sub

End Class
End Namespace
