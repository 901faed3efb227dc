' Prints a drawing document by splitting its page image into paper-sized tiles. BeginPrint works
' out the tile grid from the document size and the default paper size and stores each tile's
' top-left offset. Each PrintPage renders the whole document view into a bitmap, draws only the
' current tile's region and advances the shared page index. Printing stops once every tile has
' been printed.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model
Imports System.Drawing.Printing
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Documents.Views

Namespace Utils
Public Class DrawingDocumentPrinter

    Private m_DrawingDocument As DrawingDocumentController

    Private WithEvents m_PrintDocument As PrintDocument

    Private m_Pages As New List(Of PageInfo)

    Private m_CurrentPageIndex As Integer

    Public ReadOnly Property DrawingDocument As IDrawingDocument
        Get
            Return Me.m_DrawingDocument
        End Get
    End Property

    Public ReadOnly Property PrintDocument As PrintDocument
        Get
            Return Me.m_PrintDocument
        End Get
    End Property

    Public Sub New(drawingDocument As DrawingDocumentController, document As PrintDocument)
        Me.m_DrawingDocument = drawingDocument
        Me.m_PrintDocument = document
    End Sub

    Private Sub m_PrintDocument_BeginPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles m_PrintDocument.BeginPrint

        ' The list and index are reset so the same PrintDocument can be printed again from the
        ' first tile.
        Me.m_Pages.Clear()
        Me.m_CurrentPageIndex = 0

        ' Rounds up so a partial strip still gets a page, e.g. height 1700 over paper height 1100
        ' gives Ceiling(1.545) = 2 rows.
        Dim numVerticalPages = CInt(Math.Ceiling(CDbl(Me.m_DrawingDocument.PageSize.Height) / CDbl(Me.m_PrintDocument.DefaultPageSettings.PaperSize.Height)))
        Dim numHorizontalPages = CInt(Math.Ceiling(CDbl(Me.m_DrawingDocument.PageSize.Width) / CDbl(Me.m_PrintDocument.DefaultPageSettings.PaperSize.Width)))

        Dim currentX = 0
        ' Tiles are added column by column, so pages print down the first column before moving
        ' right.
        For i As Integer = 0 To numHorizontalPages - 1
            Dim currentY = 0
            For j As Integer = 0 To numVerticalPages - 1
                Dim pageInfo = New PageInfo
                pageInfo.m_StartX = currentX
                pageInfo.m_StartY = currentY
                Me.m_Pages.Add(pageInfo)

                currentY += Me.m_PrintDocument.DefaultPageSettings.PaperSize.Height
            Next

            currentX += Me.m_PrintDocument.DefaultPageSettings.PaperSize.Width
        Next

    End Sub

    Private Sub m_PrintDocument_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles m_PrintDocument.PrintPage

        Dim pageInfo = Me.m_Pages(Me.m_CurrentPageIndex)
        Dim DocumentSize = Me.m_DrawingDocument.PageSize
        ' The full document image is rebuilt on every page, and only one tile is cut from it.
        Dim imageTarget = New Bitmap(DocumentSize.Width, Me.m_DrawingDocument.PageSize.Height)
        CType(Me.m_DrawingDocument.View, IDrawingDocumentView).DrawToBitmap(imageTarget, New Rectangle(0, 0, imageTarget.Width, imageTarget.Height))
        ' Copies a paper-sized pixel region starting at the tile offset and places it at the
        ' page's top-left corner.
        e.Graphics.DrawImage(imageTarget, 0, 0, New RectangleF(CType(pageInfo.m_StartX, Single), CType(pageInfo.m_StartY, Single), CType(Me.m_PrintDocument.DefaultPageSettings.PaperSize.Width, Single), CType(Me.m_PrintDocument.DefaultPageSettings.PaperSize.Height, Single)), GraphicsUnit.Pixel)
        imageTarget.Dispose()

        Me.m_CurrentPageIndex += 1
        ' Tells the print system to raise PrintPage again while tiles remain.
        e.HasMorePages = Me.m_CurrentPageIndex < Me.m_Pages.Count
    End Sub

    ''' <summary>
    ''' Holds one tile's top-left offset within the document image.
    ''' </summary>
    Private Class PageInfo

        Friend m_StartX As Integer
        Friend m_StartY As Integer

    End Class
End Class
End Namespace
