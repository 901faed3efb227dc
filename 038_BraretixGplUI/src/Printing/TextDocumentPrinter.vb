' Prints a TextDocument through a rich text box. Assigning Document loads its text into the box,
' and Print passes the box together with a target PrintDocument to RichTextBoxPrinter. Dispose
' releases the box.
Imports Braretix.Gpl.Model

Namespace Printing
    ''' <summary> A text document printer of <see cref="TextDocument"/> object. </summary>
    Public Class TextDocumentPrinter
        Implements IDisposable

        Private m_rtbText As New Braretix.Win.FullRichtextBox
        Private m_Document As Model.TextDocument

        Public Property Document As TextDocument
            Get
                Return m_Document
            End Get
            Set(ByVal value As TextDocument)
                m_Document = value
                ' Reloading in the setter keeps the box in step with the current document,
                ' including when it is set from the constructor.
                LoadDocument()
            End Set
        End Property

        ''' <summary> Constructor.  </summary>
        ''' <param name="document"> The text document. </param>
        Public Sub New(document As Model.TextDocument)
            Me.Document = document
        End Sub

        Private Sub LoadDocument()
            Try
                ' The text is tried as RTF first. If the box rejects it, the plain-text fallback
                ' below still lets non-RTF content print.
                m_rtbText.Rtf = m_Document.Text

            Catch ex As Exception
                ' ignore the error.
                m_rtbText.Text = m_Document.Text
            End Try
        End Sub

        Public Sub Print(document As System.Drawing.Printing.PrintDocument)
            Dim printer As New Braretix.Win.Controls.RichTextBoxPrinter(m_rtbText, document)
            printer.Print()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_rtbText.Dispose()
        End Sub

    End Class
End Namespace
