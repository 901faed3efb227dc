' Builds printable jobs from project documents. Each selected document gets its own PrintDocument,
' created from the shared PageSettings and PrinterSettings and handed to a drawing or text printer
' by its type. The PrintDocuments are combined into a MultiPrintDocument, with an optional report
' and cover page placed in front. The preview path shows a preview dialog, while the print path
' shows a printer dialog and prints only on confirmation. Both paths first check for an installed
' printer and set IsWorkDone when their dialog is not cancelled.
Imports System.Drawing.Printing
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.Graphics
Imports Braretix.Shared.Runtime

Namespace Printing
    ''' <summary> A project printer. </summary>
    Public Class ProjectPrinter
        Private m_Documents As IEnumerable(Of IDocument)

        Public Property OriginAtMargins As Boolean

        ''' <summary>
        ''' Template printer values that CreateNewPrintDocument copies into every new PrintDocument,
        ''' so a change here affects only documents created afterwards.
        ''' </summary>
        Public Property PrinterSettings As New System.Drawing.Printing.PrinterSettings

        ''' <summary>
        ''' Template page values (color, orientation, margins, paper) that CreateNewPrintDocument
        ''' copies into every new PrintDocument.
        ''' </summary>
        Public Property PageSettings As New System.Drawing.Printing.PageSettings

        ''' <summary>
        ''' Starts False and is only ever set to True, so once a dialog has been confirmed it stays
        ''' True for the life of this instance.
        ''' </summary>
        Private m_IsWorkDone As Boolean = False

        Public ReadOnly Property IsWorkDone As Boolean
            Get
                Return m_IsWorkDone
            End Get
        End Property

        Public Property Documents As IEnumerable(Of IDocument)
            Get
                Return m_Documents
            End Get
            Set(ByVal value As IEnumerable(Of IDocument))
                m_Documents = value
            End Set
        End Property

        Public Property Project As Project

        Public Property ResourceViewers As IEnumerable(Of IResourceViewer)

        ''' <summary>
        '''     Print preview all supported documents. Creates a PrintPreviewDialog to show the
        '''     results.
        ''' </summary>
        ''' <param name="selectedDocuments"> The selected documents. </param>
        Public Sub PrintPreviewDocuments(selectedDocuments As IEnumerable(Of IDocument), report As PrintDocument, coverPage As CoverPage)
            If IsPrinterInstalled() = False Then
                MessageBox.Show(My.Resources.UI_Strings.PageSetupDialog_NoPrinter, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim printDlg As New Infragistics.Win.Printing.UltraPrintPreviewDialog
            printDlg.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
            CustomizablePropertyManager.InvokeMethod("Window", printDlg)

            Dim multiDoc As MultiPrintDocument

            ' Preview accepts an empty selection, so a report or cover page can be previewed on
            ' its own with no project documents.
            If selectedDocuments.Count = 0 Then
                multiDoc = New MultiPrintDocument()
            Else
                multiDoc = New MultiPrintDocument(SetupPrintDocuments(selectedDocuments))
            End If

            ' Add report
            If report IsNot Nothing Then
                ' Inserted at index 0 before the cover page, so the cover page pushes it to second
                ' place. With three documents the order is cover, report, then the documents.
                multiDoc.Insert(0, report)
            End If

            ' Add cover page
            If coverPage IsNot Nothing Then
                ' The cover page is given a new PrintDocument, and that same object is queued, so
                ' whatever the cover page prints on it comes out first.
                coverPage.PrintDocument = New PrintDocument()
                multiDoc.Insert(0, coverPage.PrintDocument)
            End If

            OpenPrintPreview(multiDoc, printDlg)

            printDlg.Dispose()
            multiDoc.Dispose()
        End Sub

        ''' <summary> Print all supported documents. Creates a PrintDialog to hold the printers. </summary>
        ''' <param name="selectedDocuments"> The selected documents. </param>
        Public Sub PrintDocuments(selectedDocuments As IEnumerable(Of IDocument), report As PrintDocument, coverPage As CoverPage)
            If IsPrinterInstalled() = False Then
                MessageBox.Show(My.Resources.UI_Strings.PageSetupDialog_NoPrinter, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Unlike preview, printing needs at least one selected document, so a report or cover
            ' page alone cannot be printed from here.
            If selectedDocuments.Count = 0 Then
                MessageBox.Show("No documents were selected.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Create the print dialog
            Dim printDlg As New PrintDialog()

            ' Takes its page settings from a freshly built PrintDocument, so the combined job uses
            ' the same PageSettings values as its parts.
            Dim multiDoc As New MultiPrintDocument(SetupPrintDocuments(selectedDocuments))
            ' Mono's print job takes its paper and orientation from the job's own page settings.
            multiDoc.DefaultPageSettings = CreateNewPrintDocument().DefaultPageSettings

            ' Add report
            If report IsNot Nothing Then
                multiDoc.Insert(0, report)
            End If

            ' Add cover page
            If coverPage IsNot Nothing Then
                ' Same ordering as the preview path: the cover page goes in last at index 0, so it
                ' leads the job, ahead of the report.
                coverPage.PrintDocument = New PrintDocument()
                multiDoc.Insert(0, coverPage.PrintDocument)
            End If

            OpenPrint(multiDoc, printDlg)

            ' Free resources
            printDlg.Dispose()
            multiDoc.Dispose()
        End Sub

        ''' <summary> Setup the print documents. </summary>
        ''' <param name="selectedDocuments"> The selected documents. </param>
        Private Function SetupPrintDocuments(selectedDocuments As IEnumerable(Of IDocument)) As PrintDocument()
            Cursor.Current = Cursors.WaitCursor

            ' A VB array bound is the upper index, so Count - 1 gives exactly Count slots. For 3
            ' documents that is indices 0 to 2, and for none it is an empty array.
            Dim documentResult As PrintDocument() = New PrintDocument(selectedDocuments.Count - 1) {}
            For indexDocument As Integer = 0 To selectedDocuments.Count - 1
                ' Create a new print document
                Dim document As PrintDocument = CreateNewPrintDocument()

                document.DocumentName = selectedDocuments(indexDocument).Name
                ' Stored before the type check, so a document that is neither a drawing nor a
                ' TextDocument still takes a slot with a named but unrendered PrintDocument.
                documentResult(indexDocument) = document

                ' Drawing documents are checked first, so a document matching both types is
                ' printed as a drawing.
                If TypeOf selectedDocuments(indexDocument) Is IDrawingDocument Then
                    Dim drawingPrinter As New DrawingDocumentPrinter(DirectCast(selectedDocuments(indexDocument), IDrawingDocument))
                    drawingPrinter.Print(document)
                ElseIf TypeOf selectedDocuments(indexDocument) Is TextDocument Then
                    Dim tdp As New TextDocumentPrinter(DirectCast(selectedDocuments(indexDocument), TextDocument))
                    tdp.Print(document)
                End If
            Next

            Cursor.Current = Cursors.Default
            Return documentResult
        End Function

        ''' <summary> Creates new print document. </summary>
        Private Function CreateNewPrintDocument() As PrintDocument
            ' Each setting is copied field by field from the class templates, and the same values
            ' go both to the document's page settings and to its printer's default page settings.
            Dim document As New PrintDocument()

            ' New print document uses now the same settings as the last setup printerDocument.
            document.DefaultPageSettings.Color = Me.PageSettings.Color
            document.DefaultPageSettings.Landscape = Me.PageSettings.Landscape
            document.DefaultPageSettings.Margins = Me.PageSettings.Margins
            document.DefaultPageSettings.PaperSize = Me.PageSettings.PaperSize
            document.DefaultPageSettings.PaperSource = Me.PageSettings.PaperSource

            document.PrinterSettings.Collate = Me.PrinterSettings.Collate
            document.PrinterSettings.Copies = Me.PrinterSettings.Copies
            document.PrinterSettings.Duplex = Me.PrinterSettings.Duplex
            document.PrinterSettings.FromPage = Me.PrinterSettings.FromPage
            document.PrinterSettings.MaximumPage = Me.PrinterSettings.MaximumPage
            document.PrinterSettings.MinimumPage = Me.PrinterSettings.MinimumPage
            document.PrinterSettings.PrinterName = Me.PrinterSettings.PrinterName
            document.PrinterSettings.PrintToFile = Me.PrinterSettings.PrintToFile
            document.PrinterSettings.ToPage = Me.PrinterSettings.ToPage

            document.PrinterSettings.DefaultPageSettings.Color = Me.PrinterSettings.DefaultPageSettings.Color
            document.PrinterSettings.DefaultPageSettings.Landscape = Me.PrinterSettings.DefaultPageSettings.Landscape
            document.PrinterSettings.DefaultPageSettings.Margins = Me.PrinterSettings.DefaultPageSettings.Margins
            document.PrinterSettings.DefaultPageSettings.PaperSize = Me.PrinterSettings.DefaultPageSettings.PaperSize
            document.PrinterSettings.DefaultPageSettings.PaperSource = Me.PrinterSettings.DefaultPageSettings.PaperSource

            ' Never printer at the margin.
            document.OriginAtMargins = False

            Return document
        End Function

        ''' <summary> Is printer installed. </summary>
        ''' <returns> True if printer installed, false if not. </returns>
        Private Function IsPrinterInstalled() As Boolean
            Dim installed As Boolean = True

            Try
                ' Any exception while reading the installed printers counts as no printer, so the
                ' callers show the no-printer message instead of failing.
                installed = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0
            Catch err As Exception
                installed = False
            End Try

            Return installed
        End Function

        ''' <summary> Open print preview. </summary>
        Private Sub OpenPrintPreview(multiDoc As MultiPrintDocument, printPreviewDialog As Infragistics.Win.Printing.UltraPrintPreviewDialog)
            printPreviewDialog.Document = multiDoc

            ' Opened modally over the active form, so this method returns only after the preview
            ' window is closed.
            printPreviewDialog.ShowDialog(Form.ActiveForm)

            ' Any result other than Cancel counts as work done. The preview dialog prints nothing
            ' itself from here.
            If printPreviewDialog.DialogResult <> DialogResult.Cancel Then
                m_IsWorkDone = True
            End If
        End Sub

        ''' <summary> Open print dialog. </summary>
        Private Sub OpenPrint(multiDoc As MultiPrintDocument, printDialog As PrintDialog)
            printDialog.Document = multiDoc

            Dim result As DialogResult = printDialog.ShowDialog(Form.ActiveForm)

            ' Printing runs only when the dialog is not cancelled, using the printer choice the
            ' dialog wrote back into the combined document.
            If result <> DialogResult.Cancel Then
                multiDoc.Print()
                m_IsWorkDone = True
            End If
        End Sub

    End Class
End Namespace
