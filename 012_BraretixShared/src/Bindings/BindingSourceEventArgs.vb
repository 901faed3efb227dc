Namespace Bindings
''' <summary>
''' Contains information relative to the <see cref="IBindingSource"/> event.
''' </summary>
Public Class BindingSourceEventArgs
    Inherits EventArgs

#Region " Instance Data "
    ''' <summary>
    ''' Base for source events. The source is fixed at construction and cannot change afterwards.
    ''' </summary>
    Private m_BindingSource As IBindingSource
#End Region

    ''' <summary>
    ''' The source object associated to the event.
    ''' </summary>
    Public ReadOnly Property BindingSource As IBindingSource
        Get
            Return m_BindingSource
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new <see cref="BindingSourceEventArgs"/> object.
    ''' </summary>
    ''' <param name="bindingSource">The source object associated to the event.</param>
    Public Sub New(ByVal bindingSource As IBindingSource)
        m_BindingSource = bindingSource
    End Sub
End Class
End Namespace
