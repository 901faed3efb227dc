' Holds the data behind context-menu actions on resource grids, and provides an abstract summary
' panel that shows the resources found under a node of an object tree. ContextMenuToolActionInfo
' pairs a toolbar tool with an action callback, a query callback and refresh and multi-selection
' flags. ContextMenuToolObjectCommandActionInfo adds an object command and an object type to that.
' ResourcesSummary walks the tree once when constructed to collect resource types, builds a grid
' through a subclass factory and wraps it in a labelled group. It then keeps the grid in step with
' the tree manager: rows appear only for visible tree nodes, double-clicks select the matching
' node, and batch updates pause sorting and column sizing.
Namespace UIPlatforms.ResourceViewers
  Public Class ContextMenuToolObjectCommandActionInfo
    Inherits ContextMenuToolActionInfo

    Public Command As ObjectCommand
    Public ObjectType As ObjectTypes

    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase, ByVal callback As ResourceViewGridActionCallBack, ByVal queryCallback As ResourceViewGridActionQueryCallBack, ByVal command As ObjectCommand, ByVal objectType As ObjectTypes)
      ' Chains to the full constructor with autoRfresh and multiApplicable both False.
      Me.New(tool, callback, queryCallback, False, False, command, objectType)
    End Sub
    Public Sub New(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase, ByVal callback As ResourceViewGridActionCallBack, ByVal queryCallback As ResourceViewGridActionQueryCallBack, ByVal autoRfresh As Boolean, ByVal multiApplicable As Boolean, ByVal command As ObjectCommand, ByVal objectType As ObjectTypes)
      ' Command and ObjectType are set after the base constructor has set the tool, callbacks and
      ' flags.
      MyBase.New(tool, callback, queryCallback, autoRfresh, multiApplicable)
      Me.Command = command
      Me.ObjectType = objectType
    End Sub
  End Class

  Public Class ContextMenuToolActionInfo
    Inherits Model.ObjectActionInfo

    Private _Tool As Infragistics.Win.UltraWinToolbars.ToolBase
    Private _Callback As ResourceViewGridActionCallBack
    Private _QueryCallback As ResourceViewGridActionQueryCallBack
    Private _MultiApplicable As Boolean
    Private _AutoRefresh As Boolean

#Region " Public Interface "

    Public Property Tool() As Infragistics.Win.UltraWinToolbars.ToolBase
      Get
        Return _Tool
      End Get
      Set(ByVal value As Infragistics.Win.UltraWinToolbars.ToolBase)
        _Tool = value
      End Set
    End Property

    Public Property Callback() As ResourceViewGridActionCallBack
      Get
        Return _Callback
      End Get
      Set(ByVal value As ResourceViewGridActionCallBack)
        _Callback = value
      End Set
    End Property

    Public Property QueryCallback() As ResourceViewGridActionQueryCallBack
      Get
        Return _QueryCallback
      End Get
      Set(ByVal value As ResourceViewGridActionQueryCallBack)
        _QueryCallback = value
      End Set
    End Property

    Public Property MultiApplicable() As Boolean
      Get
        Return _MultiApplicable
      End Get
      Set(ByVal value As Boolean)
        _MultiApplicable = value
      End Set
    End Property

    Public Property AutoRefresh() As Boolean
      Get
        Return _AutoRefresh
      End Get
      Set(ByVal value As Boolean)
        _AutoRefresh = value
      End Set
    End Property

    Public Sub New()
      ' The base is given an empty name and no further arguments, and the action starts out
      ' applying to a single selection only.
      MyBase.New("", Nothing, Nothing)
      MultiApplicable = False
    End Sub
    Public Sub New(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase, ByVal callback As ResourceViewGridActionCallBack, ByVal queryCallback As ResourceViewGridActionQueryCallBack)
      ' Leaves AutoRefresh and MultiApplicable False.
      Me.New(tool, callback, queryCallback, False, False)
    End Sub

    Public Sub New(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase, ByVal callback As ResourceViewGridActionCallBack, ByVal queryCallback As ResourceViewGridActionQueryCallBack, ByVal autoRfresh As Boolean, ByVal multiApplicable As Boolean)
      ' Goes through the parameterless constructor first, so the base setup and the
      ' MultiApplicable default happen before the supplied values overwrite them.
      Me.New()
      Me.Tool = tool
      Me.Callback = callback
      Me.QueryCallback = queryCallback
      Me.AutoRefresh = autoRfresh
      Me.MultiApplicable = multiApplicable
    End Sub
