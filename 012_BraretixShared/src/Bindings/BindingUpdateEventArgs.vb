Namespace Bindings
''' <summary>
''' Contains information relative to the <see cref="IBinding"/> update event.
''' </summary>
Public Class BindingUpdateEventArgs
    Inherits BindingEventArgs

#Region " Instance Data "
    ''' <summary>
    ''' Binding raises this only after a successful update, so there Direction is never None.
    ''' </summary>
    Private m_Direction As BindingUpdateDirection
#End Region

    ''' <summary>
    ''' The update direction.
    ''' </summary>
    Public ReadOnly Property Direction As BindingUpdateDirection
        Get
            Return m_Direction
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new <see cref="BindingUpdateEventArgs"/> object.
    ''' </summary>
    ''' <param name="binding">The binding object associated to the event.</param>
    ''' <param name="direction">The update direction.</param>
    Public Sub New(ByVal binding As IBinding, ByVal direction As BindingUpdateDirection)
        MyBase.New(binding)
        m_Direction = direction
    End Sub
End Class
End Namespace
