Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime

''' <summary>
''' Action used to adjust lis images from specifed color.
''' </summary>
Public Class ImageListManager
    Inherits Action

    ''' <summary>
    ''' Replaces every image in value, an ImageList, with the Bitmap array in params(0), keeping
    ''' the old key names in order.
    ''' </summary>
    Public Overrides Sub Execute(ByVal value As Object, ByVal ParamArray params() As Object)

        Dim list As ImageList = CType(value, ImageList)
        ' If params(0) is missing or not a Bitmap array, images is Nothing and the call does
        ' nothing.
        Dim images() As Bitmap = If(params IsNot Nothing AndAlso params.Length > NumericConstants.INT_0, TryCast(params(NumericConstants.INT_0), Bitmap()), Nothing)

        ' An empty list is skipped as well, so images are only ever replaced, never added to
        ' an empty list.
        If list IsNot Nothing AndAlso images IsNot Nothing AndAlso list.Images.Count <> NumericConstants.INT_0 Then

            Dim imagesToRelease As PowerList(Of Bitmap) = New PowerList(Of Bitmap)()
            Dim keys As PowerList(Of String) = New PowerList(Of String)()

            '----------------------------------------------------------------------------------------------------------------
            '   Images taged
            If list.Images.Keys.Count > NumericConstants.INT_0 Then

                ' Keys are collected before Clear, because Clear drops the key names.
                Dim e As StringEnumerator = list.Images.Keys.GetEnumerator()

                Dim key As String

                While e.MoveNext()
                    key = e.Current
                    keys.Add(key)
                End While

            End If

            '----------------------------------------------------------------------------------------------------------------
            '   Reset the sub images
            '   We verify if the first item is the same
            If images(NumericConstants.INT_0) IsNot list.Images(NumericConstants.INT_0) Then

                'keep a reference on the old list in order to dispose old list
                For Each bmp As Bitmap In list.Images
                    ' Old bitmaps are kept here so they can be disposed after the swap.
                    imagesToRelease.Add(bmp)
                Next

                list.Images.Clear()
                ' AddRange keeps array order, so new index i takes the place of old index i.
                list.Images.AddRange(images)

                '   Verify if we have keys 
                If keys.Count > NumericConstants.INT_0 Then

                    ' Keys are reapplied by position, as far as there are old keys. For
                    ' example, 3 new images with 2 old keys leave the third image unnamed.
                    Dim Index As Integer = Math.Min(images.Length, keys.Count) - 1

                    For i As Integer = NumericConstants.INT_0 To Index Step NumericConstants.INT_1
                        list.Images.SetKeyName(i, keys(i))
                    Next

                End If

                ' Old images are released last, once the list already holds the new set.
                CustomizablePropertyManager.DisposeImages(imagesToRelease.ToArray())

            End If

        End If

    End Sub

End Class
