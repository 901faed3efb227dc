' Event data naming the binding that raised the event; derived argument types add an error or an
' update direction.
Namespace Bindings
Public Class BindingEventArgs
    Inherits EventArgs

#Region " Instance Data "
    Private m_Binding As IBinding
#End Region

    Public ReadOnly Property Binding As IBinding
        Get
            Return m_Binding
        End Get
    End Property

    Public Sub New(ByVal binding As IBinding)
        m_Binding = binding
    End Sub
End Class
End Namespace
