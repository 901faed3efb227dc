' Handles the project lifecycle and the main window's commands: opening, closing, importing from
' and exporting to the device, printing, full screen, project conversion, diagram layout, editing,
' search and help. OpenProject first closes any current project through CloseProject, which can
' prompt through AskToSaveProject. It then raises the conflict and changing events, checks the
' password, stores the new manager in m_ProjectManager, and activates documents before a
' background compile. m_ProjectOpening brackets the whole open so command states can be recomputed
' around it. The print commands share m_DefaultPrintDocument, which CreateNewPrintDocument
' replaces with a fresh copy before each print. Most edit and diagram commands expect
' m_ProjectManager and its ActiveDocument to be set.
Imports System.IO
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compatibility
Imports Braretix.Gpl.Model.Compatibility.Models
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.UI.LevelManagement
Imports Braretix.Gpl.UI.Printing
Imports Braretix.Gpl.UI.Reports
Imports Braretix.Gpl.UI.Tools
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.UI.UserInterfaces
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.UI.WorkOfflineManagement
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Network
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Controls
Imports Braretix.Gpl.Info.Odm
Imports System.Drawing.Printing
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Win

Partial Public Class GplApplication
    Implements IDisposable

#Region " Public Methods "

#Region " Projects "

    ''' <summary>
    ''' Returns False when the user refuses to close the current project, when a handler cancels,
    ''' when the password check fails, or when building or selecting the new manager throws. The
    ''' inner Catch covers only that building step. Exceptions from later steps propagate, but the
    ''' outer Finally still clears the opening flag and the landing path.
    ''' </summary>
    Public Function OpenProject(ByVal value As Project, ByVal askToSave As Boolean) As Boolean
        System.Diagnostics.Debug.Assert(Not value Is Nothing)

        ' The wait cursor is set before the possibly long close-and-load sequence and reset on the
        ' error paths that return False.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        ' This flag ensures that all commands are not available while opening project
        m_ProjectOpening = True
        ' Commands are recomputed after the flag is raised, so their state reflects the opening in
        ' progress.
        ActivateOrDeactivateCommands()

        Try
            ' In case of a project already opened : try to save it before closing
            If Not m_ProjectManager Is Nothing Then
                ' When the save prompt is cancelled or the save fails, the current project stays
                ' open and no new manager is created.
                If Not CloseProject(askToSave) Then
                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    Return False
                End If
            End If

            Try
                ' Any previous project was closed just above, so m_ProjectManager is Nothing at
                ' this point and the event args receive Nothing as the current manager.
                Dim manager As New Documents.ProjectManager(Me, value)

                ' raise an event that allow external objects to manage project merge conflicts
                Dim resolveConflictArgs As ProjectConflictResolvingEventArgs =
                    New ProjectConflictResolvingEventArgs(m_ProjectManager, manager)
                ' A handler that sets Cancel stops the open here.
                RaiseEvent ProjectConflictResolving(Me, resolveConflictArgs)
                If (resolveConflictArgs.Cancel) Then
                    Return False
                End If

                ' raise an event that allow external objects to say
                ' if the project password verification form is to be displayed or not
                Dim changeArgs As ProjectChangingEventArgs =
                    New ProjectChangingEventArgs(m_ProjectManager, manager)
                ' Handlers decide through PasswordVerificationEnabled whether the password form is
                ' shown. On cancel or a failed password, the candidate manager is disposed and
                ' never becomes current.
                RaiseEvent ProjectChanging(Me, changeArgs)
                If changeArgs.Cancel OrElse
                        (changeArgs.PasswordVerificationEnabled AndAlso
                         Not VerifyProjectPassword(GetActiveForm(), manager)) Then
                    manager.Dispose()
                    Return False
                End If

                ' now that the project password has been verified,
                ' select it (and an exception will be raised if the device is offline)
                m_ProjectManager = manager
                ' The device platform needs to be set here
                m_ProjectManager.Project.SetDevicePlatform(m_DevicePlatform)

            Catch ex As Exception
                ' If SetDevicePlatform throws, m_ProjectManager already refers to the new manager
                ' when this handler logs the error and returns False.
                ErrorManager.LogError(ex)
                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                Return False
            End Try

            ' These refreshes run only after the new manager is in place. DistributeProjectManager
            ' gets Nothing here, whereas CloseProject passes it the manager it has just disposed.
            CloseAllMdiForms()
            RefreshMainFormText()
            RefreshProtectTool()
            DistributeProjectManager(Nothing)

            ' open all documents
            ' due to a bug in Infragistics, MDI children opened when the UltraTabbedMdimanager is in vertical tabs
            ' position does not take the whole space, so we open all documents only if required to avoid the bug by default
            If My.Settings.OpenAllDocumentsAtStartup Then
                ' Activating each document in turn opens every one of them, which happens only
                ' when the setting allows it.
                For Each document As Braretix.Gpl.Model.IDocument In m_ProjectManager.Project.Documents
                    m_ProjectManager.ActivateDocument(document)
                Next
            End If

            ' select a default document
            If m_ProjectManager.Project.Documents.Count > 0 Then
                ' Picks the landing document when a path was supplied and the lookup finds it,
                ' otherwise the first document. For example, with a landing path that yields
                ' Nothing and three documents, Documents.Item(0) is activated.
                Dim defaultDocument As Braretix.Gpl.Model.IDocument = Nothing
                ' m_LandingDocumentPath is consumed by a single open attempt, because the Finally
                ' below clears it on every exit.
                If Not String.IsNullOrEmpty(m_LandingDocumentPath) Then
                    defaultDocument = m_ProjectManager.Project.GetDocumentFromPath(m_LandingDocumentPath, True)
                End If
                If defaultDocument Is Nothing Then
                    defaultDocument = m_ProjectManager.Project.Documents.Item(0)
                End If
                m_ProjectManager.ActivateDocument(defaultDocument)
            End If

            ' View options are refreshed after the default document is active so they apply to it.
            RefreshDocumentViewOptions()

            ' The cursor is restored before compiling, since the compile call is handed to the
            ' background compiler.
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

            ' compile project
            BackgroundCompiler.CompileProject()

        Finally
            ' This Finally also runs on the early Return statements inside the Try, so the opening
            ' flag cannot stay set and commands are always recomputed.
            m_LandingDocumentPath = Nothing
            ' Assumes that all the operations have finished
            m_ProjectOpening = False
            ActivateOrDeactivateCommands()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Walks Application.OpenForms from the last entry to the first and returns the first visible
    ''' form, falling back to MainForm when none is visible. An exception during the scan is
    ''' swallowed, and the form returned is then MainForm.
    ''' </summary>
    Private Function GetActiveForm() As Form
        Dim form As Form = MainForm
        Try
            For i As Integer = Windows.Forms.Application.OpenForms.Count - 1 To 0 Step -1
                If (Windows.Forms.Application.OpenForms(i).Visible()) Then
                    form = Windows.Forms.Application.OpenForms(i)
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        Return form
    End Function

    ''' <summary>
    ''' Returns False when there is no manager or project, True when the project has no password,
    ''' and otherwise True only when ProjectValidationForm closes with OK.
    ''' </summary>
    Public Function VerifyProjectPassword(ByVal ownerform As Form, ByVal project As Documents.ProjectManager) As Boolean
        If project Is Nothing OrElse project.Project Is Nothing Then
            Return False
        ElseIf project.Project.PasswordProtected Then
            Using frm As New Forms.ProjectValidationForm()
                frm.Project = project.Project
                Return frm.ShowDialog(ownerform) = DialogResult.OK
            End Using
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The save prompt happens here, so OpenProject is called with askToSave False and does not ask
    ''' a second time. After a successful open, the imported project raises a change notification.
    ''' </summary>
    Public Sub ImportProjectFromDevice()
        ' if false, the user has chosen to cancel its operation
        If Not Me.AskToSaveProject Then
            Return
        End If

        Dim newProject As Project

        Try
            ' A missing platform or device raises an exception that the general Catch below logs.
            If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then
                Throw New InvalidOperationException(My.Resources.UI_Strings.General_NoDeviceConnected)
            End If

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            newProject = DevicePlatform.ImportProjectFromDevice()

            If Not newProject Is Nothing Then
                If Me.OpenProject(newProject, False) Then
                    m_ProjectManager.Project.NotifyProjectChanged()
                End If
            Else
                MessageBox.Show(My.Resources.UI_Strings.General_NoProjectFound,
                                ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As IncompatibleProjectVersionException
            ' The specific Catch clauses must stay before the general one, because VB uses the
            ' first clause whose type matches.
            ManageIncompatibleVersionException(ex)
        Catch ex As DeviceNoInitialSetupException
            StartDeviceSetup()
        Catch ex As Exception
            ErrorManager.LogError(ex)
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            ' Commands are recomputed on every exit, including failures and an empty import.
            Me.ActivateOrDeactivateCommands()
        End Try
    End Sub

    ''' <summary>
    ''' The error is logged in the background only, and the user sees a dialog instead. In the
    ''' format string, {0} is a line break, {1} the version the project was saved with and {2} the
    ''' application name.
    ''' </summary>
    Private Sub ManageIncompatibleVersionException(ByVal ex As IncompatibleProjectVersionException)
        ErrorManager.LogErrorBackgroundOnly(ex)
        Dim versionInfo As System.Version = ex.ProjectProperties.ApplicationVersion
        MessageBox.Show(String.Format("The project could not be opened because it was saved with{0}a more recent version of {2} ({1}).{0}{0}" +
                                      "To open this project file, you must update your {2} installation to a more recent version.",
                                      Environment.NewLine, versionInfo.ToString, ApplicationInformation.ApplicationName),
                        ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' The prompt offers Yes, No and Cancel, but only Yes exports. No and Cancel both leave the
    ''' device untouched. An InvalidConditionException is shown to the user with its message, while
    ''' other exceptions are logged.
    ''' </summary>
    Public Sub ExportProjectToDevice()
        Dim message As String = My.Resources.UI_Strings.GplApplication_ExportProjectToDevice_OverrideDeviceProject + System.Environment.NewLine + My.Resources.UI_Strings.GplApplication_ExportProjectToDevice_ConfirmExport

        Try
            If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then
                Throw New InvalidOperationException(My.Resources.UI_Strings.General_NoDeviceConnected)
            End If
            If m_ProjectManager Is Nothing OrElse m_ProjectManager.Project Is Nothing Then
                Throw New InvalidOperationException(My.Resources.UI_Strings.General_NoProjectOpened)
            End If

            Dim result As DialogResult = MessageBox.Show(message, ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

            ' Pumps pending messages so the closed message box is processed before the wait cursor
            ' and the export start.
            Windows.Forms.Application.DoEvents()

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            If result = DialogResult.Yes Then
                DevicePlatform.ExportProjectToDevice(m_ProjectManager.Project, False)
            End If

        Catch ex As DeviceNoInitialSetupException
            StartDeviceSetup()
        Catch ex As InvalidConditionException
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            ErrorManager.LogError(ex)
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' This overload discards the result of the close and then recomputes command states.
    ''' </summary>
    Public Sub CloseProject()
        CloseProject(True)
        Me.ActivateOrDeactivateCommands()
    End Sub

    ''' <summary>
    ''' Returns False only when the save prompt is cancelled or the save fails. In that case nothing
    ''' is closed and m_ProjectManager is unchanged. With askToSave False, the project is closed
    ''' without any prompt.
    ''' </summary>
    Public Function CloseProject(ByVal askToSave As Boolean) As Boolean
        Dim ok As Boolean = True

        Dim previousProject As Documents.ProjectManager = m_ProjectManager
        If askToSave Then
            ok = AskToSaveProject()
        End If

        If ok Then
            GC.Collect() ' prevents "not disposed" entries caused by object references errors

            ' The active compilation is cancelled and the MDI windows are closed before the
            ' manager is disposed, so neither is left working on a disposed project.
            BackgroundCompiler.CancelActiveCompilation()
            CloseAllMdiForms()

            If Not previousProject Is Nothing Then
                previousProject.Dispose()
            End If
            ' The field is cleared after disposal, and the old manager is then handed to
            ' DistributeProjectManager.
            m_ProjectManager = Nothing
            DistributeProjectManager(previousProject)

            RefreshMainFormText()
            RefreshProtectTool()
            ErrorList.ClearErrors()
            ClearStats()
        End If

        Return ok
    End Function

    ''' <summary>
    ''' True means the caller may go on. With no project or no unsaved changes it returns True
    ''' without prompting. On Yes it returns the result of SaveProject, so a failed save blocks the
    ''' caller. No returns True without saving, and Cancel returns False.
    ''' </summary>
    Public Function AskToSaveProject() As Boolean
        If Not m_ProjectManager Is Nothing AndAlso
                m_ProjectManager.Project.HasChanged Then
            Dim result As DialogResult = MessageBox.Show(My.Resources.UI_Strings.GplApplication_CloseProject_SaveProject,
                                                        ApplicationInformation.ApplicationName,
                                                        MessageBoxButtons.YesNoCancel,
                                                        MessageBoxIcon.Question)

            Windows.Forms.Application.DoEvents() ' force windows.forms to lose focus (otherwise, bug when clicking save icon : form opens twice)

            If result = DialogResult.Yes Then
                Return SaveProject()
            ElseIf result = DialogResult.Cancel Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

#End Region

#Region " Print and Print Preview "

    ''' <summary>
    ''' Expects a project to be open, and acts only when there is an active document. The check for
    ''' an installed printer comes first because the print document needs one.
    ''' </summary>
    Public Sub ShowPrintPreview()
        If Not IsPrinterInstalled() Then
            MessageBox.Show(My.Resources.UI_Strings.PageSetupDialog_NoPrinter,
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If Not m_ProjectManager.ActiveDocument Is Nothing Then
            ' Each preview starts from a fresh copy of the default settings. The document
            ' controller then receives that PrintDocument before the dialog displays it.
            CreateNewPrintDocument()
            m_DefaultPrintDocument.DocumentName = m_ProjectManager.ActiveDocument.Document.Name
            m_ProjectManager.ActiveDocument.Print(m_DefaultPrintDocument)
            PrintPreviewDialog.Document = m_DefaultPrintDocument
            PrintPreviewDialog.ShowDialog(Form.ActiveForm)
            'PrintPreviewDialog1 has been inherited from the form designed in Visual Studio.
            'In the process, Document is an auto-property which cannot be disposed.
            m_DefaultPrintDocument.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The print-project dialog receives this application instance and is disposed once it closes.
    ''' </summary>
    Public Sub PrintProject()
        Dim dlg As New PrintProjectDialog()
        dlg.Application = Me
        dlg.ShowDialog(Form.ActiveForm)
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Same preparation as the preview, but the document prints only when the print dialog returns
    ''' OK.
    ''' </summary>
    Public Sub PrintCurrentDocument()
        If Not IsPrinterInstalled() Then
            MessageBox.Show(My.Resources.UI_Strings.PageSetupDialog_NoPrinter,
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If Not m_ProjectManager.ActiveDocument Is Nothing Then
            CreateNewPrintDocument()
            m_DefaultPrintDocument.DocumentName = m_ProjectManager.ActiveDocument.Document.Name
            m_ProjectManager.ActiveDocument.Print(m_DefaultPrintDocument)
            PrintDialog.Document = m_DefaultPrintDocument
            Dim result As DialogResult = PrintDialog.ShowDialog(Form.ActiveForm)
            If result = DialogResult.OK Then m_DefaultPrintDocument.Print()
        End If
    End Sub

    ''' <summary>
    ''' Any failure while enumerating the installed printers is treated the same as having no
    ''' printer.
    ''' </summary>
    Private Function IsPrinterInstalled() As Boolean
        Dim proceed As Boolean = True
        'check if there are any printers installed:
        Try
            proceed = (PrinterSettings.InstalledPrinters.Count > 0)
        Catch ex As Exception
            proceed = False
        End Try
        Return proceed
    End Function

    ''' <summary>
    ''' The default print document is passed only when a printer exists. Because
    ''' CreateNewPrintDocument copies from m_DefaultPrintDocument, settings chosen here carry over
    ''' to the next print or preview.
    ''' </summary>
    Public Sub ShowPageSetup()
        If Not m_ProjectManager.ActiveDocument Is Nothing Then
            m_PageSetupDialog.Document = m_ProjectManager.ActiveDocument.Document
            m_PageSetupDialog.PrintDocument = If(IsPrinterInstalled(), m_DefaultPrintDocument, Nothing)
            m_PageSetupDialog.SelectedTab = 0 'to show the page setup tab
            m_PageSetupDialog.ShowDialog(Form.ActiveForm)
        End If
    End Sub

    'Creates a deep copy of m_DefaultPrintDocument
    Private Sub CreateNewPrintDocument()
        ' Copies the page, printer and origin settings into a new PrintDocument, disposes the old
        ' one and stores the copy in m_DefaultPrintDocument. Any reference to the previous
        ' instance is therefore disposed after this call.
        Dim doc As New PrintDocument()

        'copy most properties from the default printdocument:
        'default page settings:
        doc.DefaultPageSettings.Color = m_DefaultPrintDocument.DefaultPageSettings.Color
        doc.DefaultPageSettings.Landscape = m_DefaultPrintDocument.DefaultPageSettings.Landscape
        doc.DefaultPageSettings.Margins = m_DefaultPrintDocument.DefaultPageSettings.Margins
        doc.DefaultPageSettings.PaperSize = m_DefaultPrintDocument.DefaultPageSettings.PaperSize
        doc.DefaultPageSettings.PaperSource = m_DefaultPrintDocument.DefaultPageSettings.PaperSource

        'printer settings
        doc.PrinterSettings.Collate = m_DefaultPrintDocument.PrinterSettings.Collate
        doc.PrinterSettings.Copies = m_DefaultPrintDocument.PrinterSettings.Copies
        doc.PrinterSettings.Duplex = m_DefaultPrintDocument.PrinterSettings.Duplex
        doc.PrinterSettings.FromPage = m_DefaultPrintDocument.PrinterSettings.FromPage
        doc.PrinterSettings.MaximumPage = m_DefaultPrintDocument.PrinterSettings.MaximumPage
        doc.PrinterSettings.MinimumPage = m_DefaultPrintDocument.PrinterSettings.MinimumPage
        doc.PrinterSettings.PrinterName = m_DefaultPrintDocument.PrinterSettings.PrinterName
        doc.PrinterSettings.PrintToFile = m_DefaultPrintDocument.PrinterSettings.PrintToFile
        doc.PrinterSettings.ToPage = m_DefaultPrintDocument.PrinterSettings.ToPage

        'printer settings default page settings
        doc.PrinterSettings.DefaultPageSettings.Color = m_DefaultPrintDocument.PrinterSettings.DefaultPageSettings.Color
        doc.PrinterSettings.DefaultPageSettings.Landscape = m_DefaultPrintDocument.PrinterSettings.DefaultPageSettings.Landscape
        doc.PrinterSettings.DefaultPageSettings.Margins = m_DefaultPrintDocument.PrinterSettings.DefaultPageSettings.Margins
        doc.PrinterSettings.DefaultPageSettings.PaperSize = m_DefaultPrintDocument.PrinterSettings.DefaultPageSettings.PaperSize
        doc.PrinterSettings.DefaultPageSettings.PaperSource = m_DefaultPrintDocument.PrinterSettings.DefaultPageSettings.PaperSource

        'document settings:
        doc.OriginAtMargins = m_DefaultPrintDocument.OriginAtMargins

        'Dispose the default document and set it to our new document
        m_DefaultPrintDocument.Dispose()

        ' From here on, the page setup and printing paths use this new instance.
        m_DefaultPrintDocument = doc
    End Sub

#End Region

#Region " Quit "

    ''' <summary>
    ''' Quitting through this overload always allows the save prompt.
    ''' </summary>
    Public Sub Quit()
        Quit(True)
    End Sub

    ''' <summary>
    ''' The flag holds the caller's choice only while m_MainForm.Close() runs. The Finally restores
    ''' it to True even if Close throws, so any later close uses the default.
    ''' </summary>
    Public Sub Quit(ByVal askToSave As Boolean)
        Try
            m_AskToSaveProjectOnQuit = askToSave
            m_MainForm.Close()
        Finally
            m_AskToSaveProjectOnQuit = True
        End Try
    End Sub

#End Region

#Region "Reports Printing"

    ''' <summary>
    ''' Opens the report printing option dialog
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OpenPrintReportOptions()
        ' Builds a ReportConfiguration from the shared report, the report print document and the
        ' current project. Only resource viewers that are DataGridView controls become subreports,
        ' each titled with its viewer name and its printable columns.
        If Not IsPrinterInstalled() Then
            MessageBox.Show(My.Resources.UI_Strings.PageSetupDialog_NoPrinter,
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        If Not Me.ProjectManager Is Nothing Then
            Dim reportConfiguration As ReportConfiguration = New ReportConfiguration()
            reportConfiguration.Report = m_Report
            reportConfiguration.PrintDocument = m_ReportPrintDocument
            reportConfiguration.Project = Me.ProjectManager.Project
            ' The list is emptied first so it holds only the viewers collected below.
            reportConfiguration.Subreports.Clear()

            For Each viewer As IResourceViewer In m_ResourcesViewer.ResourceViewers
                If (TypeOf viewer Is DataGridView) Then
                    Dim tableGrid As SubreportDataGridViewTable = New SubreportDataGridViewTable(CType(viewer, DataGridView))
                    tableGrid.Title = viewer.ViewerName
                    tableGrid.PrintableColumns = viewer.PrintableColumns
                    reportConfiguration.Subreports.Add(tableGrid)
                End If
            Next

            reportConfiguration.ShowDialog(Form.ActiveForm)
            reportConfiguration.Dispose()
        End If
    End Sub

#End Region

#Region " Work Offline "

    ''' <summary>
    ''' Delegates to the work-offline manager, which owns the offline state.
    ''' </summary>
    Public Overloads Sub SetWorkOffline(ByVal value As Boolean, ByVal withoutTracking As Boolean)
        Me.WorkOfflineManager.SetWorkOffline(value, withoutTracking)
    End Sub

    ''' <summary>
    ''' Copies the manager's current offline state to the device platform, and does nothing when
    ''' there is no platform.
    ''' </summary>
    Public Sub ToggleWorkOfflineMode()
        If Not DevicePlatform Is Nothing Then DevicePlatform.WorkOffline = WorkOfflineManager.WorkOffline
    End Sub

#End Region

#Region " View "

    ''' <summary>
    ''' The direction follows the Checked state of the "FullScreen" tool. When entering full screen,
    ''' layout is suspended around several window changes and the ribbon's state is saved. For
    ''' example, a ribbon shown in Standard mode stores False in RibbonMinimized and is put back in
    ''' Standard mode when leaving.
    ''' </summary>
    Public Sub ToggleFullScreen()
        If Not DevicePlatform Is Nothing Then DevicePlatform.WorkOffline = DevicePlatform.WorkOffline

        ' full screen
        If CType(m_ToolBars.Tools("FullScreen"), StateButtonTool).Checked Then
            ' do not refresh the layout each time a control changes
            LayoutLogic.SuspendLayout(m_MainForm)

            ' minimize ribbon
            m_FormStateManager.RibbonMinimized = (m_ToolBars.Ribbon.DisplayMode <> RibbonDisplayMode.Standard)
            ' The ribbon's application menu style is swapped while in full screen and restored
            ' when leaving.
            m_ToolBars.Ribbon.FileMenuStyle = FileMenuStyle.Default

            ' hide window elements
            m_StatusBar.Visible = False
            m_DockManager.UnpinAll()
            m_FormStateManager.SetFullScreen()
            m_MainForm.FormBorderStyle = FormBorderStyle.None
            ' The ribbon is collapsed to its tabs while in full screen.
            m_ToolBars.Ribbon.DisplayMode = RibbonDisplayMode.MinimizedToTabs

            ' resume to normal mode
            LayoutLogic.ResumeLayout(m_MainForm)
        Else
            ' restore toolbars
            m_ToolBars.Ribbon.FileMenuStyle = FileMenuStyle.ApplicationMenu
            ' Leaving full screen restores the status bar, border and ribbon mode before the form
            ' state manager restores the window.
            m_StatusBar.Visible = True
            m_MainForm.FormBorderStyle = FormBorderStyle.Sizable
            m_ToolBars.Ribbon.DisplayMode = If(m_FormStateManager.RibbonMinimized, RibbonDisplayMode.MinimizedToTabs, RibbonDisplayMode.Standard)
            m_FormStateManager.Restore()
        End If
    End Sub

#End Region

#Region " Project Tools "

    ''' <summary>
    ''' Holding Shift while the command runs switches to a rules file chosen by the user instead of
    ''' the default rules.
    ''' </summary>
    Public Sub AutoConvertProject()
        If My.Computer.Keyboard.ShiftKeyDown Then
            ConvertProjectUsingCustomFile()
        Else
            Dim converter As ProjectConverter = New ProjectConverter
            converter.LoadDefaultRules()
            ConvertProject(converter)
        End If
    End Sub

    ''' <summary>
    ''' Conversion runs only when the user picks an XML definition file and confirms with OK.
    ''' </summary>
    Public Sub ConvertProjectUsingCustomFile()
        Using ofd As New OpenFileDialog()
            ofd.Filter = "Conversion Definition File (*.xml)|*.xml"
            Dim result As DialogResult = ofd.ShowDialog(Form.ActiveForm)
            If result = DialogResult.OK Then
                Dim converter As ProjectConverter = New ProjectConverter
                converter.LoadRulesFromFile(ofd.FileName)
                ConvertProject(converter)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Toggles protection. An unprotected project gets the password entered in PasswordForm, and a
    ''' protected one has its password cleared after a Yes confirmation. The protect tool is
    ''' refreshed only when the password actually changed.
    ''' </summary>
    Private Sub ProtectProject()
        If ProjectManager Is Nothing OrElse
                ProjectManager.Project Is Nothing Then Return

        If Not ProjectManager.Project.PasswordProtected Then
            ' Project Password is not set : Open Password Form
            Using frm As New Win.Forms.PasswordForm()
                frm.Title = "Project Protection"

                frm.Context = "Protect the opening of this Project." + Environment.NewLine +
                              "The user will be prompted for this password at startup."

                ' Display the form
                If frm.ShowDialog() = DialogResult.OK Then
                    ' OK : Password Entered
                    ProjectManager.Project.Password = frm.Password

                    ' Refresh Protection Tool
                    RefreshProtectTool()
                End If
            End Using
        Else
            ' Project Password is set : Require to clear password
            If System.Windows.Forms.DialogResult.Yes = MessageBox.Show(
                    String.Format("Are you sure you want to unprotect the Project named '{0}'?",
                                  ProjectManager.Project.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                ' Clear Password
                ProjectManager.Project.Password = Nothing

                ' Refresh Protection Tool
                RefreshProtectTool()
            End If
        End If
    End Sub

#End Region

#Region " Convert Project "

    ''' <summary>
    ''' Pauses the task manager, suspends the background compiler and opens a batch update on all
    ''' documents before converting and recompiling. The Finally undoes these in reverse order,
    ''' cancels any queued tasks before restarting the task manager, and raises
    ''' ProjectConversionCompleted even when conversion throws. The exception then reaches the
    ''' caller.
    ''' </summary>
    Private Sub ConvertProject(ByVal converter As ProjectConverter)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        RaiseEvent ProjectConversionStarted(Me, EventArgs.Empty)
        Try
            ProjectManager.Project.TaskManager.Pause()
            BackgroundCompiler.Suspend()
            ProjectManager.BeginBatchUpdateOnAllDocuments()

            converter.ConvertProject(ProjectManager.Project, DevicePlatform)
            ' Compiling inside the batch, with the background compiler suspended, runs the compile
            ' as part of the conversion.
            CompileProject(False, True)
        Finally
            ProjectManager.FinishBatchUpdateOnAllDocuments()
            BackgroundCompiler.Resume()
            ' Pending tasks are cancelled before the task manager starts again.
            ProjectManager.Project.TaskManager.CancelAllTasks()
            ProjectManager.Project.TaskManager.Start()

            RaiseEvent ProjectConversionCompleted(Me, EventArgs.Empty)
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub

#End Region

#Region " Diagram "

    ''' <summary>
    ''' Every diagram command delegates to m_LayoutManager with the active document controller, so
    ''' an open project is required.
    ''' </summary>
    Public Sub AlignShapesLeft()
        m_LayoutManager.AlignSelectedShapes(m_ProjectManager.ActiveDocument, ShapeAlignMode.Left)
    End Sub

    Public Sub AlignShapesTop()
        m_LayoutManager.AlignSelectedShapes(m_ProjectManager.ActiveDocument, ShapeAlignMode.Top)
    End Sub

    Public Sub AlignShapesRight()
        m_LayoutManager.AlignSelectedShapes(m_ProjectManager.ActiveDocument, ShapeAlignMode.Right)
    End Sub

    Public Sub AlignShapesBottom()
        m_LayoutManager.AlignSelectedShapes(m_ProjectManager.ActiveDocument, ShapeAlignMode.Bottom)
    End Sub

    Public Sub AlignShapesCenter()
        m_LayoutManager.AlignSelectedShapes(m_ProjectManager.ActiveDocument, ShapeAlignMode.Center)
    End Sub

    Public Sub AlignShapesMiddle()
        m_LayoutManager.AlignSelectedShapes(m_ProjectManager.ActiveDocument, ShapeAlignMode.Middle)
    End Sub

    Public Sub MakeShapesSameWidth()
        m_LayoutManager.AdjustSelectedShapesWidth(m_ProjectManager.ActiveDocument)
    End Sub

    Public Sub MakeShapesHorizontalSpacingEqual()
        m_LayoutManager.MakeHorizontalSpacingEqual(m_ProjectManager.ActiveDocument)
    End Sub

    Public Sub MakeShapesVerticalSpacingEqual()
        m_LayoutManager.MakeVerticalSpacingEqual(m_ProjectManager.ActiveDocument)
    End Sub

#End Region

#Region " Edit "

    ''' <summary>
    ''' Cut, Paste, Undo and Redo call the active document directly and expect one to exist.
    ''' </summary>
    Public Sub CutSelectedItems()
        m_ProjectManager.ActiveDocument.Cut()
    End Sub

    Public Sub CopySelectedItems()
        m_ProjectManager.ActiveDocument.Copy()
        ' Copy is the only edit command here that recomputes command states afterwards.
        Me.ActivateOrDeactivateCommands()
    End Sub

    Public Sub PasteItems()
        m_ProjectManager.ActiveDocument.Paste()
    End Sub

    Public Sub DuplicateSelectedItems()
        ' Duplicate acts only on drawing documents, and other document types are silently ignored.
        If (TypeOf m_ProjectManager.ActiveDocument Is Documents.DrawingDocumentController) Then
            CType(m_ProjectManager.ActiveDocument, Documents.DrawingDocumentController).DuplicateSelectedObjects()
        End If
    End Sub

    ''' <summary>
    ''' Deletion goes through the project manager rather than the active document.
    ''' </summary>
    Public Sub DeleteSelectedItems()
        m_ProjectManager.DeleteSelectedObjects()
    End Sub

    Public Sub UndoLastCommand()
        m_ProjectManager.ActiveDocument.UndoLastCommand()
    End Sub

    Public Sub RedoNextCommand()
        m_ProjectManager.ActiveDocument.RedoNextCommand()
    End Sub

    Public Sub SelectAllItems()
        ' Select-all applies only to documents that implement ISelectableObjects.
        If (TypeOf m_ProjectManager.ActiveDocument Is Documents.ISelectableObjects) Then
            CType(m_ProjectManager.ActiveDocument, Documents.ISelectableObjects).SelectAll()
        End If
    End Sub

    Public Sub SaveSelectionAsCodeSnippet()
        If (TypeOf m_ProjectManager.ActiveDocument Is Documents.DrawingDocumentController) Then
            CType(m_ProjectManager.ActiveDocument, Documents.DrawingDocumentController).SaveSelectionAsCodeSnippet()
        End If
    End Sub

#End Region

#Region " Search "

    ''' <summary>
    ''' Find and Replace differ only in ShowReplaceOptions. Both show the shared search window,
    ''' focus and select its search text, and set MainForm as its owner.
    ''' </summary>
    Public Sub FindSymbol()
        m_SearchWindow.ShowReplaceOptions = False
        m_SearchWindow.Show()
        m_SearchWindow.BringToFront()
        m_SearchWindow.cboSearchText.Focus()
        m_SearchWindow.cboSearchText.SelectAll()
        m_SearchWindow.Owner = MainForm
    End Sub

    Public Sub ReplaceSymbol()
        m_SearchWindow.ShowReplaceOptions = True
        m_SearchWindow.Show()
        m_SearchWindow.BringToFront()
        m_SearchWindow.cboSearchText.Focus()
        m_SearchWindow.cboSearchText.SelectAll()
        m_SearchWindow.Owner = MainForm
    End Sub

#End Region

#Region " Help "

    ''' <summary>
    ''' The help file is expected beside the executable in the startup folder.
    ''' </summary>
    Public Shared Function GetHelpFileNamePath() As String
        Dim path2Help As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, OdmInfo.HelpFileName)
        Return path2Help
    End Function

    ''' <summary>
    ''' This overload forwards 0 to the other ShowHelpContents overload.
    ''' </summary>
    Public Sub ShowHelpContents()
        ShowHelpContents(0)
    End Sub

#End Region

#End Region

End Class
