Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Drawing.Design

Namespace Documents
  Public Class PageSizeEditor
    Inherits UITypeEditor

    Private m_Application As GplApplication

    Public Sub New()
    End Sub

    Public Sub New(application As GplApplication)
      m_Application = application
    End Sub

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
      Return UITypeEditorEditStyle.Modal
    End Function

    ''' <summary>
    ''' Accepts either a drawing controller, which supplies its own application, or a bare drawing
    ''' document, which uses the application given to the constructor. With the parameterless
    ''' constructor that is Nothing, so a bare document gets the original value back.
    ''' </summary>
    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object

      Dim app As GplApplication = Nothing
      Dim doc As Model.IDrawingDocument = Nothing

      If TypeOf context.Instance Is DrawingDocumentController Then
        doc = DirectCast(context.Instance, DrawingDocumentController).Document
        app = DirectCast(context.Instance, DrawingDocumentController).Application
      ElseIf TypeOf context.Instance Is Model.IDrawingDocument Then
        doc = DirectCast(context.Instance, Model.IDrawingDocument)
        app = m_Application
      End If

      If doc IsNot Nothing AndAlso app IsNot Nothing Then
        app.PageSetupDialog.Document = doc
        ' With no installed printer, the dialog is given no PrintDocument.
        app.PageSetupDialog.PrintDocument = If(IsPrinterInstalled(), app.DefaultPrintDocument, Nothing)
        ' Opens on the second tab (index 1).
        app.PageSetupDialog.SelectedTab = 1
        ' The page size is read from the document whatever the dialog result, so a cancelled
        ' dialog returns the current size.
        app.PageSetupDialog.ShowDialog()

        ' NB : PageSize refers to model.PageSize whereas "value" is the .Net size.
        Return New Drawing.Size(doc.PageSize.Width, doc.PageSize.Height)
      End If

      Return value
    End Function


    Private Function IsPrinterInstalled() As Boolean
      Dim res As Boolean = True
      Try
        ' Any exception while listing printers counts as no printer installed.
        res = PrinterSettings.InstalledPrinters.Count > 0
      Catch ex As Exception
        res = False
      End Try
      Return res
    End Function

  End Class
End Namespace
