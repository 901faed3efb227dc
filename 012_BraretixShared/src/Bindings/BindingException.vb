' Exception for binding failures that keeps the source and target involved, so handlers can tell
' which pair failed. The constructors follow those of Exception, adding a message and then an
' inner exception, and each stores both endpoints.
Namespace Bindings
Public Class BindingException
    Inherits Exception

#Region " Instance Data "
    Private m_BindingSource As IBindingSource
    Private m_BindingTarget As IBindingTarget
#End Region

    Public ReadOnly Property BindingSource As IBindingSource
        Get
            Return m_BindingSource
        End Get
    End Property

    Public ReadOnly Property BindingTarget As IBindingTarget
        Get
            Return m_BindingTarget
        End Get
    End Property


    Public Sub New(ByVal source As IBindingSource, ByVal target As IBindingTarget)
        m_BindingSource = source
        m_BindingTarget = target
    End Sub

    Public Sub New(ByVal source As IBindingSource, ByVal target As IBindingTarget, ByVal message As String)
        MyBase.New(message)
        m_BindingSource = source
        m_BindingTarget = target
    End Sub

    ''' <summary>
    ''' Binding.Bind uses this form to wrap any non-binding exception raised while binding.
    ''' </summary>
    Public Sub New(ByVal source As IBindingSource, ByVal target As IBindingTarget, ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        m_BindingSource = source
        m_BindingTarget = target
    End Sub
End Class
End Namespace