#End Region

  End Class

#Region " ResourcesSummary "

  Public MustInherit Class ResourcesSummary
    Inherits System.Windows.Forms.UserControl
    Implements Network.Win.ObjectTree.IObjectTreeDisplayControl

    Private m_Application As GplApplication
    Private m_ResourceGrid As DynamicResourceViewGrid
    ''' <summary>
    ''' The same color is used for the one-pixel spacer label and for the control's background, so
    ''' the spacer blends into the frame.
    ''' </summary>
    Private m_ContainerControlBackColor As Color = Color.White

#Region " Public Interface "

    Public ReadOnly Property Application() As GplApplication
      Get
        Return m_Application
      End Get
    End Property

    Private m_TreeManager As Network.Win.ObjectTree.DisplayableObjectTreeManager
    ''' <summary>
    ''' Setting the manager attaches the batch-update handlers and passes the application to the
    ''' grid. The grid receives its application only once a tree manager has been assigned.
    ''' </summary>
    Public Property TreeManager() As Network.Win.ObjectTree.DisplayableObjectTreeManager Implements Network.Win.ObjectTree.IObjectTreeDisplayControl.TreeManager
      Get
        Return m_TreeManager
      End Get
      Set(ByVal value As Network.Win.ObjectTree.DisplayableObjectTreeManager)
        m_TreeManager = value

        If Not m_TreeManager Is Nothing Then
          AddHandler m_TreeManager.BatchUpdateStarted, AddressOf OnTreeManagerBatchUpdateStarted
          AddHandler m_TreeManager.BatchUpdateFinished, AddressOf OnTreeManagerBatchUpdateFinished
        End If

        If Not m_ResourceGrid Is Nothing Then
          CType(m_ResourceGrid, IResourceViewer).SetApplication(m_Application)
        End If
      End Set
    End Property
#End Region

    Protected Sub New(ByVal application As GplApplication, ByVal rootObject As Network.Win.ObjectTree.IDisplayableObject)
      m_Application = application
      ' The whole UI is built here, so subclasses must be able to run
      ' CreateDynamicResourceViewGrid and the type-collection overrides before their own
      ' constructors finish.
      BuidUI(rootObject)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
      ' Detaches from the tree manager, the scroll bars and the grid events hooked in BuidUI and
      ' the TreeManager setter, then clears the grid's application.
      MyBase.Dispose(disposing)

      If Not TreeManager Is Nothing Then
        RemoveHandler TreeManager.BatchUpdateStarted, AddressOf OnTreeManagerBatchUpdateStarted
        RemoveHandler TreeManager.BatchUpdateFinished, AddressOf OnTreeManagerBatchUpdateFinished
      End If

      If Not m_ResourceGrid Is Nothing Then
        ' Scroll bars are looked up the same way as in BuidUI so that the handlers removed are the
        ' same ones that were added.
        Dim hScroll = m_ResourceGrid.Controls.OfType(Of System.Windows.Forms.HScrollBar).FirstOrDefault
        Dim vScroll = m_ResourceGrid.Controls.OfType(Of System.Windows.Forms.VScrollBar).FirstOrDefault

        If (Not hScroll Is Nothing) Then
          RemoveHandler hScroll.Scroll, AddressOf OnResourceGridScrolled
        End If
        If (Not vScroll Is Nothing) Then
          RemoveHandler vScroll.Scroll, AddressOf OnResourceGridScrolled
        End If

        RemoveHandler m_ResourceGrid.MouseDoubleClick, AddressOf OnResourceGridDoubleClicked
        RemoveHandler m_ResourceGrid.ResourceWrapperAdding, AddressOf OnResourceWrapperAdding

        CType(m_ResourceGrid, IResourceViewer).SetApplication(Nothing)
      End If
    End Sub

