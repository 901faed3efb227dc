' Base grid that keeps one row per project resource, each row tagged with a ResourceWrapper, and
' one column per ResourceGridColumn. SetApplication hooks the application's ProjectChanged event,
' AttachResourceManager hooks the current project's added and removed events, and each shown
' resource's PropertyChanged is hooked once while it has at least one row. Values reach cells
' through GetValue in AddResourceWrapperInView and UpdateRow, and user edits go back through
' SetValue in OnCellValueChanged; m_Updating tells the two apart. Right-click fills a popup from
' m_MenuItems, and clicks are dispatched by key through m_ToolActions.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Reports
Imports Infragistics.Win.UltraWinToolbars

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' Base of the resource viewers: a grid with one row per resource (the row's Tag holds its
    ''' <see cref="ResourceWrapper"/>) and one DataGridView column per <see cref="ResourceGridColumn"/>.
    ''' Rows follow the project's resources; a popup menu offers the tools added by the viewer.
    ''' </summary>
    Public MustInherit Class ResourceViewGrid
        Inherits DataGridView
        Implements IResourceViewer, IContextMenuProvider, ICustomButtonProvider

#Region "Fields"
        ''' <summary>
        ''' Key of the popup tool in m_ToolbarsManager, which ShowPopup uses to open it.
        ''' </summary>
        Private Const ContextMenuKey As String = "ResourceViewGridContextMenu"
        ''' <summary>
        ''' The built-in tool keys are matched in OnContextMenuToolClicked and looked up with
        ''' GetContextMenuItem.
        ''' </summary>
        Private Const FavoriteToolKey As String = "AddToFavorites"
        Private Const FindReferencesToolKey As String = "FindAllReferences"

        Private m_Application As GplApplication
        Private m_ResourceManager As ResourceManager
        ''' <summary>
        ''' In UsedOnly mode, resources that are not active are skipped when added; All passes True
        ''' to GetResources.
        ''' </summary>
        Private m_ViewMode As ResourceViewMode = ResourceViewMode.All
        Private m_SortEnabled As Boolean = True
        ''' <summary>
        ''' True while code writes cells, so OnCellValueChanged does not send those values back to
        ''' the resources.
        ''' </summary>
        Private m_Updating As Boolean
        Private m_ResourceGridColumns As New List(Of ResourceGridColumn)
        Private m_SupportedResourceTypes As New List(Of Type)
        Private m_CustomButtons As New List(Of CustomButtonInfo)
        Private m_ResourcePropertyNamesNetworkUpdate As New List(Of String)
        ''' <summary>
        ''' Holds one wrapper per resource across reloads while AutoCacheResourceWrappers is True.
        ''' Entries are pruned in ReloadAllResources and RemoveResourceWrapperFromView.
        ''' </summary>
        Private m_WrapperCache As New Dictionary(Of ResourceUsageInfo, ResourceWrapper)
        ''' <summary>
        ''' Keeps menu order and is the only list GetContextMenuItem searches, so a tool added to
        ''' m_ToolbarsManager alone is never found by key.
        ''' </summary>
        Private m_MenuItems As New List(Of ToolBase)
        ''' <summary>
        ''' Only tools added with callbacks get an entry here; the built-in tools have none.
        ''' </summary>
        Private m_ToolActions As New Dictionary(Of String, ContextMenuToolActionInfo)
        Private WithEvents m_ToolbarsManager As New UltraToolbarsManager
        ''' <summary>
        ''' Emptied and refilled on every right-click in OnMouseUp.
        ''' </summary>
        Private m_ContextMenu As New PopupMenuTool(ContextMenuKey)
#End Region 'Fields

#Region "Events"
        Public Event ResourceSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IResourceViewer.ResourceSelectionChanged
        Public Event ViewModeChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IResourceViewer.ViewModeChanged
#End Region 'Events

