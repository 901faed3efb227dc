' Hosts a layout template control for one layout document and drives the contextual ribbon tools
' that act on it. On Load the view subscribes to the document's name changes and builds the first
' template. On Show it registers the ribbon tools and then sets the protect button's state.
' FocusLost or Close removes those tools again. Template events and tool clicks keep each other in
' step through the shared m_ManualChange guard, which stops programmatic check changes from being
' handled as user clicks. Validation walks the document's layout tree and loads the errors it
' finds into the panel's list.
Imports System.Drawing.Printing
Imports Braretix.Gpl.Layout.[Default].Documents
Imports Braretix.Gpl.Layout.[Default].Documents.Synchronization
Imports Braretix.Gpl.Layout.[Default].Documents.LayoutTree
Imports Braretix.Gpl.Layout.[Default].Views.Template
Imports Braretix.Gpl.Layout.[Default].Views.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Synchronization
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model.Project
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Documents.Views
Imports Braretix.Gpl.UI.UIPlatforms.Synchronization
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Controls
Imports Infragistics.Win.UltraWinToolbars

Namespace Views
    Public Class DefaultLayoutDocumentView
        Implements IDocumentView

        Private m_Locked As Boolean 'Gets if the layout is locked
        ''' <summary>
        ''' Declared WithEvents, so each assignment in ReloadTemplate moves the Handles
        ''' m_LayoutTemplate subscriptions from the old template to the new one.
        ''' </summary>
        Private WithEvents m_LayoutTemplate As DefaultLayoutTemplate 'Layout template of the view
        ''' <summary>
        ''' Load, Show, Close and the tool handlers use this field without a null check, so it must
        ''' be assigned before the view is loaded or shown.
        ''' </summary>
        Private WithEvents m_DocumentController As DefaultLayoutDocumentController 'Gets or sets the controller of the view
        ''' <summary>
        ''' Set while the view itself changes a tool's Checked state. Any click handler or
        ''' template-event handler that runs during that change sees the flag and returns, which
        ''' stops a feedback loop between the ribbon and the template.
        ''' </summary>
        Private m_ManualChange As Boolean 'Used to prevent double event firing
#Region "Properties"
        ''' <summary>
        ''' The Layout Template used to display variables
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LayoutTemplate() As DefaultLayoutTemplate
            Get
                Return m_LayoutTemplate
            End Get
        End Property

        ''' <summary>
        ''' Forwards to the typed property. CType throws InvalidCastException when the value is a
        ''' controller of another type; Nothing passes through.
        ''' </summary>
        Private Property IDocumentView_DocumentController() As Braretix.Gpl.UI.Documents.DocumentController Implements IDocumentView.DocumentController
            Get
                Return DocumentController
            End Get
            Set(value As Braretix.Gpl.UI.Documents.DocumentController)
                DocumentController = CType(value, DefaultLayoutDocumentController)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the controller of the view
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DocumentController() As DefaultLayoutDocumentController
            Get
                Return m_DocumentController
            End Get

            Set
                m_DocumentController = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the document model to which the view is attached to
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DocumentModel() As DefaultLayoutDocument
            Get
                ' Throws if the controller is not set or its document is not a
                ' DefaultLayoutDocument.
                Return CType(DocumentController.Document, DefaultLayoutDocument)
            End Get
        End Property

        Private Property IDocumentView_Text() As String Implements IDocumentView.Text
            Get
                Return Me.Text
            End Get
            Set
                Me.Text = Value
            End Set
        End Property
        ''' <summary>
        ''' Lock or unlock the view
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Locked() As Boolean
            Get
                Return m_Locked
            End Get
            Set
                m_Locked = Value
            End Set
        End Property
#End Region
        'Occurs when the layout template has changed
        Public Event LayoutTemplateChanged(ByVal sender As Object, ByVal e As LayoutTemplateChangedArgs)


#Region "Control Events"

        ''' <summary>
        ''' The handler added here is removed in LayoutView_FormClosed, so the document holds no
        ''' reference to a closed view.
        ''' </summary>
        Private Sub LayoutView_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            ' Init Properties Here
            AddHandler DirectCast(m_DocumentController.Document, INotifyPropertyChanged).PropertyChanged, AddressOf OnDocumentNameChanged
            Me.Text = DocumentController.Document.Name
            ' The icon is optional: when no value is registered under this key, the form keeps its
            ' default icon.
            Dim cpv As Object = CustomizablePropertyManager.GetPropertyValue(GetType(IDocumentView), "Braretix.Gpl.Layout.Default.Views.DefaultLayoutDocumentViewIcon")
            If cpv IsNot Nothing Then
                Me.Icon = DirectCast(cpv, Drawing.Icon)
            End If
            ' On first load no template exists yet, so ReloadTemplate takes the project's
            ' measurement system and Design mode.
            ReloadTemplate()
        End Sub

        Private Sub LayoutView_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
            ' Checked first, because the controller or its document may already be gone when the
            ' form closes.
            If m_DocumentController IsNot Nothing AndAlso m_DocumentController.Document IsNot Nothing Then
                RemoveHandler DirectCast(m_DocumentController.Document, INotifyPropertyChanged).PropertyChanged, AddressOf OnDocumentNameChanged
            End If
        End Sub
#End Region 'Control Events

#Region "Document Tools events"
        ''' <summary>
        ''' Update the document name on changed
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub OnDocumentNameChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.PropertyChangedEventArgs)
            ' Only the "Name" property is acted on; every other property change of the document is
            ' ignored.
            If e.PropertyName = "Name" Then
                ' The name changed
                Me.Text = Me.m_DocumentController.Document.Name
            End If
        End Sub
        ''' <summary>
        ''' Sets the check state according to current layout behavior
        ''' </summary>
        ''' <param name="sender">Object used for the event</param>
        ''' <param name="e">Arguments of the event</param>
        ''' <remarks></remarks>
        Private Sub OnLayoutMeasurementSystemChanged(ByVal sender As Object, ByVal e As LayoutTemplateMeasurementSystemEventArgs) Handles m_LayoutTemplate.MeasurementSystemChanged
            ' Skipped when the change comes from the view's own handling. The guard is held while
            ' both tools are set, so their click handlers return without changing the template
            ' again.
            If Not m_ManualChange Then
                m_ManualChange = True

                Try
                    Dim metricButtonTool As StateButtonTool = DirectCast(m_DocumentController.Application.ToolBars.Tools("LayoutMetricMeasurement"), StateButtonTool)
                    ' The integer value of the new system picks the checked tool: 0 checks Metric
                    ' and 1 checks US. For example, a value of 1 leaves Metric unchecked and US
                    ' checked.
                    metricButtonTool.Checked = (CType(e.NewMeasurementSystem, Integer?) = 0)

                    Dim usStateButtonTool As StateButtonTool = DirectCast(m_DocumentController.Application.ToolBars.Tools("LayoutUSMeasurement"), StateButtonTool)
                    usStateButtonTool.Checked = (CType(e.NewMeasurementSystem, Integer?) = 1)

                Finally
                    ' Clearing the flag in Finally matters: if a lookup or cast throws and the
                    ' flag stays set, every later tool click and template event is ignored.
                    m_ManualChange = False
                End Try
            End If
        End Sub

        ''' <summary>
        '''  Sets the check state according to current layout behavior
        ''' </summary>
        ''' <param name="sender">Object used for the event</param>
        ''' <param name="e">Arguments of the event</param>
        ''' <remarks></remarks>
        Private Sub OnLayoutDisplayModeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_LayoutTemplate.DisplayModeChanged
            If Not m_ManualChange Then
                m_ManualChange = True

                Try
                    Dim displayModeTool As StateButtonTool = DirectCast(m_DocumentController.Application.ToolBars.Tools("LayoutDisplayMode"), StateButtonTool)
                    ' The "Preview" tool is checked only in Runtime mode; Design mode unchecks it.
                    displayModeTool.Checked = m_LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Runtime

                Finally
                    m_ManualChange = False
                End Try
            End If
        End Sub
#End Region

#Region "Methods : IDocumentView"
        ''' <summary>
        ''' Every screen point is reported as inside this view.
        ''' </summary>
        Public Function ContainsPoint(ByVal screenPoint As Drawing.Point) As Boolean Implements IDocumentView.ContainsPoint
            Return True
        End Function

        Public Sub Print(ByVal document As PrintDocument) Implements IDocumentView.Print
        End Sub

        Public Sub SetMdiParent(ByVal parent As Form) Implements IDocumentView.SetMdiParent
            Me.MdiParent = parent
        End Sub

        ''' <summary>
        ''' Order matters: RefreshProtectTool looks up "LayoutProtectLayout", which exists only
        ''' after RegisterLayoutDocumentTools has created it.
        ''' </summary>
        Private Sub IDocumentView_Show() Implements IDocumentView.Show
            Me.Text = m_DocumentController.Document.Name
            RegisterLayoutDocumentTools()
            RefreshProtectTool()
            MyBase.Show()
            Me.Activate()
        End Sub

        Private Sub IDocumentView_Close() Implements IDocumentView.Close
            ' The ribbon tools are removed before the form closes, so their handlers can no longer
            ' reach this view.
            FocusLost()
            Me.Close()
        End Sub

        Public Sub UpdateView() Implements IDocumentView.UpdateView
        End Sub
        ''' <summary>
        ''' Unregisters Layout commands
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub FocusLost()
            ' Removes the contextual ribbon entry that RegisterLayoutDocumentTools adds.
            UnRegisterLayoutDocumentTools()
        End Sub

