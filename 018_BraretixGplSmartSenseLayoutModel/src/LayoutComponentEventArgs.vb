''' <summary>
''' Provides the component a component manager created or saw disposed.
''' </summary>
Public Class LayoutComponentEventArgs
    Inherits EventArgs

    Public Sub New(ByVal component As ILayoutComponent)
        _Component = component
    End Sub

    ''' <summary>
    ''' Gets the component.
    ''' </summary>
    Public ReadOnly Property Component As ILayoutComponent
        Get
            Return _Component
        End Get
    End Property
    Private _Component As ILayoutComponent

End Class
