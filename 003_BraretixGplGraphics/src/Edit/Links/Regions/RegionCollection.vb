' A RegionRectangle list that, when built with the flag on, sets IsChecked to True on each
' inserted rectangle and to False on each removed one, so the flag follows membership before the
' base hooks run.
Imports Braretix.Gpl.Graphics.Edit.Links.Regions
Imports Braretix.Shared.Collections

Namespace Edit.Links.Regions
Public Class RegionCollection
    Inherits PowerList(Of RegionRectangle)

    Private m_IsCheck As Boolean
    Public Sub New(ByVal IsUseCheckPropertyAutomatically As Boolean)
        m_IsCheck = IsUseCheckPropertyAutomatically
    End Sub

    Protected Overrides Sub OnInserted(ByVal index As Integer, ByVal value As RegionRectangle)
        If m_IsCheck Then
            value.IsChecked = True
        End If

        MyBase.OnInserted(index, value)
    End Sub

    Protected Overrides Sub OnRemoved(ByVal index As Integer, ByVal value As RegionRectangle)
        If m_IsCheck Then
            value.IsChecked = False
        End If

        MyBase.OnRemoved(index, value)
    End Sub
End Class
End Namespace