#End Region

        ''' <summary>
        '''  Toggles between the design and runtime modes
        ''' </summary>
        ''' <param name="sender">Object used for the event</param>
        ''' <param name="e">Arguments of the event</param>
        ''' <remarks></remarks>
        Private Sub DisplayModeToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            ' A checked tool switches the template to Runtime and an unchecked one to Design. The
            ' template's DisplayModeChanged event then resyncs the tool under the guard.
            If Not m_ManualChange Then
                If CType(e.Tool, StateButtonTool).Checked Then
                    m_LayoutTemplate.SetDisplayMode(DefaultLayoutDisplayMode.Runtime)
                Else
                    m_LayoutTemplate.SetDisplayMode(DefaultLayoutDisplayMode.Design)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Displays the Reorder dialog
        ''' </summary>
        ''' <param name="sender">Object used for the event</param>
        ''' <param name="e">Arguments of the event</param>
        ''' <remarks></remarks>
        Private Sub ReorderToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            ' The dialog edits the document's layout tree. Only on OK is the template rebuilt, so
            ' the display follows the new order, and the project flagged as changed. Cancel leaves
            ' both untouched, and Using disposes the form either way.
            Using frm As DefaultLayoutReorderForm = New DefaultLayoutReorderForm(Me.DocumentModel.LayoutTree)
                frm.ShowDialog()
                If frm.DialogResult = DialogResult.OK Then
                    ReloadTemplate()
                    Me.m_DocumentController.Application.ProjectManager.Project.NotifyProjectChanged()
                End If
            End Using
        End Sub
        ''' <summary>
        ''' Export current layout
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ExportLayout()
            ' The export itself is done by the controller; this wrapper lets the ribbon lambda
            ' call it.
            DocumentController.ExportLayout()
        End Sub
        ''' <summary>
        ''' Import a layout from CSV file
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ImportLayout()
            DocumentController.ImportLayout()
        End Sub
        ''' <summary>
        ''' Protect or unprotect the layout, depending on layout state
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ProtectLayout()
            ' Protection is done by the controller; the tool's caption and image are updated only
            ' by RefreshProtectTool.
            DocumentController.ProtectLayout()
        End Sub
        ''' <summary>
        ''' Toggles the measurement system
        ''' </summary>
        ''' <param name="sender">Object used for the event</param>
        ''' <param name="e">Arguments of the event</param>
        ''' <remarks></remarks>
        Private Sub MeasurementSystemToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            ' Metric and US act as a radio pair. Clicking the tool that is already checked
            ' unchecks it, so the handler checks it again under the guard. Clicking the other tool
            ' sets the template's measurement system, and the template's MeasurementSystemChanged
            ' handler then unchecks the previous tool.
            If Not m_ManualChange Then
                If Not CType(e.Tool, StateButtonTool).Checked Then
                    m_ManualChange = True
                    Try
                        ' Cancel toggling Tool check
                        CType(e.Tool, StateButtonTool).Checked = True
                    Finally
                        m_ManualChange = False
                    End Try
                Else
                    If m_LayoutTemplate IsNot Nothing Then

                        ' The keys match those given in RegisterLayoutDocumentTools; any other key
                        ' leaves the template unchanged.
                        Select Case e.Tool.Key
                            Case "LayoutMetricMeasurement"
                                m_LayoutTemplate.MeasurementSystem = Braretix.Network.Data.MeasurementSystem.Metric

                            Case "LayoutUSMeasurement"
                                m_LayoutTemplate.MeasurementSystem = Braretix.Network.Data.MeasurementSystem.US
                        End Select
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Save the project
        ''' </summary>
        ''' <param name="sender">Object used for the event</param>
        ''' <param name="e">Arguments of the event</param>
        ''' <remarks></remarks>
        Private Sub SaveToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            ' Runs the synchronization dialog modally, owned by the main form, with a creator
            ' built on this document model so synchronization targets this document. Using
            ' disposes the dialog afterwards.
            Using synchro As New Braretix.Gpl.UI.UIPlatforms.Synchronization.Synchronization()
                synchro.HelpKeyword = "0"
                synchro.Text = "Configuration Assistant Synchronization"
                synchro.Application = DocumentController.Application
                synchro.SynchronizationManagerCreator = New DefaultLayoutSynchronizationManagerCreator(DocumentModel)
                synchro.ShowDialog(DocumentController.Application.MainForm)
            End Using
        End Sub
        ''' <summary>
        ''' open scheme manager
        ''' </summary>
        ''' <param name="sender">Object used for the event</param>
        ''' <param name="e">Arguments of the event</param>
        ''' <remarks></remarks>
        Private Sub SchemesToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            Using frmSchemes As New DefaultLayoutSynchronizationSchemesForm()
                frmSchemes.Application = DocumentController.Application
                frmSchemes.SynchronizationSchemeManager = DocumentModel.SynchronizationSchemeManager
                ' Cancel returns at once, so the project is never flagged as changed in that case.
                If (frmSchemes.ShowDialog(DocumentController.Application.MainForm) = DialogResult.Cancel) Then
                    Return
                End If
            End Using
            ' Runs after the form is disposed. The scheme manager belongs to the document model,
            ' so it is still available here, and the project is flagged only when its scheme
            ' container reports a change.
            If DocumentModel.SynchronizationSchemeManager.SchemeContainer.HasChanged() Then
                m_DocumentController.Application.ProjectManager.Project.NotifyProjectChanged()
            End If
        End Sub

        ''' <summary>
        ''' Unregisters Layout commands
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UnRegisterLayoutDocumentTools()
            Dim rtool As RibbonToolHelper = New RibbonToolHelper(m_DocumentController.Application.ToolBars.Ribbon)
            rtool.RemoveRibbonContext("Configuration Assistant", True)
        End Sub
        ''' <summary>
        ''' Registers Layout specific commands
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub RegisterLayoutDocumentTools()
            ' With no template yet, this falls back to the project's measurement system and Design
            ' mode, matching what ReloadTemplate would create, so the initial checked states agree
            ' with the template.
            Dim measureSystem As MeasurementSystem = CType(If(m_LayoutTemplate IsNot Nothing, m_LayoutTemplate.MeasurementSystem, DocumentController.Document.Project.MeasurementSystem), MeasurementSystem)
            Dim mode As DefaultLayoutDisplayMode = CType(If(m_LayoutTemplate IsNot Nothing, m_LayoutTemplate.DisplayMode, DefaultLayoutDisplayMode.Design), DefaultLayoutDisplayMode)

            Dim rtool As RibbonToolHelper = New RibbonToolHelper(m_DocumentController.Application.ToolBars.Ribbon)
            ' These keys are the ones other methods look up later, such as "LayoutDisplayMode",
            ' "LayoutProtectLayout", "LayoutMetricMeasurement" and "LayoutUSMeasurement".
            Dim reorder As ButtonTool = rtool.CreateButtonTool("LayoutReorder", "Reorder", GplApplication.GetApplicationImage("Reorder"), AddressOf Me.ReorderToolClick)
            Dim displayModeTool As StateButtonTool = rtool.CreateStateTool("LayoutDisplayMode", "Preview", GplApplication.GetApplicationImage("ToggleDesignRuntimeLarge"), mode = DefaultLayoutDisplayMode.Runtime, AddressOf Me.DisplayModeToolClick)
            Dim exportA As ButtonTool = rtool.CreateButtonTool("LayoutExportLayout", "Export Assistant", GplApplication.GetApplicationImage("ExportLayoutLarge"), Sub() ExportLayout())
            Dim importA As ButtonTool = rtool.CreateButtonTool("LayoutImportLayout", "Import Assistant", GplApplication.GetApplicationImage("ImportLayoutLarge"), Sub() ImportLayout())
            ' Created with the unlocked image and "Protect" caption; IDocumentView_Show then calls
            ' RefreshProtectTool to match the document's actual protection state.
            Dim protect As ButtonTool = rtool.CreateButtonTool("LayoutProtectLayout", "Protect", GplApplication.GetApplicationImage("UnlockedLarge"), Sub() ProtectLayout())

            ' Each state tool is checked only when measureSystem equals its own system, so at most
            ' one of Metric and US starts checked.
            Dim Metric As StateButtonTool = rtool.CreateStateTool("LayoutMetricMeasurement", "Metric", GplApplication.GetApplicationImage("MeasurementLarge"), measureSystem = Braretix.Network.Data.MeasurementSystem.Metric, AddressOf Me.MeasurementSystemToolClick)
            Dim US As StateButtonTool = rtool.CreateStateTool("LayoutUSMeasurement", "US", GplApplication.GetApplicationImage("MeasurementLarge"), measureSystem = Braretix.Network.Data.MeasurementSystem.US, AddressOf Me.MeasurementSystemToolClick)
            Dim measPopup As PopupMenuTool = rtool.CreatePopupTool("LayoutMeasurementPopup", "Measurement System", GplApplication.GetApplicationImage("MeasurementLarge"), New ToolBase() {Metric, US})

            Dim manage_schemes As ButtonTool = rtool.CreateButtonTool("LayoutManageSchemes", "Manage Configuration Schemes...", GplApplication.GetApplicationImage("ResourcesViewer"), AddressOf Me.SchemesToolClick)
            Dim synchro As ButtonTool = rtool.CreateButtonTool("LayoutSave", "Synchronize Configuration...", GplApplication.GetApplicationImage("Synchronize"), AddressOf Me.SaveToolClick)
            ' A segmented popup: clicking the main part runs SaveToolClick directly, and the
            ' drop-down offers the synchronize and scheme-management buttons.
            Dim saveAll As PopupMenuTool = rtool.CreateSegmentedPopupTool("LayoutSavePopup", "Save", GplApplication.GetApplicationImage("SaveLarge"), New ToolBase() {synchro, manage_schemes}, AddressOf Me.SaveToolClick)
            Dim validate As ButtonTool = rtool.CreateButtonTool("LayoutValidate", "Validate", GplApplication.GetApplicationImage("Validation"), AddressOf OnValidationToolClick)

            'Contextual Group
            Dim groupContext As ContextualTabGroup = rtool.AddRibbonContext(" Configuration Assistant ", "Configuration Assistant")
            'Tab
            Dim mainTab As RibbonTab = rtool.AddRibbonContextTab(groupContext, "Design")
            'document group
            Dim documentGroup As RibbonGroup = rtool.AddRibbonTabGroup(mainTab, "Document")
            rtool.AddRibbonGroupTool(documentGroup, exportA, False)
            rtool.AddRibbonGroupTool(documentGroup, importA, False)

            rtool.AddRibbonGroupTool(documentGroup, protect, False)
            'tool group
            Dim viewGroup As RibbonGroup = rtool.AddRibbonTabGroup(mainTab, "View")
            rtool.AddRibbonGroupTool(viewGroup, displayModeTool, False)
            rtool.AddRibbonGroupTool(viewGroup, reorder, False)

            'Configuration tool group
            Dim configGroup As RibbonGroup = rtool.AddRibbonTabGroup(mainTab, "Configuration")
            rtool.AddRibbonGroupTool(configGroup, saveAll, False)
            rtool.AddRibbonGroupTool(configGroup, measPopup, False)
            rtool.AddRibbonGroupTool(configGroup, validate, False)
        End Sub

        ''' <summary>
        ''' Reloads the template for the current document
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ReloadTemplate()
            Try
                ' Layout is suspended while the template is swapped, and Finally resumes it even
                ' when building the new template throws.
                LayoutLogic.SuspendLayout(Me)

                ' Remove the current template
                PanelWithDockedListView1.pnlLayoutTemplate.Controls.Clear()

                ' Create a new one
                Dim measureSystem As MeasurementSystem = Me.DocumentModel.Project.MeasurementSystem
                Dim displayMode As DefaultLayoutDisplayMode = DefaultLayoutDisplayMode.Design
                ' The old template is kept so it can be passed to LayoutTemplateChanged and
                ' disposed only after subscribers have seen it.
                Dim oldTemplate As DefaultLayoutTemplate = m_LayoutTemplate

                If m_LayoutTemplate IsNot Nothing Then
                    ' Carries the user's current measurement system and display mode into the new
                    ' template, so a reload such as the one after Reorder does not reset them.
                    measureSystem = m_LayoutTemplate.MeasurementSystem.Value
                    displayMode = m_LayoutTemplate.DisplayMode

                    ' Setting the WithEvents field to Nothing detaches the handlers from the old
                    ' template before the new one is built.
                    m_LayoutTemplate = Nothing
                End If

                ' This assignment hooks the handlers to the new template, so the measurement and
                ' display-mode settings below reach the handlers that sync the ribbon tools.
                m_LayoutTemplate = New DefaultLayoutTemplate(DocumentModel, m_DocumentController.Application)
                m_LayoutTemplate.Dock = DockStyle.Fill
                m_LayoutTemplate.BorderStyle = BorderStyle.None
                m_LayoutTemplate.Location = New Drawing.Point(0, 0)
                m_LayoutTemplate.Name = "LayoutTemplate"

                m_LayoutTemplate.MeasurementSystem = measureSystem
                m_LayoutTemplate.SetDisplayMode(displayMode)
                PanelWithDockedListView1.pnlLayoutTemplate.Controls.Add(m_LayoutTemplate)

                ' Subscribers receive both the old and the new template while the old one is still
                ' undisposed, so they can detach from it.
                RaiseEvent LayoutTemplateChanged(Me, New LayoutTemplateChangedArgs(Me, oldTemplate, m_LayoutTemplate))

                ' On the first load there is no old template to dispose.
                If oldTemplate IsNot Nothing Then
                    oldTemplate.Dispose()
                End If

            Finally
                LayoutLogic.ResumeLayout(Me)
            End Try
        End Sub
        ''' <summary>
        ''' Refresh Protected layout tool button
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RefreshProtectTool()
            ' The tool must already be registered, which is why IDocumentView_Show calls this
            ' method after RegisterLayoutDocumentTools.
            Dim tool As ButtonTool = CType(DocumentController.Application.ToolBars.Tools("LayoutProtectLayout"), ButtonTool)
            Dim img As Drawing.Bitmap = If(Me.DocumentModel.PasswordProtected, GplApplication.GetApplicationImage("LockedLarge"), GplApplication.GetApplicationImage("UnlockedLarge"))
            ' The image's width picks the appearance slot: a width over 16 pixels, such as 32,
            ' goes to the large appearance, and 16 or less goes to the small one.
            If (img.Width > 16) Then
                tool.SharedProps.AppearancesLarge.Appearance.Image = img
            Else
                tool.SharedProps.AppearancesSmall.Appearance.Image = img
            End If

            ' The caption names the action the button will take, so a protected document shows
            ' "Unprotect".
            Dim Txt As String = If(Me.DocumentModel.PasswordProtected, "Unprotect", "Protect")
            tool.SharedProps.Caption = Txt
        End Sub
        ''' <summary>
        ''' Validate the layout project and fill the errors list
        ''' </summary>
        ''' <param name="sender">Object used for the event</param>
        ''' <param name="e"> Arguments of the event</param>
        ''' <remarks></remarks>
        Private Sub OnValidationToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            ' Each click rebuilds the full error list from the current tree and passes it to the
            ' panel.
            Me.PanelWithDockedListView1.LoadList(Me.GetErrors())
        End Sub
        ''' <summary>
        ''' Get the path of the node
        ''' </summary>
        ''' <param name="node">The node</param>
        ''' <returns>the path</returns>
        ''' <remarks></remarks>
        Private Function GetPath(ByVal node As IDefaultLayoutTreeNode) As String
            ' Walks from the node up to the root, putting each ancestor's name in front unless
            ' that ancestor is marked browse-over. For example, Width under Panel under a
            ' browse-over Group gives "Panel/Width". The node's own name is always included.
            Dim result As String = node.DisplayName
            Dim parent As IDefaultLayoutTreeNode = node.ParentNode
            Do While parent IsNot Nothing
                If Not BrowseOverNode(parent) Then
                    result = String.Format("{0}/{1}", parent.DisplayName, result)
                End If
                parent = parent.ParentNode
            Loop
            Return result
        End Function
        ''' <summary>
        ''' True if the node has not only to be browsed over but not added
        ''' to the error path
        ''' </summary>
        Private Function BrowseOverNode(ByVal node As IDefaultLayoutTreeNode) As Boolean
            ' GetCustomAttributes(True) also returns inherited attributes. Only an exact
            ' BrowseOverAttribute type matches, the first match's BrowseOver flag decides, and a
            ' node type without the attribute returns False, so it is kept in the path.
            Dim attr = node.GetType().GetCustomAttributes(True)
            Dim attributes = attr.Where(Function(member) member.GetType Is GetType(BrowseOverAttribute)).ToList()
            Return If(attributes.Count > 0, DirectCast(attributes(0), BrowseOverAttribute).BrowseOver, False)
        End Function
        ''' <summary>
        ''' Get the errors detailed list
        ''' </summary>
        ''' <returns>The list of errors</returns>
        ''' <remarks></remarks>
        Private Function GetErrors() As List(Of LayoutNodeErrorInfo)
            Dim result As New List(Of LayoutNodeErrorInfo)
            ' Declared outside the Try so the Catch can still report the variable name in its
            ' entry.
            Dim valueString As String = String.Empty
            'Search all the layout document tree nodes
            For Each node As DefaultLayoutEditorNode In GetDefaultLayoutTreeNodes(Of DefaultLayoutEditorNode)()
                Try
                    valueString = PropertyValueToString(node.VariableName)
                    Dim layoutVariable As Variable = Me.LayoutTemplate.VariableManager.GetVariable(valueString)
                    ' A missing variable and an out-of-sync variable give separate entries. Both
                    ' checks read layoutVariable, so at most one of them applies to a node.
                    If layoutVariable Is Nothing Then
                        'variable not found
                        result.Add(New LayoutNodeErrorInfo(node, valueString, $"Variable '{valueString}' was not found.", GetPath(node)) With {.PropertyInError = node.VariableName, .IsUnknownVariable = True})
                    End If

                    'The variable bindings have not the same range as the variable range.
                    If layoutVariable IsNot Nothing AndAlso Not layoutVariable.IsInSync Then
                        result.Add(New LayoutNodeErrorInfo(node, valueString, $"Variable '{valueString}' specified value does not comply with all referred configurations.", GetPath(node)) With {.PropertyInError = node.VariableName})
                    End If

                    'check all the formula properties
                    For Each formula As IExpressionFormulaProperty In CType(node, IExpressionFormulaPropertyContainer).FormulaProperties
                        If CType(formula, IExpressionProperty).IsExpressionInError Then
                            ' The formula's name is added to the node's path, so each formula
                            ' error points to its own property.
                            result.Add(New LayoutNodeErrorInfo(node, valueString, CType(formula, IExpressionProperty).ExpressionException.Message, $"{GetPath(node)}/{formula.Name}") With {.PropertyInError = formula})
                        End If
                    Next

                Catch expt As Exception
                    ' Any exception while checking a node adds one entry carrying the exception,
                    ' and the loop moves on. Entries already added for that node stay in the
                    ' result.
                    result.Add(New LayoutNodeErrorInfo(node, valueString, expt.Message, GetPath(node)) With {.Error = expt})
                End Try
            Next
            Return result
        End Function

        ''' <summary>
        ''' return the value of the property as string
        ''' </summary>
        ''' <param name="prop">The property</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function PropertyValueToString(ByVal prop As ObjectProperty) As String
            ' A missing property gives the literal "Nothing", a null or empty value gives an empty
            ' string, and any other value its ToString result. The returned text serves both as
            ' the variable lookup name and in error messages.
            Return If(prop IsNot Nothing, If(String.IsNullOrEmpty(CStr(prop.Value)), String.Empty, prop.Value.ToString), "Nothing")
        End Function

        ''' <summary>
        ''' Get the layout nodes of the specified type
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetDefaultLayoutTreeNodes(Of T As IDefaultLayoutTreeNode)() As List(Of T)
            Dim nodes As List(Of T) = New List(Of T)()
            ' The search starts at the tree's top-level children, so the tree root itself is never
            ' tested.
            For Each childNode As GenericLayoutNode In m_LayoutTemplate.LayoutDocument.LayoutTree.ChildNodes
                GetDefaultLayoutTreeNodes(Of T)(childNode, nodes)
            Next
            Return nodes
        End Function

        ''' <summary>
        ''' Get the layout nodes of the specified type
        ''' </summary>
        ''' <param name="node">The node to check</param>
        ''' <param name="items">The current items</param>
        ''' <remarks></remarks>
        Private Sub GetDefaultLayoutTreeNodes(Of T As IDefaultLayoutTreeNode)(ByVal node As IDefaultLayoutTreeNode, ByVal items As List(Of T))
            ' Matching uses the exact type, not subclasses. A matching node's children are not
            ' searched, and the recursion visits nodes in tree order, so the list follows the
            ' tree's order.
            If node.GetType Is GetType(T) Then
                items.Add(CType(node, T))
                Return
            End If
            If node.ChildNodes.Count > 0 Then
                For Each child As IDefaultLayoutTreeNode In node.ChildNodes
                    GetDefaultLayoutTreeNodes(Of T)(child, items)
                Next
            End If
        End Sub
    End Class
End Namespace
