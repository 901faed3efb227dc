Imports System.Windows.Forms
Imports System.ComponentModel
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Documents.Views
Imports Braretix.Gpl.Layout.Default.Documents
Imports Braretix.Gpl.Layout.Default.Views.Template
Imports Braretix.Shared.Tools
Imports System.IO
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model
Imports Braretix.Win.Forms

Namespace Views
   ''' <summary>
   ''' Defines a <b>DefaultLayoutDocumentController</b> controller of the MVC pattern used to perform actions coming
   ''' from associated document view.
   ''' </summary>
   Public Class DefaultLayoutDocumentController
      Inherits DocumentController

#Region "Fields"

      ''' <summary>
      ''' Defines the associated document view.
      ''' </summary>
      Private m_View As IDocumentView

      ''' <summary>
      ''' Defines the dialog used for exporting layout.
      ''' </summary>
      Private m_ExportLayoutDialog As New SaveFileDialog()

      ''' <summary>
      ''' Defines the dialog used for importing layout.
      ''' </summary>
      Private m_ImportLayoutDialog As New OpenFileDialog()

      ''' <summary>
      ''' Defines the list of active edtors.
      ''' </summary>
      Private m_SelectedEditors() As Braretix.Network.Win.PropertyEditor = New Braretix.Network.Win.PropertyEditor(-1) {}
#End Region

#Region "Accessors"

      ''' <inheritdoc/>
      Public Overrides ReadOnly Property View() As IDocumentView
         Get
            Return m_View
         End Get
      End Property

      ''' <inheritdoc/>
      <Browsable(False)>
      Public Overrides Property Locked() As Boolean
         Get
            ' The getter depends only on DebugActive. A value assigned through the setter goes to
            ' the view and is not read back here.
            If Me.Application.DebugActive Then
               Return True
            End If

            Return False
         End Get
         Set(ByVal value As Boolean)
            If m_View IsNot Nothing Then
               ' The assignment is ignored while no view exists.
               CType(m_View, DefaultLayoutDocumentView).Locked = value
            End If
         End Set
      End Property

      ''' <summary>
      ''' Gets Dialog used for export.
      ''' </summary>
      ''' <value>The export layout dialog.</value>
      Private ReadOnly Property ExportLayoutDialog() As SaveFileDialog
         Get
            Return m_ExportLayoutDialog
         End Get
      End Property

      ''' <summary>
      ''' Gets Dialog used for import.
      ''' </summary>
      ''' <value>The import layout dialog.</value>
      Private ReadOnly Property ImportLayoutDialog() As OpenFileDialog
         Get
            Return m_ImportLayoutDialog
         End Get
      End Property
      ''' <summary>
      ''' Gets or sets the list of selected editors.
      ''' </summary>
      <Browsable(False)>
      Public Property SelectedEditors() As Braretix.Network.Win.PropertyEditor()
         Get
            Return m_SelectedEditors
         End Get
         Set(ByVal value As Braretix.Network.Win.PropertyEditor())
            If value Is Nothing Then
               ' Nothing is stored as an empty array, so this property and the property grid never
               ' receive Nothing. RemoveTemplateHandlers relies on this to clear the selection.
               m_SelectedEditors = New Braretix.Network.Win.PropertyEditor(-1) {}
            Else
               m_SelectedEditors = value
            End If
         End Set
      End Property

#End Region

#Region "Constructors/Destructor"

      ''' <summary>
      ''' Creates a new instance of <see cref="DefaultLayoutDocumentController"/> class.
      ''' </summary>
      ''' <param name="application">The associated GplApplication.</param>
      ''' <param name="document">The associated document.</param>
      Public Sub New(ByVal application As GplApplication, ByVal document As Model.IDocument)
         MyBase.New(application, document)

         ExportLayoutDialog.Filter = "Configuration Assistants |*.cax"
         ExportLayoutDialog.Title = "Export"
         ExportLayoutDialog.AddExtension = True

         ImportLayoutDialog.Filter = "Configuration Assistants |*.cax"
         ImportLayoutDialog.Title = "Import"
      End Sub


      Public Overrides Sub Dispose()
         If Me.Document IsNot Nothing Then
            ' The typed Nothing selects the SetProject overload that takes a Project. The document
            ' is detached before the base class is disposed.
            Me.Document.SetProject(CType(Nothing, Project))
         End If

         MyBase.Dispose()
      End Sub

