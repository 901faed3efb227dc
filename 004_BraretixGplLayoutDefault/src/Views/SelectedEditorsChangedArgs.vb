' Event data that carries the owner and the newly selected PropertyEditor array, both set once in
' the constructor and read-only afterwards.
Imports Braretix.Network.Win

Namespace Views
Public Class SelectedEditorsChangedArgs
    Inherits EventArgs

#Region "Fields (bNOV)"

    Private m_NewSelection As PropertyEditor()
    Private m_Owner As Object

#End Region

#Region "Properties (bNOV)"

    Public ReadOnly Property NewSelection() As Braretix.Network.Win.PropertyEditor()
        Get
            Return m_NewSelection
        End Get
    End Property

    Public ReadOnly Property Owner() As Object
        Get
            Return m_Owner
        End Get
    End Property
#End Region

#Region "Construction"

    ''' <summary>
    ''' The array is kept by reference, not copied. Later changes to its elements by the caller show
    ''' through NewSelection.
    ''' </summary>
    Public Sub New(ByVal owner As Object, ByVal newItems As PropertyEditor())
        m_NewSelection = newItems
        m_Owner = owner
    End Sub

#End Region

End Class
End Namespace
