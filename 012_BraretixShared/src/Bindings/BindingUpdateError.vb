' Binding error that also records the direction of the failed copy; Binding.UpdateValue creates
' one when copying between source and target throws, before rethrowing.
Namespace Bindings
''' <summary>
''' Represents a binding error.
''' </summary>
Public Class BindingUpdateError
    Inherits BindingError

#Region " Instance Data "
    Private m_Direction As BindingUpdateDirection
#End Region

    Public ReadOnly Property Direction As BindingUpdateDirection
        Get
            Return m_Direction
        End Get
    End Property

    Public Sub New(ByVal direction As BindingUpdateDirection, ByVal message As String, ByVal ex As Exception)
        MyBase.New(message, ex)
        m_Direction = direction
    End Sub
End Class
End Namespace
