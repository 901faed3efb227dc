' Event data for a binding's Error event; it adds the recorded BindingError to the binding held by
' the base class.
Namespace Bindings
Public Class BindingErrorEventArgs
    Inherits BindingEventArgs

#Region " Instance Data "
    Private m_Error As BindingError
#End Region

    Public ReadOnly Property [Error] As BindingError
        Get
            Return m_Error
        End Get
    End Property

    Public Sub New(ByVal binding As IBinding, ByVal [error] As BindingError)
        MyBase.New(binding)
        m_Error = [error]
    End Sub
End Class
End Namespace