#Region "Constructor"
        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            RowHeadersVisible = False
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            BackgroundColor = SystemColors.Window
            BorderStyle = BorderStyle.None
            EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
            ' The popup must be in the manager's Tools before ShowPopup can open it by key.
            m_ToolbarsManager.Tools.Add(m_ContextMenu)
            Dim findReferences As New ButtonTool(FindReferencesToolKey)
            findReferences.SharedProps.Caption = "Find All References"
            ' Find All References is added first and unconditionally.
            ' UpdateContextMenuToolsVisibility relies on it being present.
            AddContextMenuItem(findReferences)
            ' Initialize runs last, after the grid and menu are set up. Field initializers of a
            ' derived class have not run yet at this point, so their fields still hold default
            ' values.
            Initialize()
        End Sub
#End Region 'Constructor

#Region "Abstract and overridable members"
        Public MustOverride ReadOnly Property ViewerName() As String Implements IResourceViewer.ViewerName

        Private ReadOnly Property Control As System.Windows.Forms.Control Implements IResourceViewer.Control
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Adds the supported resource types, the columns and the menu tools of the viewer.
        ''' </summary>
        Protected Overridable Sub Initialize()
        End Sub

        ''' <summary>
        ''' Called before rows are refreshed. refreshAll is True when every column is refreshed
        ''' (values read from the device), False when only the columns that follow property changes are.
        ''' </summary>
        Protected Overridable Sub OnBeforeRefresh(ByVal resourceWrappers As List(Of ResourceWrapper), ByVal refreshAll As Boolean)
        End Sub

        ''' <summary>
        ''' True when a wrapper is kept per resource and reused each time the rows are reloaded.
        ''' </summary>
        Public Overridable ReadOnly Property AutoCacheResourceWrappers() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable Function CreateResourceWrapper(ByVal resource As ResourceUsageInfo) As ResourceWrapper
            ' Called on a cache miss, or on every GetResourceWrapper call when caching is off.
            Return New ResourceWrapper(resource)
        End Function

        ''' <summary>
        ''' Returns wrappers grouped by the order of SupportedResourceTypes. Without a resource
        ''' manager it returns an empty list, which leaves the grid empty.
        ''' </summary>
        Protected Overridable Function GetAllResourceWrappers() As List(Of ResourceWrapper)
            Dim wrappers As New List(Of ResourceWrapper)
            If ResourceManager Is Nothing Then Return wrappers
            For Each resourceType As Type In SupportedResourceTypes
                For Each resource As ResourceUsageInfo In ResourceManager.GetResources(resourceType, ViewMode = ResourceViewMode.All)
                    wrappers.Add(GetResourceWrapper(resource))
                Next
            Next
            Return wrappers
        End Function

        Protected Overridable Function SupportsResourceType(ByVal resourceType As Type) As Boolean Implements IResourceViewer.SupportsResourceType
            ' A listed base type also accepts its subclasses, because the check is
            ' IsAssignableFrom against the resource's runtime type.
            Return SupportedResourceTypes.Any(Function(t) t.IsAssignableFrom(resourceType))
        End Function

        Protected Overridable Function CanChangeViewMode() As Boolean Implements IResourceViewer.CanChangeViewMode
            Return True
        End Function

        Protected Overridable Function IsCustomButtonVisible(ByVal button As CustomButtonInfo) As Boolean Implements ICustomButtonProvider.IsCustomButtonVisible
            Return True
        End Function

        Protected Overridable Sub SortResourceGridColumn()
            ' Sorts ascending by the first column, and only when that column is sortable.
            If Columns.Count > 0 AndAlso Columns(0).SortMode <> DataGridViewColumnSortMode.NotSortable Then Sort(Columns(0), ListSortDirection.Ascending)
        End Sub

        Protected Overridable Function CreateFavorite(ByVal wrapper As ResourceWrapper) As Favorite
            ' CType throws InvalidCastException when the resource is not an
            ' AdvancedConfigurableResource.
            Return New Favorite(CType(wrapper.Resource, AdvancedConfigurableResource))
        End Function

        Protected Overridable Sub FindAllResourceReferences()
            ' Only the first selected row, in row order, is searched for references.
            If SelectedRows.Count = 0 Then Return
            Application.SearchResultsPane.FindLimitedResourceBlockReferences(SelectedResourceWrappers(0).Resource)
        End Sub

        Protected Overridable ReadOnly Property MenuItems() As List(Of ToolBase)
            Get
                ' A copy is returned so that callers cannot change m_MenuItems. OnMouseUp builds
                ' the popup from whatever this returns.
                Return New List(Of ToolBase)(m_MenuItems)
            End Get
        End Property

        Protected Overridable Sub UpdateContextMenuToolsVisibility()
            ' Nothing is checked here before access, because the constructor always adds the
            ' find-references tool.
            GetContextMenuItem(FindReferencesToolKey).SharedProps.Visible = SelectedRows.Count > 0
            Dim favoriteTool As ToolBase = GetContextMenuItem(FavoriteToolKey)
            If favoriteTool IsNot Nothing Then favoriteTool.SharedProps.Visible = SelectedRows.Count > 0
            For Each action In m_ToolActions.Values
                ' Short-circuiting skips the query callback when the action is single-row and
                ' several rows are selected. For example, with 3 rows selected and multiApplicable
                ' False, the tool is hidden without calling the callback.
                action.Tool.SharedProps.Visible = (action.MultiApplicable OrElse SelectedRows.Count = 1) AndAlso action.QueryCallback.Invoke(action, SelectedResourceWrappers.ToArray())
            Next
        End Sub

        Protected Overridable Sub OnContextMenuToolClicked(ByVal tool As ToolBase)
            ' Built-in keys are handled first. The lookup below then runs callbacks for registered
            ' actions, whose keys cannot repeat a built-in key because the add methods refuse
            ' existing keys.
            Select Case tool.Key
                Case FindReferencesToolKey
                    FindAllResourceReferences()
                Case FavoriteToolKey
                    AddSelectedResourcesToFavorites()
            End Select
            Dim action As ContextMenuToolActionInfo = Nothing
            If m_ToolActions.TryGetValue(tool.Key, action) Then
                action.Callback.Invoke(action, SelectedResourceWrappers.ToArray())
                ' AutoRefresh rereads every column of the selected rows after the callback has
                ' changed them.
                If action.AutoRefresh Then RefreshSelectedResources()
            End If
        End Sub

        Protected Overridable Sub InternalResourceAdded(ByVal resource As ResourceUsageInfo)
            ' Inactive resources are dropped in UsedOnly view, and a resource that already has a
            ' row is not added a second time.
            If Not SupportsResourceType(resource.GetType()) Then Return
            If ViewMode = ResourceViewMode.UsedOnly AndAlso Not resource.Active Then Return
            If GetResourceWrapperFromResource(resource) IsNot Nothing Then Return
            AddResourceWrapperInView(GetResourceWrapper(resource))
            ' The grid is re-sorted after each single addition, unless sorting is switched off.
            SortRows()
        End Sub

        Protected Overridable Sub InternalResourceRemoved(ByVal resource As ResourceUsageInfo)
            Dim wrapper As ResourceWrapper = GetResourceWrapperFromResource(resource)
            ' A resource without a row is ignored. Otherwise all of its rows go and its cached
            ' wrapper is dropped.
            If wrapper IsNot Nothing Then RemoveResourceWrapperFromView(wrapper, True)
        End Sub

        Protected Overridable Sub InternalResourcePropertyChanged(ByVal resource As ResourceUsageInfo, ByVal e As Model.PropertyChangedEventArgs)
            Dim wrapper As ResourceWrapper = GetResourceWrapperFromResource(resource)
            ' A property listed in ResourcePropertyNamesNetworkUpdate refreshes every column. Any
            ' other property refreshes only the columns marked RefreshOnPropertyChange.
            If wrapper IsNot Nothing Then UpdateRow(wrapper, ResourcePropertyNamesNetworkUpdate.Contains(e.PropertyName))
        End Sub

        Protected Overridable Sub SetApplication(ByVal application As GplApplication) Implements IResourceViewer.SetApplication
            ' Through the interface, setting the application always reloads the rows.
            SetApplication(application, True)
        End Sub
