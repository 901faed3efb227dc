Namespace Bindings
''' <summary>
''' Contains information relative to the <see cref="IBindingTarget"/> value change event.
''' </summary>
Public Class BindingTargetValueChangedEventArgs
    Inherits BindingTargetEventArgs

#Region " Instance Data "
    ''' <summary>
    ''' Both values are stored exactly as given, so they may be equal or Nothing. Nothing in this
    ''' class compares them.
    ''' </summary>
    Private m_OldValue, m_NewValue As Object
#End Region

    ''' <summary>
    ''' The old object value.
    ''' </summary>
    Public ReadOnly Property OldValue As Object
        Get
            Return m_OldValue
        End Get
    End Property

    ''' <summary>
    ''' The new object value.
    ''' </summary>
    Public ReadOnly Property NewValue As Object
        Get
            Return m_NewValue
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new <see cref="BindingTargetValueChangedEventArgs"/> object.
    ''' </summary>
    ''' <param name="bindingTarget">The target object associated to the event.</param>
    ''' <param name="oldValue">The target object old value.</param>
    ''' <param name="newValue">The target object new value.</param>
    Public Sub New(ByVal bindingTarget As IBindingTarget, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.New(bindingTarget)
        m_OldValue = oldValue
        m_NewValue = newValue
    End Sub
End Class
End Namespace
