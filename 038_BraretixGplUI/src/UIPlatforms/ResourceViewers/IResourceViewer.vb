Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.ResourceViewers
''' <summary>
''' A resource viewer that supports view modes, selection, refresh and quick reports.
''' </summary>
Public Interface IResourceViewer
    ReadOnly Property ViewerName As String
    ''' <summary>
    ''' The control that shows the resources (a DataGridView for the grid viewers, which print as tables).
    ''' </summary>
    ReadOnly Property Control As System.Windows.Forms.Control
    ''' <summary>
    ''' Callers should check CanChangeViewMode before setting this.
    ''' </summary>
    Property ViewMode As ResourceViewMode
    ''' <summary>
    ''' Lists the grid columns included in quick reports, by index.
    ''' </summary>
    ReadOnly Property PrintableColumns As List(Of Integer)
    Event ResourceSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Event ViewModeChanged(ByVal sender As Object, ByVal e As EventArgs)
    Sub SetApplication(ByVal application As GplApplication)
    Sub RefreshView()
    Sub RefreshSelectedResources()
    Sub Activate()
    Function CanChangeViewMode() As Boolean
    ''' <summary>
    ''' Tells whether this viewer handles a given resource type.
    ''' </summary>
    Function SupportsResourceType(ByVal resourceType As Type) As Boolean
    Sub SelectResource(ByVal resource As ResourceUsageInfo)
    Sub PrintQuickReport()
End Interface
End Namespace