#End Region 'Abstract and overridable members

#Region "Properties"
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property Application() As GplApplication
            Get
                Return m_Application
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ResourceManager() As ResourceManager
            Get
                Return m_ResourceManager
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ResourceGridColumns() As List(Of ResourceGridColumn)
            Get
                Return m_ResourceGridColumns
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property SupportedResourceTypes() As List(Of Type)
            Get
                Return m_SupportedResourceTypes
            End Get
        End Property

        ''' <summary>
        ''' Names of resource properties whose change comes from the device: such a change refreshes
        ''' every column of the row, not only those that follow property changes.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ResourcePropertyNamesNetworkUpdate() As List(Of String)
            Get
                Return m_ResourcePropertyNamesNetworkUpdate
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property CustomButtons() As List(Of CustomButtonInfo) Implements ICustomButtonProvider.CustomButtons
            Get
                Return m_CustomButtons
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property ViewMode() As ResourceViewMode Implements IResourceViewer.ViewMode
            Get
                Return m_ViewMode
            End Get
            Set(ByVal value As ResourceViewMode)
                ' Setting the same mode again neither reloads nor raises ViewModeChanged.
                If m_ViewMode = value Then Return
                m_ViewMode = value
                ReloadAllResources()
                RaiseEvent ViewModeChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' Off while the project is in a batch update: rows added then are sorted when it is back on.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property SortEnabled() As Boolean
            Get
                Return m_SortEnabled
            End Get
            Set(ByVal value As Boolean)
                m_SortEnabled = value
                ' Switching sorting back on sorts at once. Switching it off leaves the current
                ' order as it is.
                If value Then SortRows()
            End Set
        End Property

        ''' <summary>
        ''' The wrappers of the selected rows, in row order.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property SelectedResourceWrappers() As List(Of ResourceWrapper)
            Get
                ' SelectedRows follows selection order, so rows are ordered by index; rows without
                ' a wrapper are skipped. For example, selecting row 5 and then row 2 gives the
                ' wrappers of rows 2 and 5.
                Return SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(row) row.Index).Select(Function(row) TryCast(row.Tag, ResourceWrapper)).Where(Function(w) w IsNot Nothing).ToList
            End Get
        End Property

        ''' <summary>
        ''' Indexes of the visible columns that go into a printed report.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property PrintableColumns() As List(Of Integer) Implements IResourceViewer.PrintableColumns
            Get
                ' A printable column is left out of the report while it is hidden.
                Return m_ResourceGridColumns.Where(Function(c) c.Printable AndAlso c.DataGridColumn.Visible).Select(Function(c) c.Index).ToList
            End Get
        End Property
#End Region 'Properties

#Region "Application and project"
        Protected Sub SetApplication(ByVal application As GplApplication, ByVal reloadResources As Boolean)
            ' The old application is unhooked before the new one is hooked, so a repeated call
            ' never doubles the ProjectChanged handler.
            If m_Application IsNot Nothing Then RemoveHandler m_Application.ProjectChanged, AddressOf OnProjectChanged
            m_Application = application
            If m_Application IsNot Nothing Then AddHandler m_Application.ProjectChanged, AddressOf OnProjectChanged
            AttachResourceManager()
            ' Dispose passes False so that a grid being torn down is not refilled.
            If reloadResources Then ReloadAllResources()
        End Sub

        ''' <summary>
        ''' A disposed viewer (the old platform's, on a platform change) no longer hears of the
        ''' application, its project or its resources.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' ClearRows unhooks every shown resource's PropertyChanged.
                ' SetApplication(Nothing) then unhooks ProjectChanged and, through
                ' AttachResourceManager, the resource manager's events.
                ClearRows()
                SetApplication(Nothing, False)
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub OnProjectChanged(ByVal sender As Object, ByVal e As ProjectChangedEventArgs)
            ' A new project brings a new ResourceManager, so the hooks move to it before the
            ' reload reads it.
            AttachResourceManager()
            ReloadAllResources()
        End Sub

        Private Sub AttachResourceManager()
            ' Old handlers are removed first. With no project the manager stays Nothing, and later
            ' reloads leave the grid empty.
            If m_ResourceManager IsNot Nothing Then
                RemoveHandler m_ResourceManager.ResourceAdded, AddressOf OnResourceAdded
                RemoveHandler m_ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
            End If
            m_ResourceManager = Nothing
            If m_Application IsNot Nothing AndAlso m_Application.ProjectManager IsNot Nothing AndAlso m_Application.ProjectManager.Project IsNot Nothing Then
                m_ResourceManager = m_Application.ProjectManager.Project.ResourceManager
            End If
            If m_ResourceManager IsNot Nothing Then
                AddHandler m_ResourceManager.ResourceAdded, AddressOf OnResourceAdded
                AddHandler m_ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
            End If
        End Sub

        Private Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
            ' A viewer hears only of the resources it shows.
            If SupportsResourceType(e.Resource.GetType()) Then InternalResourceAdded(e.Resource)
        End Sub

        Private Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)
            ' Every removal is passed on unfiltered; InternalResourceRemoved ignores resources
            ' that have no row.
            InternalResourceRemoved(e.Resource)
        End Sub

        Private Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As Model.PropertyChangedEventArgs)
            ' A viewer never shown has no window to invoke on (Mono's InvokeRequired does not look at
            ' the handle as Windows Forms does): it is updated where the change happens.
            If InvokeRequired AndAlso IsHandleCreated Then
                ' BeginInvoke runs later on the grid's thread. The wrapper is looked up again at
                ' that time, so a row removed in the meantime makes the update do nothing.
                BeginInvoke(New Action(Sub() InternalResourcePropertyChanged(CType(sender, ResourceUsageInfo), e)))
            Else
                InternalResourcePropertyChanged(CType(sender, ResourceUsageInfo), e)
            End If
        End Sub
