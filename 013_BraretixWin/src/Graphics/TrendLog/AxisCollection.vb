' Holds the trend log's axes, refuses to insert an axis already in the list, and after every
' insert or remove relinks each axis's Next so the axes form a ring in list order. Callers use it
' to find an axis by name or by point, push a new size to every axis, and paint in two passes:
' axes first, then scroll bars and names on top. The Selected flag, overridden by paintAll,
' decides which axes take part in painting and in reserved-region checks.
#Region "Imported Namespaces"

Imports Braretix.Shared.Collections
Imports System.Drawing.Drawing2D
Imports System.Drawing

#End Region


Namespace Graphics.TrendLog

    Public Class AxisCollection(Of T As AxisInfo)
        Inherits PowerList(Of T)

#Region "Methods"

        ''' <summary>
        ''' Returns the first axis whose Name equals value exactly, case included, or Nothing when
        ''' none matches.
        ''' </summary>
        Public Function ItemByName(ByVal value As String) As T
            For Each axis As T In Me
                If axis.Name.Equals(value) Then
                    Return axis
                End If
            Next
            Return Nothing
        End Function

#End Region

#Region "Event Handlers"

        Private Sub AxisCollection_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T)) Handles MyBase.Inserted
            Call SetRelationship()
        End Sub

        ''' <summary>
        ''' Cancels the insert when the axis is already present, so the Next ring never visits one
        ''' axis twice.
        ''' </summary>
        Private Sub AxisCollection_Inserting(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of T)) Handles MyBase.Inserting
            If Me.Contains(e.Element) Then
                e.Cancel = True
            End If
        End Sub

        Private Sub AxisCollection_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T)) Handles MyBase.Removed
            Call SetRelationship()
        End Sub

#End Region

#Region "Functions"

        ''' <summary>
        ''' With three axes A, B, C this sets A to B, B to C and C back to A; a lone axis gets Next
        ''' = Nothing rather than pointing at itself.
        ''' </summary>
        Private Sub SetRelationship()
            Select Case Me.Count
                Case 0 ' Do Nothing
                Case 1
                    Dim lAxis As AxisInfo = (Me(0))
                    lAxis.Next = Nothing
                Case Else
                    For i As Integer = 0 To Me.Count - 2
                        Dim lAxis As T = Me(i)
                        lAxis.Next = Me(i + 1)
                    Next
                    Dim lLastAxis As T = Me(Me.Count - 1)
                    lLastAxis.Next = Me(0)
            End Select
        End Sub

        ''' <summary>
        ''' The first match in list order wins; the scroll bar region counts only while the scroll
        ''' bar is visible.
        ''' </summary>
        Public Function GetVisibleItem(ByVal e As PointF) As AxisInfo

            For Each lAxis As AxisInfo In Me
                If lAxis.ScrollBar.Visible AndAlso lAxis.ScrollbarRegion.IsVisible(e) Then
                    Return lAxis

                ElseIf lAxis.IsVisible(e) Then
                    Return lAxis
                End If
            Next

            Return Nothing
        End Function

        Public Sub UpdateAxis(ByVal value As SizeF)
            For Each lAxis As AxisInfo In Me
                ' A failure on one axis is logged and the loop goes on to the rest.
                Try
                    lAxis.UpdateAxis(value)

                Catch ex As Exception
                    Braretix.Win.Tools.Manager.Logger.Error("An error occured while updating the Axis.", ex)

                End Try
            Next
        End Sub


        Public Sub Paint(ByVal g As System.Drawing.Graphics, ByVal paintAll As Boolean, ByVal background As Boolean)
            ' Background Painting
            If background Then
                For Each lAxis As AxisInfo In Me
                    If paintAll OrElse lAxis.Selected Then
                        lAxis.Paint(g)
                    End If
                Next
                ' Foreground Painting
            Else
                For Each lAxis As AxisInfo In Me
                    If paintAll OrElse lAxis.Selected Then
                        lAxis.ScrollBar.Paint(g)
                        lAxis.PaintAxisName(g)
                    End If
                Next
            End If
        End Sub

        Public Function IsReservedRegion(ByVal e As PointF, ByVal paintAll As Boolean) As Boolean

            For Each lAxis As AxisInfo In Me
                If paintAll OrElse lAxis.Selected Then
                    If lAxis.DisplayNameRegion.IsVisible(e) Then
                        Return True

                    ElseIf lAxis.ScrollBar.IsDrawing AndAlso lAxis.ScrollbarRegion.IsVisible(e) Then
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

#End Region

    End Class

End Namespace
