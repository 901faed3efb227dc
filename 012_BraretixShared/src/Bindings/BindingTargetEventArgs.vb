Namespace Bindings
''' <summary>
''' Contains information relative to the <see cref="IBindingTarget"/> event.
''' </summary>
Public Class BindingTargetEventArgs
    Inherits EventArgs

#Region " Instance Data "
    ''' <summary>
    ''' Base for target events. The target is fixed at construction and cannot change afterwards.
    ''' </summary>
    Private m_BindingTarget As IBindingTarget
#End Region

    ''' <summary>
    ''' The target object associated to the event.
    ''' </summary>
    Public ReadOnly Property BindingTarget As IBindingTarget
        Get
            Return m_BindingTarget
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new <see cref="BindingTargetEventArgs"/> object.
    ''' </summary>
    ''' <param name="bindingTarget">The target object associated to the event.</param>
    Public Sub New(ByVal bindingTarget As IBindingTarget)
        m_BindingTarget = bindingTarget
    End Sub
End Class
End Namespace
