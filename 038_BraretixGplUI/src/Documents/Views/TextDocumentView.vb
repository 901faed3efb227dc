' Shows a text document in an MDI child form built around a RichTextBox, and keeps the box and the
' document's RTF text in step. Setting DocumentController loads the document's text into the box.
' Later edits flow back to the document through TextChanged as RTF, while the m_ManualUpdate flag
' keeps a load from writing straight back. The caption follows the document name when the view is
' shown and on later Name change notifications. Editing commands delegate to the box, and each
' selection change asks the application to re-evaluate which commands are available.
Namespace Documents.Views
    Public Class TextDocumentView
        Inherits Form
        Implements ITextDocumentView

        ''' <summary>
        ''' Holds the controller as its text-specific type; the property setter casts into it.
        ''' </summary>
        Private WithEvents m_DocumentController As TextDocumentController
        ''' <summary>
        ''' True only while LoadDocument fills the box, so rtbText_TextChanged ignores the changes
        ''' it raises instead of copying the just-loaded text back into the document.
        ''' </summary>
        Private m_ManualUpdate As Boolean
        Private m_Locked As Boolean
        Private WithEvents m_DocumentPrint As System.Drawing.Printing.PrintDocument

        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        Public Property DocumentController() As DocumentController Implements IDocumentView.DocumentController
            Get
                Return m_DocumentController
            End Get
            Set(ByVal value As DocumentController)
                ' CType throws for a controller that is not a TextDocumentController. Loading
                ' right after assignment means the box shows the content as soon as a controller
                ' is set.
                m_DocumentController = CType(value, TextDocumentController)
                LoadDocument()
            End Set
        End Property

        Private Property IDocumentView_Text As String Implements IDocumentView.Text
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Private Sub DrawingForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            ' DocumentController must be set before the form loads, because the document is
            ' reached through it here. The handler then keeps the caption in step with renames.
            AddHandler CType(m_DocumentController.Document, Model.INotifyPropertyChanged).PropertyChanged, AddressOf OnDocumentNameChanged
        End Sub

        Private Sub LoadDocument()
            m_ManualUpdate = True
            Try
                ' Mono's RichTextBox reads the closing \par its Rtf writes after the last line as one more line (RichEdit
                ' takes it as the text's end), so without it the text keeps its lines over save and reopen.
                Dim rtf As String = CType(m_DocumentController.Document, Model.TextDocument).Text
                ' Example: text ending "abc\par\r\n}" becomes "abc\r\n}". Because of the $ anchor,
                ' only the \par before the final closing brace is removed and every earlier one
                ' stays.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then rtf = System.Text.RegularExpressions.Regex.Replace(rtf, "\\par(\s*\}\s*)$", "$1")
                rtbText.Rtf = rtf

            Catch ex As Exception
                rtbText.Text = CType(m_DocumentController.Document, Model.TextDocument).Text
            End Try
            m_ManualUpdate = False

            ' Icon and BackColor change only when a customized value exists for this form type;
            ' otherwise the designer's values stay.
            If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "Icon") Then
                Me.Icon = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Icon"), Icon)
            End If

            If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "BackColor") Then
                Me.BackColor = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "BackColor"), Color)
            End If
        End Sub

        Public Sub UpdateView() Implements IDocumentView.UpdateView
        End Sub

        Public Sub SetMdiParent(ByVal parent As System.Windows.Forms.Form) Implements IDocumentView.SetMdiParent
            MdiParent = parent
        End Sub

        Private Sub IDocumentView_Show() Implements IDocumentView.Show
            ' The caption is refreshed from the document name each time the view is shown, before
            ' the form is made visible and brought to the front.
            Text = m_DocumentController.Document.Name
            MyBase.Show()
            Activate()
        End Sub

        Private Sub IDocumentView_Close() Implements IDocumentView.Close
            Close()
        End Sub

        Public Sub Print(document As System.Drawing.Printing.PrintDocument) Implements IDocumentView.Print
            ' Prints from the box's current content rather than from the stored document text.
            Dim printer As New Braretix.Win.Controls.RichTextBoxPrinter(rtbText, document)
            printer.Print()
        End Sub

        Public Function ContainsPoint(screenPoint As Point) As Boolean Implements IDocumentView.ContainsPoint
            Return rtbText.Bounds.Contains(rtbText.PointToClient(screenPoint))
        End Function

        Private Sub OnDocumentNameChanged(sender As Object, e As Model.PropertyChangedEventArgs)
            ' Other property changes are ignored; only a rename updates the caption.
            If e.PropertyName = "Name" Then
                Text = m_DocumentController.Document.Name
            End If
        End Sub

        Public Function CanCut() As Boolean Implements ITextDocumentView.CanCut
            Return rtbText.SelectionLength > 0
        End Function

        Public Function CanCopy() As Boolean Implements ITextDocumentView.CanCopy
            Return rtbText.SelectionLength > 0
        End Function

        Public Function CanPaste() As Boolean Implements ITextDocumentView.CanPaste
            ' Only the plain-text clipboard format is checked, so content offered only in other
            ' formats leaves paste reported as unavailable.
            Return rtbText.CanPaste(DataFormats.GetFormat(DataFormats.Text))
        End Function

        Public Function CanDelete() As Boolean Implements ITextDocumentView.CanDelete
            Return rtbText.SelectionLength > 0
        End Function

        Public Function CanUndo() As Boolean Implements ITextDocumentView.CanUndo
            Return rtbText.CanUndo
        End Function

        Public Function CanRedo() As Boolean Implements ITextDocumentView.CanRedo
            Return rtbText.CanRedo
        End Function

        Public Sub Copy() Implements ITextDocumentView.Copy
            rtbText.Copy()
        End Sub

        Public Sub Cut() Implements ITextDocumentView.Cut
            rtbText.Cut()
        End Sub

        Public Sub Paste() Implements ITextDocumentView.Paste
            rtbText.Paste()
        End Sub

        Public Sub Undo() Implements ITextDocumentView.Undo
            rtbText.Undo()
        End Sub

        Public Sub Redo() Implements ITextDocumentView.Redo
            rtbText.Redo()
        End Sub

#Region " Specific ITextDocumentView Interface Implementations "

        Private Sub ITextDocumentView_SelectAll() Implements ITextDocumentView.SelectAll
            rtbText.SelectAll()
        End Sub

        Private Sub ITextDocumentView_DeleteSelection() Implements ITextDocumentView.DeleteSelection
            ' Replacing the selection with an empty string removes it; with nothing selected,
            ' nothing changes.
            rtbText.SelectedText = String.Empty
        End Sub

#End Region

        Private Sub rtbText_FontChanged(sender As Object, e As System.EventArgs) Handles rtbText.FontChanged
            ' A font change rebuilds the box's content from the stored text, under the same
            ' m_ManualUpdate guard as the initial load.
            LoadDocument()
        End Sub

        Private Sub rtbText_SelectionChanged(sender As Object, e As System.EventArgs) Handles rtbText.SelectionChanged
            ' Cut, copy and delete availability depend on the selection, so the application's
            ' commands are re-evaluated whenever the selection moves.
            m_DocumentController.Application.ActivateOrDeactivateCommands()
        End Sub

        Private Sub rtbText_TextChanged(sender As Object, e As EventArgs) Handles rtbText.TextChanged
            If m_ManualUpdate = False Then
                ' RTF is stored rather than plain text so that formatting survives. LoadDocument
                ' reads this same property back into rtbText.Rtf.
                CType(m_DocumentController.Document, Model.TextDocument).Text = rtbText.Rtf
            End If
        End Sub


    End Class

End Namespace
