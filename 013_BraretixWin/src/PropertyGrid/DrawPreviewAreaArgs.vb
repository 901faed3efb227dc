' Carries what a DrawPreviewArea handler needs: the look that raised it, the Graphics of the
' current paint and the bounds of the preview square. All three are fixed by the constructor and
' exposed read-only.
Imports System.Drawing

Namespace PropertyGrid
Public Class DrawPreviewAreaArgs

    Private m_Look As BaseExpressionLook
    Private m_Graphics As System.Drawing.Graphics
    Private m_PreviewRect As Rectangle

    Public ReadOnly Property Look() As BaseExpressionLook
        Get
            Return Me.m_Look
        End Get
    End Property

    Public ReadOnly Property Graphics() As System.Drawing.Graphics
        Get
            Return Me.m_Graphics
        End Get
    End Property

    Public ReadOnly Property PreviewRect() As Rectangle
        Get
            Return Me.m_PreviewRect
        End Get
    End Property

    Public Sub New(ByVal look As BaseExpressionLook, ByVal graphics As System.Drawing.Graphics, ByVal previewRect As Rectangle)
        Me.m_Look = look
        Me.m_Graphics = graphics
        Me.m_PreviewRect = previewRect
    End Sub

End Class
End Namespace
