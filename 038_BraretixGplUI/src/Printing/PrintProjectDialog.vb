' Lets the user choose project worksheets from a checkbox tree, optionally add a generated report
' and a cover page, and send them to a ProjectPrinter for printing or preview. Load wires the tree
' to the application's project. Every checkbox change recomputes CanPrint to enable or disable the
' print buttons. Print and Preview first rebuild the selected-document list and a fresh
' ProjectPrinter from the application's default print settings. They then attach a report
' PrintDocument, cached or built on demand, and a cover page built from the text boxes and project
' metadata. Closing clears the selection and stores the cover image path in user settings.
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.Panes
Imports Braretix.Gpl.UI.Reports
Imports System.Drawing.Printing
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars

Namespace Printing
Public Class PrintProjectDialog

#Region "Members"
    ''' <summary>
    ''' Holds the Tag of every checked tree node. It is cleared and refilled at the start of each
    ''' Print or Preview click, and cleared again on close.
    ''' </summary>
    Private m_SelectedDocuments As New List(Of IDocument)
    Private m_Application As GplApplication
    ''' <summary>
    ''' Replaced by a new instance on every Print or Preview click, so nothing set on it survives
    ''' between clicks.
    ''' </summary>
    Private m_ProjectPrinter As ProjectPrinter
    ''' <summary>
    ''' Cached report document. Options sets it when its dialog returns Yes, and the first Print
    ''' with the report box checked also sets it. Later clicks reuse it instead of building a new
    ''' report.
    ''' </summary>
    Private m_ReportPrintDocument As PrintDocument
#End Region

#Region "Properties"
    ''' <summary>
    ''' Must be assigned before the form loads, because Load, Page Setup, printing and cover-page
    ''' creation all dereference it.
    ''' </summary>
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property
#End Region

#Region "Events Handlers"

    Private Sub PrintProjectDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        peWorksheets.DisplayMode = ProjectExplorerDisplayMode.ShowCustomBlockOnly
        peWorksheets.IsOnMainUI = False
        peWorksheets.Application = m_Application
        peWorksheets.ProjectManager = m_Application.ProjectManager
        peWorksheets.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.Default
        peWorksheets.Nodes(0).Override.NodeStyle = NodeStyle.CheckBox
        ' The cover-page title defaults to the root node's text.
        txtTitle.Text = peWorksheets.Nodes(0).ToString()
        ' Restores the last cover image path; the Closed handler writes it back.
        txtImage.Text = My.Settings.PrintImagePath
    End Sub

    Private Sub PrintProjectDialog_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        m_SelectedDocuments.Clear()
        m_ReportPrintDocument = Nothing
        peWorksheets.Dispose()
        peWorksheets = Nothing
        ' The text box is still readable here even though the tree above has already been
        ' disposed.
        My.Settings.PrintImagePath = txtImage.Text
        MyBase.Dispose()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        SetupProjectPinter()
        Dim cvp As CoverPage = Nothing
        Dim rpd As PrintDocument = Nothing
        ' With the report box unchecked, rpd stays Nothing and no report is passed on.
        If ckbPrintReport.Checked Then
            ' No cached document yet: build a configuration without showing its dialog, apply its
            ' options, keep the resulting document for later clicks, and dispose the
            ' configuration.
            If m_ReportPrintDocument Is Nothing Then
                Dim cfg As ReportConfiguration = Me.CreateReportConfig()
                cfg.SetOptions()
                m_ReportPrintDocument = cfg.Report.PrintDocument
                rpd = m_ReportPrintDocument
                cfg.Dispose()
            Else
                rpd = m_ReportPrintDocument
            End If
        End If
        If ckbCoverPage.Checked Then
            cvp = Me.CreateCoverPage()
        End If
        ' cvp stays Nothing unless the cover-page box is checked.
        m_ProjectPrinter.PrintDocuments(m_SelectedDocuments, rpd, cvp)
        ' The dialog closes only when the printer reports IsWorkDone; otherwise it stays open so
        ' the user can adjust the selection and try again.
        If m_ProjectPrinter.IsWorkDone Then
            Me.Close()
        End If
    End Sub

    Private Sub btnPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintPreview.Click
        SetupProjectPinter()
        Dim cvp As CoverPage = Nothing
        Dim rpd As PrintDocument = Nothing
        If ckbPrintReport.Checked Then
            If m_ReportPrintDocument Is Nothing Then
                Dim cfg As ReportConfiguration = Me.CreateReportConfig()
                cfg.SetOptions()
                ' The document built here is not stored in m_ReportPrintDocument, so the next
                ' click without an Options result builds a new one.
                rpd = cfg.Report.PrintDocument
                cfg.Dispose()
            Else
                rpd = m_ReportPrintDocument
            End If
        End If
        If ckbCoverPage.Checked Then
            cvp = Me.CreateCoverPage()
        End If
        m_ProjectPrinter.PrintPreviewDocuments(m_SelectedDocuments, rpd, cvp)
        If m_ProjectPrinter.IsWorkDone Then
            Me.Close()
        End If
    End Sub

    Private Sub btnOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOptions.Click
        Dim cfg As ReportConfiguration = Me.CreateReportConfig()
        cfg.ShowDialog(Form.ActiveForm)
        ' Only a Yes result keeps the configured report; any other result discards it when the
        ' configuration is disposed.
        If cfg.DialogResult = DialogResult.Yes Then
            m_ReportPrintDocument = cfg.Report.PrintDocument
        End If
        cfg.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim openDialog As New OpenFileDialog
        openDialog.Filter = "Images (*.png;*.jpg;*.bmp)|*.png;*.jpg;*.bmp"
        openDialog.Multiselect = False
        If openDialog.ShowDialog() = DialogResult.OK Then
            txtImage.Text = openDialog.FileName
        End If
    End Sub

    Private Sub btnPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPageSetup.Click
        Dim pageDialog As New PageSetupDialog
        pageDialog.Document = Nothing
        ' When no printer is installed, or the printer list cannot be read, the dialog gets no
        ' PrintDocument instead of the application default.
        pageDialog.PrintDocument = If(IsPrinterInstalled(), m_Application.DefaultPrintDocument, Nothing)
        pageDialog.SelectedTab = 0
        pageDialog.ShowDialog(Form.ActiveForm)
    End Sub

    Private Sub ckbPrintReport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbPrintReport.CheckedChanged
        ' The three assignments below take their final values from CanPrint, so the print buttons
        ' stay enabled while worksheets or a cover page are selected, even with this box
        ' unchecked.
        btnOptions.Enabled = ckbPrintReport.Checked
        btnPrint.Enabled = ckbPrintReport.Checked
        btnPrintPreview.Enabled = ckbPrintReport.Checked
        btnPrint.Enabled = Me.CanPrint()
        btnPrintPreview.Enabled = Me.CanPrint()
    End Sub

    Private Sub ckbCoverPage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbCoverPage.CheckedChanged
        btnBrowse.Enabled = ckbCoverPage.Checked
        txtImage.Enabled = ckbCoverPage.Checked
        txtDescription.Enabled = ckbCoverPage.Checked
        txtTitle.Enabled = ckbCoverPage.Checked
        lblTitle.Enabled = ckbCoverPage.Checked
        lblDescription.Enabled = ckbCoverPage.Checked
        lblImage.Enabled = ckbCoverPage.Checked
        btnPrint.Enabled = Me.CanPrint()
        btnPrintPreview.Enabled = Me.CanPrint()
    End Sub

    Private Sub peWorksheets_AfterCheck(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles peWorksheets.AfterCheck
        ' The root node (no parent) is forced back to unchecked, so only child nodes ever count as
        ' selected documents.
        If e.TreeNode.Parent Is Nothing Then
            e.TreeNode.CheckedState = CheckState.Unchecked
        Else
            btnPrint.Enabled = Me.CanPrint()
            btnPrintPreview.Enabled = Me.CanPrint()
        End If
    End Sub

    Private Sub toolbarManagerProjectExplorer_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles toolbarManagerProjectExplorer.ToolClick
        ' Expands the whole subtree under the active node before its check states are changed.
        peWorksheets.ActiveNode.ExpandAll(ExpandAllType.Always)
        Select Case e.Tool.Key
            Case "SelectAll"
                peWorksheets.ActiveNode.CheckedState = CheckState.Checked
                Me.CheckUncheckTreeNode(peWorksheets.ActiveNode.Nodes, True)
            Case "DeselectAll"
                peWorksheets.ActiveNode.CheckedState = CheckState.Unchecked
                Me.CheckUncheckTreeNode(peWorksheets.ActiveNode.Nodes, False)
            ' Clears every check under the active node, then re-checks only the first node of each
            ' distinct text within each sibling group.
            Case "SelectAllUnique"
                peWorksheets.ActiveNode.CheckedState = CheckState.Checked
                Me.CheckUncheckTreeNode(peWorksheets.ActiveNode.Nodes, False)
                Me.CheckUniqueTreeNode(peWorksheets.ActiveNode.Nodes)
        End Select
    End Sub

#End Region

#Region "Private methods"

    Private Function IsPrinterInstalled() As Boolean
        Dim result As Boolean = True
        Try
            ' Any exception while enumerating printers is treated as no printer installed.
            result = PrinterSettings.InstalledPrinters.Count > 0
        Catch ex As System.Exception
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Documents are collected before the printer is created. Printer settings, page settings and
    ''' origin all come from the application's default PrintDocument.
    ''' </summary>
    Private Sub SetupProjectPinter()
        m_SelectedDocuments.Clear()
        Me.FindAndInsertAllSelectedDocuments(peWorksheets.Nodes)
        m_ProjectPrinter = New ProjectPrinter
        m_ProjectPrinter.PrinterSettings = m_Application.DefaultPrintDocument.PrinterSettings
        m_ProjectPrinter.PageSettings = m_Application.DefaultPrintDocument.DefaultPageSettings
        m_ProjectPrinter.OriginAtMargins = m_Application.DefaultPrintDocument.OriginAtMargins
        m_ProjectPrinter.Project = m_Application.ProjectManager.Project()
        m_ProjectPrinter.ResourceViewers = m_Application.ResourcesViewer.ResourceViewers
    End Sub

    ''' <summary>
    ''' Recurses depth first and sets every descendant to the same state, whatever its previous
    ''' state.
    ''' </summary>
    Private Sub CheckUncheckTreeNode(ByVal trNodeCollection As TreeNodesCollection, ByVal isCheck As Boolean)
        For Each node As UltraTreeNode In trNodeCollection
            If isCheck Then
                node.CheckedState = CheckState.Checked
            Else
                node.CheckedState = CheckState.Unchecked
            End If
            If node.Nodes.Count > 0 Then
                CheckUncheckTreeNode(node.Nodes, isCheck)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The seen-text list is local to each call, so duplicates are detected only among siblings.
    ''' For siblings A, B, A, the first A and B are checked and the second A keeps its state. A node
    ''' with the same text under another parent is checked again.
    ''' </summary>
    Private Sub CheckUniqueTreeNode(ByVal trNodeCollection As TreeNodesCollection)
        Dim selectedNode As New List(Of String)

        For Each node As UltraTreeNode In trNodeCollection
            If Not selectedNode.Contains(node.ToString()) Then
                node.CheckedState = CheckState.Checked
            End If
            selectedNode.Add(node.ToString())

            If node.Nodes.Count > 0 Then
                CheckUniqueTreeNode(node.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search that returns on the first checked node found at any level.
    ''' </summary>
    Private Function IsAnyNodeChecked(ByVal trNodeCollection As TreeNodesCollection) As Boolean
        For Each node As UltraTreeNode In trNodeCollection
            If node.CheckedState = CheckState.Checked Then
                Return True
            End If
            If node.Nodes.Count > 0 AndAlso IsAnyNodeChecked(node.Nodes) Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Function CanPrint() As Boolean
        ' Printing is allowed when at least one node is checked or either extra (report or cover
        ' page) is requested.
        Return Me.IsAnyNodeChecked(peWorksheets.Nodes) OrElse ckbPrintReport.Checked OrElse ckbCoverPage.Checked
    End Function

    ''' <summary>
    ''' Pre-order traversal adds a parent's Tag before its children's, so documents keep tree order.
    ''' </summary>
    Private Sub FindAndInsertAllSelectedDocuments(ByVal trNodeCollection As Infragistics.Win.UltraWinTree.TreeNodesCollection)
        For Each node As UltraTreeNode In trNodeCollection
            If node.CheckedState = CheckState.Checked Then
                m_SelectedDocuments.Add(node.Tag)
            End If
            If node.Nodes.Count > 0 Then
                FindAndInsertAllSelectedDocuments(node.Nodes)
            End If
        Next
    End Sub

    Private Function CreateCoverPage() As CoverPage
        ' Combines the user's cover text and image path with the device name and project author.
        ' Both project dates are formatted with the fixed pattern yyyy/MM/dd.
        Dim cp As New CoverPage
        cp.ImageFilePath = txtImage.Text
        cp.Title = txtTitle.Text
        cp.Description = txtDescription.Text

        cp.ControlerName = m_Application.DevicePlatform.Device.Name
        cp.Author = m_Application.ProjectManager.Project.Author
        cp.CreationDate = m_Application.ProjectManager.Project.CreationDate.ToString("yyyy/MM/dd")
        cp.LastModifiedDate = m_Application.ProjectManager.Project.LastModificationDate.ToString("yyyy/MM/dd")

        Return cp
    End Function

    ''' <summary>
    ''' Each call gives the new Report its own blank PrintDocument. The configuration is bound to
    ''' the current project and starts with an empty subreport list.
    ''' </summary>
    Private Function CreateReportConfig() As ReportConfiguration
        Dim reportCfg As New ReportConfiguration
        reportCfg.Report = New Report
        Dim rptPrintDoc As New PrintDocument
        reportCfg.Report.PrintDocument = rptPrintDoc
        reportCfg.Project = m_Application.ProjectManager.Project()
        reportCfg.IsFromPrintProject = True
        reportCfg.Subreports.Clear()

        For Each rscViewer As Gpl.UI.UIPlatforms.ResourceViewers.IResourceViewer In m_Application.ResourcesViewer.ResourceViewers
            ' Only resource viewers whose control is a DataGridView become table subreports,
            ' titled with the viewer's name and limited to its printable columns; all other
            ' viewers are skipped.
            If TypeOf rscViewer.Control Is System.Windows.Forms.DataGridView Then
                Dim dataGridViewTable As New SubreportDataGridViewTable(DirectCast(rscViewer.Control, System.Windows.Forms.DataGridView))
                dataGridViewTable.Title = rscViewer.ViewerName
                dataGridViewTable.PrintableColumns = rscViewer.PrintableColumns
                reportCfg.Subreports.Add(dataGridViewTable)
            End If
        Next

        Return reportCfg
    End Function
#End Region

End Class
End Namespace
