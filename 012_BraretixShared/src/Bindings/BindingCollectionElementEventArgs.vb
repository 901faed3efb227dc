Namespace Bindings
''' <summary>
''' Carries the binding an event refers to. The element cannot change after construction.
''' </summary>
Public Class BindingCollectionElementEventArgs
    Inherits EventArgs

#Region " Instance Data "
    Private m_Element As IBinding
#End Region

    ''' <summary>
    ''' The binding object associated to the event.
    ''' </summary>
    Public ReadOnly Property Element As IBinding
        Get
            Return m_Element
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new <see cref="BindingCollectionElementEventArgs"/> object.
    ''' </summary>
    ''' <param name="element">The binding object associated to the event.</param>
    Public Sub New(ByVal element As IBinding)
        m_Element = element
    End Sub
End Class
End Namespace