#Region " UI Creation "

    ''' <summary>
    ''' Clears selection on first load so that no row appears preselected.
    ''' </summary>
    Private Sub ResourcesSummary_Load(sender As Object, e As EventArgs) Handles Me.Load
      If Not m_ResourceGrid Is Nothing Then
        m_ResourceGrid.ClearSelection()
      End If
    End Sub

    Private Sub BuidUI(ByVal rootObject As Network.Win.ObjectTree.IDisplayableObject)
      Dim viewableResourceTypes As List(Of System.Type) = GetViewableResourceTypes(rootObject)

      ' When no resource types are found, nothing is built and m_ResourceGrid stays Nothing. This
      ' is why every handler checks it for Nothing.
      If Not viewableResourceTypes.Count = 0 Then
        m_ResourceGrid = CreateDynamicResourceViewGrid()
        m_ResourceGrid.ViewMode = ResourceViewMode.All
        m_ResourceGrid.Dock = DockStyle.Fill

        m_ResourceGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        m_ResourceGrid.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ' Adds 10 px of right padding to each cell so that AllCells auto-sizing leaves a gap
        ' between columns.
        m_ResourceGrid.RowTemplate.DefaultCellStyle.Padding = New Padding(0, 0, 10, 0)
        m_ResourceGrid.ShowCellToolTips = False

        m_ResourceGrid.SupportedResourceTypes.AddRange(viewableResourceTypes)
        m_ResourceGrid.DisplayNetworkAccessValues = False
        m_ResourceGrid.DisplayFillingColumn = True

        AddHandler m_ResourceGrid.MouseDoubleClick, AddressOf OnResourceGridDoubleClicked
        AddHandler m_ResourceGrid.ResourceWrapperAdding, AddressOf OnResourceWrapperAdding

        ' The grid's own scroll bars are found among its child controls so that the end of a
        ' scroll can trigger a repaint.
        Dim hScroll = m_ResourceGrid.Controls.OfType(Of System.Windows.Forms.HScrollBar).FirstOrDefault
        Dim vScroll = m_ResourceGrid.Controls.OfType(Of System.Windows.Forms.VScrollBar).FirstOrDefault

        If (Not hScroll Is Nothing) Then
          AddHandler hScroll.Scroll, AddressOf OnResourceGridScrolled
        End If
        If (Not vScroll Is Nothing) Then
          AddHandler vScroll.Scroll, AddressOf OnResourceGridScrolled
        End If

        Dim topBorderSpacerLabel = New Label
        topBorderSpacerLabel.Dock = DockStyle.Top
        topBorderSpacerLabel.AutoSize = False
        topBorderSpacerLabel.BackColor = m_ContainerControlBackColor
        topBorderSpacerLabel.Text = String.Empty
        topBorderSpacerLabel.Height = 1

        Dim gridContainer As New Panel
        gridContainer.Controls.Add(topBorderSpacerLabel)
        ' The label is added first and the grid second. BringToFront on the grid below makes it
        ' dock last, so Fill takes the space left under the one-pixel top label.
        gridContainer.Controls.Add(m_ResourceGrid)

        Dim resourceSummaryGroup As [Shared].Properties.PropertyGroup = New [Shared].Properties.PropertyGroup("Resources Summary")
        Dim resourceSummaryProperties As New List(Of [Shared].Properties.ObjectProperty)
        Dim resourceSummaryControl As System.Windows.Forms.Control = New Network.Win.UIGeneration.LabelUIStyler() With {.AllowToggleVisibility = False, .PropertyContainerPadding = New System.Windows.Forms.Padding(0, 5, 0, 0)}.StyleGroup(Nothing, gridContainer, resourceSummaryGroup)

        resourceSummaryControl.Dock = DockStyle.Fill

        Me.Controls.Add(resourceSummaryControl)
        Me.AutoScroll = True
        Me.BackColor = m_ContainerControlBackColor
        Me.Padding = New Padding(8, 8, 8, 0)

        m_ResourceGrid.BringToFront()
      End If
    End Sub

    Protected MustOverride Function CreateDynamicResourceViewGrid() As DynamicResourceViewGrid

    Private Function GetViewableResourceTypes(ByVal rootObject As Network.Win.ObjectTree.IDisplayableObject) As List(Of System.Type)
      Dim result As List(Of System.Type) = New List(Of System.Type)

      GetViewableResourceTypes(rootObject, result)

      Return result
    End Function

    Protected Overridable Sub GetViewableResourceTypes(ByVal rootObject As Network.Win.ObjectTree.IDisplayableObject, ByVal resourceTypes As List(Of System.Type))
      If TypeOf rootObject Is UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceGroup Then
        ' Only resource-group nodes add types, using GetSummaryResourceTypes, which by default
        ' gives just the group's own type.
        For Each resourceType In GetSummaryResourceTypes(CType(rootObject, UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceGroup).ResourceType)
          Dim shouldHide As Boolean = False
          ' A type is hidden only when its first DefaultResourceModeAttribute has both
          ' ConfigurationSummary and Online set. For example, ConfigurationSummary Or Online ANDed
          ' with that mask equals the mask, so the type is hidden. ConfigurationSummary alone
          ' gives only ConfigurationSummary, so the type is kept.
          If resourceType.IsDefined(GetType(Model.Configuration.DefaultResourceModeAttribute), False) AndAlso (CType(resourceType.GetCustomAttributes(GetType(Model.Configuration.DefaultResourceModeAttribute), False)(0), Model.Configuration.DefaultResourceModeAttribute).Mode And (GplConfiguration.ResourceViewMode.ConfigurationSummary Or GplConfiguration.ResourceViewMode.Online)) = (GplConfiguration.ResourceViewMode.ConfigurationSummary Or GplConfiguration.ResourceViewMode.Online) Then
            shouldHide = True
          End If
          ' Types shared by several groups are added only once, in the order they are first met.
          If Not shouldHide AndAlso Not resourceTypes.Contains(resourceType) Then
            resourceTypes.Add(resourceType)
          End If
        Next
      End If

      ' Recurses depth-first into every child, whether or not the current node is a group.
      For Each displayableObject In rootObject.DisplayableObjects
        GetViewableResourceTypes(displayableObject, resourceTypes)
      Next
    End Sub

    ''' <summary>
    ''' Overridable hook so a subclass can expand one group type into several summary types.
    ''' </summary>
    Protected Overridable Function GetSummaryResourceTypes(ByVal groupResourceType As System.Type) As List(Of Type)
      Return New List(Of System.Type)(New System.Type() {groupResourceType})
    End Function