#End Region

#Region "Methods"

      ''' <inheritdoc/>
      Public Overrides Sub CloseView()
         ' FocusLost runs while the view is still assigned, before closing the form.
         FocusLost()
         m_View.Close()
      End Sub

      ''' <summary>
      ''' Creates or restore associated Form.
      ''' </summary>
      Private Sub CreateView()
         ' An existing view is reused so its handlers are not attached a second time.
         If m_View IsNot Nothing Then
            Return
         End If

         m_View = New DefaultLayoutDocumentView()
         AddHandler CType(m_View, DefaultLayoutDocumentView).LayoutTemplateChanged, _
                    AddressOf OnLayoutTemplateChanged
         AddHandler CType(m_View, Form).Closed, AddressOf OnLayoutFormClosed
         m_View.DocumentController = Me
         m_View.SetMdiParent(Me.Application.MainForm)
      End Sub

      ''' <summary>
      ''' Occurs when the associated form is closed.
      ''' </summary>
      ''' <param name="sender">The sender of the event.</param>
      ''' <param name="e">The argument of the event.</param>
      Private Sub OnLayoutFormClosed(ByVal sender As Object, ByVal e As EventArgs)
         'unregister 
         RemoveHandler CType(m_View, Form).Closed, AddressOf OnLayoutFormClosed
         ' The handlers are removed while m_View still refers to the closing form. After m_View is
         ' cleared, the next Activate builds a new view with fresh handlers.
         RemoveHandler CType(m_View, DefaultLayoutDocumentView).LayoutTemplateChanged, _
                    AddressOf OnLayoutTemplateChanged
         ' FocusLost must run before m_View is cleared, because it does nothing once m_View is
         ' Nothing.
         FocusLost()
         m_View = Nothing
      End Sub

      ''' <inheritdoc/>
      Public Overrides Sub Activate()
         'restore/create form
         CreateView()
         m_View.Show()
         ' Restores this document's editor selection into the shared property grid whenever its
         ' window is shown.
         Me.Application.PropertyEditor.SelectedObjects = Me.SelectedEditors
      End Sub

      ''' <inheritdoc/>
      Public Overrides Sub FocusLost()
         If m_View IsNot Nothing Then
            CType(m_View, DefaultLayoutDocumentView).FocusLost()
         End If
      End Sub

      ''' <summary>
      ''' Export current Layout File.
      ''' </summary>
      Public Sub ExportLayout()
         ' Suggests the document name. AddExtension appends .cax if the user omits it.
         ExportLayoutDialog.FileName = Document.Name
         Try
            If ExportLayoutDialog.ShowDialog(Form.ActiveForm) <> DialogResult.OK Then
               Exit Sub
            End If

            ' FileMode.Create truncates an existing file of the same name.
            Using target As New FileStream(ExportLayoutDialog.FileName, FileMode.Create)
               CType(Document, DefaultLayoutDocument).ExportLayout(target)
            End Using
         Catch ex As Exception
            ' Any failure, including a dialog or file access error, is logged and reported.
            ' Cancelling the dialog does neither.
            ErrorManager.LogError(ex)
            MessageBox.Show(String.Format("An error occurred while exporting layout to file ""{0}"".", ExportLayoutDialog.FileName), _
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
         End Try
      End Sub

      ''' <summary>
      ''' Import a layout File.
      ''' </summary>
      Public Sub ImportLayout()
         ' Clears the previous choice so the dialog does not open with the last imported file
         ' preselected.
         ImportLayoutDialog.FileName = String.Empty
         Try
            If ImportLayoutDialog.ShowDialog(Form.ActiveForm) <> DialogResult.OK Then
               Exit Sub
            End If

            Using source As New FileStream(ImportLayoutDialog.FileName, FileMode.Open, FileAccess.Read)
               ' Non-zip files are rejected before the document is touched. Exit Sub inside the
               ' Using block still closes the stream.
               If Not ZipCompressionTools.TestZipFormat(source, True) Then
                  MessageBox.Show(String.Format("""{0}"" is not a valid Layout file.", ImportLayoutDialog.FileName), _
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                  Exit Sub
               End If
               CType(Document, DefaultLayoutDocument).ImportLayout(source)
               ' The view reloads its template so it shows the imported layout.
               CType(View, DefaultLayoutDocumentView).ReloadTemplate()
            End Using
         Catch ex As Exception
            ErrorManager.LogError(ex)
            MessageBox.Show(String.Format("An error occurred while importing layout from file ""{0}"".", ImportLayoutDialog.FileName), _
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
         End Try
      End Sub

      ''' <summary>
      ''' Protect Layout.
      ''' </summary>
      Public Sub ProtectLayout()
         ' This acts as a toggle: an unprotected layout asks for a new password, and a protected
         ' one asks for confirmation before its password is cleared.
         If Not CType(Document, DefaultLayoutDocument).PasswordProtected Then
            Using dialog As New PasswordForm()
               dialog.Title = "Configuration Assistant Protection"
               dialog.Context = _
                   String.Concat("Protect the opening of this Configuration Assistant.", Environment.NewLine, _
                                    "The user will be prompted for this password at startup.")
               If dialog.ShowDialog() = DialogResult.OK Then
                  CType(Document, DefaultLayoutDocument).Password = dialog.Password
                  ' The protect tool is refreshed only when a password was actually set, so it
                  ' reflects the new state.
                  CType(View, DefaultLayoutDocumentView).RefreshProtectTool()
               End If
            End Using
         ElseIf _
             DialogResult.Yes = _
             MessageBox.Show(String.Format("Are you sure you want to unprotect the Configuration Assistant named '{0}'?", _
                                    Document.Name), _
                              ApplicationInformation.ApplicationName, _
                             MessageBoxButtons.YesNo, _
                             MessageBoxIcon.Question) Then
            CType(Document, DefaultLayoutDocument).Password = Nothing
            CType(View, DefaultLayoutDocumentView).RefreshProtectTool()
         End If
      End Sub

      ''' <summary>
      ''' Occurs when the list of selected Editors changes.
      ''' </summary>
      ''' <param name="sender">The source of the event.</param>
      ''' <param name="e">A <see cref="SelectedEditorsChangedArgs"/> object containing arguments.</param>
      Private Sub OnSelectedEditorsChanged(ByVal sender As Object, ByVal e As SelectedEditorsChangedArgs)
         m_SelectedEditors = e.NewSelection
         'if current document is active set selectededitor in propertygrid
         If Me.Application.ProjectManager.ActiveDocument Is Me Then
            Me.Application.PropertyEditor.SelectedObjects = CType(m_SelectedEditors, Object())
         End If
      End Sub

      ''' <summary>
      ''' Occurs when the active template is changed.
      ''' </summary>
      ''' <param name="sender">The source of the event.</param>
      ''' <param name="e">An <see cref="LayoutTemplateChangedArgs"/> object containing arguments.</param>
      Private Sub OnLayoutTemplateChanged(ByVal sender As Object, ByVal e As LayoutTemplateChangedArgs)
         ' The old template's handlers are removed before the new one's are added. Either template
         ' may be Nothing (for example, on the first assignment), and both helpers simply return
         ' in that case.
         RemoveTemplateHandlers(e.OldTemplate)
         AddTemplateHandlers(e.NewTemplate)
      End Sub

      ''' <summary>
      ''' Add event handlers for the specified template.
      ''' </summary>
      ''' <param name="template">The template to add handlers.</param>
      Private Sub AddTemplateHandlers(ByVal template As DefaultLayoutTemplate)
         If template Is Nothing Then
            Exit Sub
         End If
         AddHandler template.SelectedEditorsChanged, AddressOf OnSelectedEditorsChanged
      End Sub

      ''' <summary>
      ''' Remove event handlers for the specified template.
      ''' </summary>
      ''' <param name="template">The template which handlers will be removed.</param>
      Private Sub RemoveTemplateHandlers(ByVal template As DefaultLayoutTemplate)
         If template Is Nothing Then
            Exit Sub
         End If
         ' Clearing the selection first means the next Activate pushes an empty array to the
         ' property grid instead of editors that belong to the detached template.
         Me.SelectedEditors = Nothing 'to prevent editors remain on focusLost
         RemoveHandler template.SelectedEditorsChanged, AddressOf OnSelectedEditorsChanged
      End Sub


      ''' <inheritdoc/>
      Public Overrides Sub ShowHelpOnSelectedObject()
         Me.Application.ShowHelpContents(2000)
      End Sub

#End Region
   End Class
End Namespace
