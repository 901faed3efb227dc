' Holds the selected axes and mirrors membership into each axis's Selected flag through the list's
' Inserted and Removed events. Lookups filter by orientation, or hit-test a point against an axis
' and its visible scrollbar region, and return the first match in list order.
Imports Braretix.Shared.Collections

Namespace Graphics.TrendLog
    Public Class SelectedAxisCollection : Inherits PowerList(Of AxisInfo)

        Private Sub SelectedAxisCollection_Inserted(sender As Object, e As PowerListEventArgs(Of AxisInfo)) Handles MyBase.Inserted
            e.Element.Selected = True
        End Sub

        Private Sub SelectedAxisCollection_Removed(sender As Object, e As PowerListEventArgs(Of AxisInfo)) Handles MyBase.Removed
            e.Element.Selected = False
        End Sub

        ''' <summary>
        ''' Collects the matching axes first, because removing while enumerating would break the For
        ''' Each. Each removal clears Selected through the Removed handler.
        ''' </summary>
        Public Sub RemoveType(ByVal vertical As Boolean)
            Dim list As New List(Of AxisInfo)
            For Each axis As AxisInfo In Me
                If axis.IsVertical = vertical Then
                    list.Add(axis)
                End If
            Next
            For Each axis As AxisInfo In list
                Me.Remove(axis)
            Next
        End Sub

        Public Function ContainType(ByVal vertical As Boolean) As Boolean
            For Each axis As AxisInfo In Me
                If axis.IsVertical = vertical Then Return True
            Next
            Return False
        End Function

        Public Function GetItemByType(ByVal vertical As Boolean) As Object
            For Each axis As AxisInfo In Me
                If axis.IsVertical = vertical Then Return axis
            Next
            Return Nothing
        End Function

        Public Function GetVisibleItem(ByVal location As PointF) As AxisInfo
            For Each axis As AxisInfo In Me
                If axis.IsVisible(location) OrElse (axis.ScrollBar.Visible AndAlso axis.ScrollbarRegion.IsVisible(location)) Then Return axis
            Next
            Return Nothing
        End Function

    End Class
End Namespace