#End Region

    Private Sub OnResourceGridDoubleClicked(ByVal sender As Object, ByVal e As MouseEventArgs)
      ' Acts only on a left double-click while at least one resource is selected. The hit test
      ' then excludes header clicks, which give a negative row index.
      If sender Is m_ResourceGrid AndAlso e.Button = MouseButtons.Left AndAlso Not m_ResourceGrid.SelectedResourceWrappers.Count = 0 Then
        Dim clientLoc = m_ResourceGrid.PointToClient(Cursor.Position)
        Dim hitTest As DataGridView.HitTestInfo = m_ResourceGrid.HitTest(clientLoc.X, clientLoc.Y)

        If Not TreeManager Is Nothing AndAlso Not hitTest Is Nothing AndAlso hitTest.RowIndex >= 0 Then
          ' Matches on reference identity between the tree node's resource and the first selected
          ' wrapper's resource.
          TreeManager.RequestSelection(TreeManager.FindObject(Of UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource)(Function(obj As UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource) obj.Resource Is m_ResourceGrid.SelectedResourceWrappers(0).Resource))
        End If
      End If
    End Sub

    Private Sub OnResourceGridScrolled(ByVal sender As Object, ByVal e As ScrollEventArgs)
      ' The grid is repainted only when a scroll ends, not on every intermediate scroll event.
      If e.Type = ScrollEventType.EndScroll Then
        m_ResourceGrid.SuspendLayout()
        m_ResourceGrid.Refresh()
        m_ResourceGrid.ResumeLayout()
      End If
    End Sub

    ''' <summary>
    ''' Keeps the grid in step with the tree. With a tree manager, a resource gets a row only if
    ''' some tree node holds the same instance and that node is visible. Without a tree manager,
    ''' every wrapper is added.
    ''' </summary>
    Protected Overridable Sub OnResourceWrapperAdding(ByVal sender As Object, ByVal e As ResourceWrapperAddingEventArgs)
      If Not TreeManager Is Nothing Then
        Dim displayableResource = TreeManager.FindObject(Of UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource)(Function(obj As UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource) obj.Resource Is e.ResourceWrapper.Resource)

        If displayableResource Is Nothing OrElse Not displayableResource.Visible Then
          e.Cancel = True
        End If
      End If
    End Sub

    ''' <summary>
    ''' During a tree batch update, layout, sorting and column auto-sizing are paused so that adding
    ''' many rows does not re-sort or resize the grid each time.
    ''' </summary>
    Private Sub OnTreeManagerBatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
      If Not m_ResourceGrid Is Nothing Then
        m_ResourceGrid.SuspendLayout()
        m_ResourceGrid.SortEnabled = False
        m_ResourceGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
      End If
    End Sub

    Private Sub OnTreeManagerBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
      If Not m_ResourceGrid Is Nothing Then
        ' Restores the same AllCells sizing and sorting set in BuidUI before resuming layout, so
        ' that one layout pass picks both up.
        m_ResourceGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        m_ResourceGrid.SortEnabled = True
        m_ResourceGrid.ResumeLayout()
      End If
    End Sub

  End Class

#End Region

End Namespace