#End Region 'Application and project

#Region "Rows"
        ''' <summary>
        ''' Empties the grid and fills it again with the wrappers of GetAllResourceWrappers.
        ''' </summary>
        Public Sub ReloadAllResources()
            ' ClearRows unhooks the old resources before any rows are re-added and re-hooked.
            ClearRows()
            ' With caching off, no wrapper is kept between reloads.
            If Not AutoCacheResourceWrappers Then m_WrapperCache.Clear()
            If m_ResourceManager Is Nothing Then Return
            Dim wrappers As List(Of ResourceWrapper) = GetAllResourceWrappers()
            ' Wrappers of resources no longer shown are dropped from the cache.
            For Each resource In m_WrapperCache.Keys.ToList
                If Not wrappers.Any(Function(w) w.Resource Is resource) Then m_WrapperCache.Remove(resource)
            Next
            ' OnBeforeRefresh sees the whole list with refreshAll True before any row exists.
            OnBeforeRefresh(wrappers, True)
            For Each wrapper In wrappers
                AddResourceWrapperInView(wrapper)
            Next
            SortRows()
        End Sub

        Public Sub RefreshView() Implements IResourceViewer.RefreshView
            RefreshResourceWrapperRows(Rows.Cast(Of DataGridViewRow).Select(Function(row) TryCast(row.Tag, ResourceWrapper)).Where(Function(w) w IsNot Nothing).ToList, True)
        End Sub

        Public Sub RefreshSelectedResources() Implements IResourceViewer.RefreshSelectedResources
            RefreshResourceWrapperRows(SelectedResourceWrappers, True)
        End Sub

        Public Sub RefreshResourceWrapperRows(ByVal resourceWrappers As List(Of ResourceWrapper), ByVal refreshAll As Boolean)
            ' OnBeforeRefresh is called once for the whole list, before any row is updated.
            OnBeforeRefresh(resourceWrappers, refreshAll)
            For Each wrapper In resourceWrappers
                UpdateRow(wrapper, refreshAll)
            Next
        End Sub

        Public Function GetResourceWrapper(ByVal resource As ResourceUsageInfo) As ResourceWrapper
            ' With caching off, each call builds a fresh wrapper, so two calls for one resource
            ' return different objects.
            If Not AutoCacheResourceWrappers Then Return CreateResourceWrapper(resource)
            Dim wrapper As ResourceWrapper = Nothing
            If Not m_WrapperCache.TryGetValue(resource, wrapper) Then
                wrapper = CreateResourceWrapper(resource)
                m_WrapperCache.Add(resource, wrapper)
            End If
            Return wrapper
        End Function

        ''' <summary>
        ''' The wrapper of the first row that shows the resource, or Nothing.
        ''' </summary>
        Public Function GetResourceWrapperFromResource(ByVal resource As ResourceUsageInfo) As ResourceWrapper
            Dim row As DataGridViewRow = FindRow(resource)
            ' FindRows keeps only rows whose Tag is a ResourceWrapper, so this cast cannot fail.
            Return If(row Is Nothing, Nothing, CType(row.Tag, ResourceWrapper))
        End Function

        Protected Overridable Sub AddResourceWrapperInView(ByVal wrapper As ResourceWrapper)
            ' The row carries its wrapper before it is added: adding it may select it, and the
            ' selection handlers read the selected rows' wrappers.
            Dim row As New DataGridViewRow With {.Tag = wrapper}
            ' CreateCells makes one cell per existing column, so columns must exist before rows
            ' are added.
            row.CreateCells(Me)
            row = Rows(Rows.Add(row))
            ' A count of 1 means this is the resource's first row, and the handler is attached
            ' once. A second row for the same resource gets no second handler; UpdateRow already
            ' refreshes every row of the wrapper.
            If wrapper.Resource IsNot Nothing AndAlso FindRows(wrapper.Resource).Count = 1 Then
                AddHandler wrapper.Resource.PropertyChanged, AddressOf OnResourcePropertyChanged
            End If
            m_Updating = True
            Try
                For Each column In m_ResourceGridColumns
                    ' Columns with AutoDisplayWhenAdded False stay empty until the next refresh.
                    If column.AutoDisplayWhenAdded Then row.Cells(column.Index).Value = column.GetValue(wrapper)
                Next
            Finally
                m_Updating = False
            End Try
        End Sub

        ''' <summary>
        ''' With removeFromCache False, the wrapper stays cached for reuse by a later add.
        ''' </summary>
        Protected Sub RemoveResourceWrapperFromView(ByVal wrapper As ResourceWrapper, ByVal removeFromCache As Boolean)
            If wrapper Is Nothing Then Return
            For Each row As DataGridViewRow In Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Tag Is wrapper).ToList
                ' Mono's grid moves the current cell off a removed row and scrolls to it, which fails
                ' when no whole row is shown: the current cell is let go first.
                If row Is CurrentRow Then CurrentCell = Nothing
                Rows.Remove(row)
            Next
            ' The handler is removed, and the cache entry is dropped if asked, only once the last
            ' row of the resource is gone.
            If wrapper.Resource IsNot Nothing AndAlso FindRows(wrapper.Resource).Count = 0 Then
                RemoveHandler wrapper.Resource.PropertyChanged, AddressOf OnResourcePropertyChanged
                If removeFromCache Then m_WrapperCache.Remove(wrapper.Resource)
            End If
        End Sub

        Private Sub ClearRows()
            ' Distinct matches the one handler attached per resource in AddResourceWrapperInView.
            For Each resource In Rows.Cast(Of DataGridViewRow).Select(Function(r) TryCast(r.Tag, ResourceWrapper)).Where(Function(w) w IsNot Nothing AndAlso w.Resource IsNot Nothing).Select(Function(w) w.Resource).Distinct.ToList
                RemoveHandler resource.PropertyChanged, AddressOf OnResourcePropertyChanged
            Next
            Rows.Clear()
        End Sub

        Private Sub UpdateRow(ByVal wrapper As ResourceWrapper, ByVal allColumns As Boolean)
            m_Updating = True
            Try
                For Each row As DataGridViewRow In Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Tag Is wrapper)
                    For Each column In m_ResourceGridColumns
                        ' With allColumns False, only the columns that follow property changes are
                        ' rewritten.
                        If allColumns OrElse column.RefreshOnPropertyChange Then row.Cells(column.Index).Value = column.GetValue(wrapper)
                    Next
                Next
            Finally
                m_Updating = False
            End Try
        End Sub

        Private Function FindRows(ByVal resource As ResourceUsageInfo) As List(Of DataGridViewRow)
            Return Rows.Cast(Of DataGridViewRow).Where(Function(r) TypeOf r.Tag Is ResourceWrapper AndAlso CType(r.Tag, ResourceWrapper).Resource Is resource).ToList
        End Function

        Private Function FindRow(ByVal resource As ResourceUsageInfo) As DataGridViewRow
            Return FindRows(resource).FirstOrDefault
        End Function

        Private Sub SortRows()
            ' Nothing is sorted while sorting is off or the grid is empty.
            If m_SortEnabled AndAlso Rows.Count > 0 Then SortResourceGridColumn()
        End Sub

        Public Sub SelectResource(ByVal resource As ResourceUsageInfo) Implements IResourceViewer.SelectResource
            Dim row As DataGridViewRow = FindRow(resource)
            If row Is Nothing Then Return
            ClearSelection()
            row.Selected = True
            ' The current cell must be a visible cell, so the first visible one is used and none
            ' is set when every column is hidden.
            Dim firstCell As DataGridViewCell = row.Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(c) c.Visible)
            If firstCell IsNot Nothing Then CurrentCell = firstCell
            ' FirstDisplayedScrollingRowIndex only accepts a visible row.
            If row.Visible Then FirstDisplayedScrollingRowIndex = row.Index
        End Sub

        Public Sub Activate() Implements IResourceViewer.Activate
            [Select]()
        End Sub

        Public Sub PrintQuickReport() Implements IResourceViewer.PrintQuickReport
            ' The report uses ViewerName as its title and only PrintableColumns. It needs
            ' Application to be set for its report objects.
            Dim subreport As New SubreportDataGridViewTable(Me)
            subreport.Title = ViewerName
            subreport.PrintableColumns = PrintableColumns
            Dim reportConfiguration As New QuickReportConfiguration
            reportConfiguration.Report = Application.Report
            reportConfiguration.PrintDocument = Application.ReportPrintDocument
            reportConfiguration.Subreport = subreport
            reportConfiguration.Print()
        End Sub
#End Region 'Rows

#Region "Grid events"
        ''' <summary>
        ''' An edited cell is written back through its column, then the row is shown again.
        ''' </summary>
        Protected Overrides Sub OnCellValueChanged(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellValueChanged(e)
            ' Writes made by code (m_Updating True) and header cells (negative indexes) are not
            ' sent back.
            If m_Updating OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim column As ResourceGridColumn = TryCast(Columns(e.ColumnIndex).Tag, ResourceGridColumn)
            Dim wrapper As ResourceWrapper = TryCast(Rows(e.RowIndex).Tag, ResourceWrapper)
            If column Is Nothing OrElse wrapper Is Nothing OrElse column.ReadOnly Then Return
            ' The edited value goes to the resource through its column. UpdateRow then rereads the
            ' property-following columns, so the cell shows what the resource kept.
            column.SetValue(wrapper, Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
            UpdateRow(wrapper, False)
        End Sub

        Protected Overrides Sub OnSelectionChanged(ByVal e As EventArgs)
            MyBase.OnSelectionChanged(e)
            RaiseEvent ResourceSelectionChanged(Me, e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Right Then Return
            Dim hit As HitTestInfo = HitTest(e.X, e.Y)
            ' A click outside the rows, such as on a header or empty space, opens no menu.
            If hit.RowIndex < 0 Then Return
            ' A right-click on a row that is already selected keeps a multi-row selection. Any
            ' other row replaces the selection with itself.
            If Not Rows(hit.RowIndex).Selected Then
                ClearSelection()
                Rows(hit.RowIndex).Selected = True
            End If
            If Not IsContextMenuVisible() Then Return
            ' The popup is rebuilt on every opening, so overrides of MenuItems can vary it from
            ' one click to the next.
            m_ContextMenu.Tools.Clear()
            For Each tool In MenuItems
                m_ContextMenu.Tools.AddTool(tool.Key)
            Next
            UpdateToolsVisibility()
            m_ToolbarsManager.ShowPopup(ContextMenuKey, PointToScreen(e.Location))
        End Sub

        Private Sub m_ToolbarsManager_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles m_ToolbarsManager.ToolClick
            ' The tool is looked up by key in m_MenuItems. A key not found gives Nothing, which
            ' HandleToolClicked ignores.
            HandleToolClicked(GetContextMenuItem(e.Tool.Key))
        End Sub
#End Region 'Grid events

#Region "Context menu"
        Public Sub AddContextMenuItem(ByVal tool As ToolBase)
            ' The tool is appended with no key check and no callback. Its click only reaches the
            ' built-in cases or an override of OnContextMenuToolClicked.
            m_MenuItems.Add(tool)
            m_ToolbarsManager.Tools.Add(tool)
        End Sub

        ''' <summary>
        ''' Adds an item applying an object command to the selected resources of one object type, at
        ''' the given place in the menu. It shows when its query callback accepts the selection (one
        ''' row unless multiApplicable); a click runs its callback.
        ''' </summary>
        Public Sub AddContextMenuObjectCommandItem(ByVal key As String, ByVal caption As String, ByVal position As Integer, ByVal autoRefresh As Boolean, ByVal multiApplicable As Boolean, ByVal callback As ResourceViewGridActionCallBack, ByVal queryCallback As ResourceViewGridActionQueryCallBack, ByVal command As ObjectCommand, ByVal objectType As ObjectTypes)
            ' A key already in the menu is ignored, so the first registration stays.
            If GetContextMenuItem(key) IsNot Nothing Then Return
            Dim tool As New ButtonTool(key)
            tool.SharedProps.Caption = caption
            m_ToolActions(key) = New ContextMenuToolObjectCommandActionInfo(tool, callback, queryCallback, autoRefresh, multiApplicable, command, objectType)
            ' A position beyond the end appends the tool. For example, position 10 with 3 items
            ' inserts at index 3. A negative position is not clamped, and List.Insert throws for
            ' it.
            m_MenuItems.Insert(Math.Min(position, m_MenuItems.Count), tool)
            m_ToolbarsManager.Tools.Add(tool)
        End Sub

        Public Function GetContextMenuItem(ByVal key As String) As ToolBase
            Return m_MenuItems.FirstOrDefault(Function(tool) tool.Key = key)
        End Function

        Protected Sub AddFavoriteContextMenuItem()
            ' Viewers add the favorites tool only if they want it, and repeated calls add it once.
            If GetContextMenuItem(FavoriteToolKey) IsNot Nothing Then Return
            Dim favoriteTool As New ButtonTool(FavoriteToolKey)
            favoriteTool.SharedProps.Caption = "Add to Favorites..."
            AddContextMenuItem(favoriteTool)
        End Sub

        Private Sub AddSelectedResourcesToFavorites()
            Dim group As FavoriteGroup = Utils.FavoriteSelector.GetFavoriteGroupSelection(Application)
            ' A Nothing group returns without adding any favorite.
            If group Is Nothing Then Return
            For Each wrapper In SelectedResourceWrappers
                ' Favorites are added in row order, one per selected wrapper.
                group.Favorites.Add(CreateFavorite(wrapper))
            Next
        End Sub

        Public Function IsContextMenuVisible() As Boolean Implements IContextMenuProvider.IsContextMenuVisible
            ' The menu needs an application, at least one selected row and at least one menu item.
            Return m_Application IsNot Nothing AndAlso SelectedRows.Count > 0 AndAlso m_MenuItems.Count > 0
        End Function

        Public Sub UpdateToolsVisibility() Implements IContextMenuProvider.UpdateToolsVisibility
            UpdateContextMenuToolsVisibility()
        End Sub

        Public Sub HandleToolClicked(ByVal tool As ToolBase) Implements IContextMenuProvider.HandleToolClicked
            If tool IsNot Nothing Then OnContextMenuToolClicked(tool)
        End Sub
#End Region 'Context menu

    End Class

End Namespace
