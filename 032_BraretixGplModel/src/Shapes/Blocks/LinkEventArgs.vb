' Four event argument classes, each carrying the Link being created or removed. The "-ing" classes
' inherit CancelEventArgs, so a handler can set Cancel before the change. The "-ed" classes
' inherit plain EventArgs and only report a change that has already happened.
Imports Braretix.Gpl.Model.Shapes.Links

Namespace Shapes.Blocks
    Public Class LinkRemovedEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' Set once by the constructor and exposed read-only through Link.
        ''' </summary>
        Private m_Link As Link
        Public ReadOnly Property Link() As Link
            Get
                Return Me.m_Link
            End Get
        End Property

        Public Sub New(ByVal link As Link)
            Me.m_Link = link
        End Sub
    End Class

    ''' <summary>
    ''' The Cancel flag comes from CancelEventArgs; this class only adds the link.
    ''' </summary>
    Public Class LinkRemovingEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_Link As Link
        Public ReadOnly Property Link() As Link
            Get
                Return Me.m_Link
            End Get
        End Property

        Public Sub New(ByVal link As Link)
            Me.m_Link = link
        End Sub
    End Class

    Public Class LinkCreatedEventArgs
        Inherits System.EventArgs

        Private m_Link As Link
        Public ReadOnly Property Link() As Link
            Get
                Return Me.m_Link
            End Get
        End Property

        Public Sub New(ByVal link As Link)
            Me.m_Link = link
        End Sub
    End Class

    Public Class LinkCreatingEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_Link As Link

        Public Sub New(ByVal link As Link)
            Me.m_Link = link
        End Sub

        Public ReadOnly Property Link() As Link
            Get
                Return Me.m_Link
            End Get
        End Property
    End Class
End Namespace
