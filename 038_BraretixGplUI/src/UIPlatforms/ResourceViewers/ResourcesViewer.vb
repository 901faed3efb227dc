' Hosts a pane that shows one registered resource viewer at a time, with a toolstrip above it for
' choosing the viewer and view mode, printing, exporting and the viewer's own buttons. The entries
' of m_ViewerSelector and m_ResourceViewers run in parallel, so a selector index is also a list
' index, and registration and removal keep them aligned. Picking a selector entry is the only path
' to ShowViewer, so code that wants to show a viewer sets SelectedIndex. The Application setter
' hands the application to every viewer already registered, and RegisterResourceViewer hands it to
' any viewer registered later.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' The Resources Viewer pane: shows one of the registered resource viewers at a time, picked
    ''' from a list, with the view mode, the viewer's own buttons, print and export above it.
    ''' The favorites viewer is always there; the UI platform registers its viewers when it is
    ''' initialized, and they are dropped when the device platform changes.
    ''' </summary>
    Public Class ResourcesViewer
        Inherits UserControl

#Region "Fields"
        Private m_Application As GplApplication
        Private m_ResourceViewers As New List(Of IResourceViewer)
        Private m_FavoritesViewer As New FavoritesViewer
        ''' <summary>
        ''' Starts as the favorites viewer, because the constructor's registration selects its
        ''' entry, and it is Nothing only between clearing the panel and the next selection.
        ''' </summary>
        Private m_CurrentViewer As IResourceViewer
        Private m_ToolStrip As New ToolStrip
        Private WithEvents m_ViewerSelector As New ToolStripComboBox
        Private WithEvents m_ViewModeSelector As New ToolStripComboBox
        Private WithEvents m_PrintButton As New ToolStripButton("Print")
        Private WithEvents m_ExportButton As New ToolStripButton("Export")
        Private m_CustomButtonItems As New List(Of ToolStripItem)
        Private m_ViewerPanel As New Panel
#End Region 'Fields

#Region "Constructor"
        Public Sub New()
            m_ViewerSelector.DropDownStyle = ComboBoxStyle.DropDownList
            m_ViewerSelector.AutoSize = False
            m_ViewerSelector.Width = 200
            m_ViewModeSelector.DropDownStyle = ComboBoxStyle.DropDownList
            m_ViewModeSelector.Items.AddRange(New Object() {"All", "Used only"})
            m_ToolStrip.GripStyle = ToolStripGripStyle.Hidden
            m_ToolStrip.Items.AddRange(New ToolStripItem() {m_ViewerSelector, m_ViewModeSelector, m_PrintButton, m_ExportButton})
            m_ViewerPanel.Dock = DockStyle.Fill
            Controls.Add(m_ViewerPanel)
            ' Added after the panel so that docking lays the toolstrip out first at the top and
            ' the Fill panel takes the space left.
            Controls.Add(m_ToolStrip)
            RegisterResourceViewer(m_FavoritesViewer)
        End Sub
#End Region 'Constructor

#Region "Properties"
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Application() As GplApplication
            Get
                Return m_Application
            End Get
            Set(ByVal value As GplApplication)
                ' Unhooking the old application first keeps a re-assignment from leaving two
                ' handlers or a handler on a stale application.
                If m_Application IsNot Nothing Then RemoveHandler m_Application.DevicePlatformChanged, AddressOf OnDevicePlatformChanged
                m_Application = value
                If m_Application IsNot Nothing Then AddHandler m_Application.DevicePlatformChanged, AddressOf OnDevicePlatformChanged
                For Each viewer In m_ResourceViewers
                    viewer.SetApplication(value)
                Next
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ResourceViewers() As List(Of IResourceViewer)
            Get
                Return m_ResourceViewers
            End Get
        End Property
#End Region 'Properties

#Region "Methods"
        Public Sub RegisterResourceViewer(ByVal viewer As IResourceViewer)
            m_ResourceViewers.Add(viewer)
            m_ViewerSelector.Items.Add(viewer.ViewerName)
            AddHandler viewer.ResourceSelectionChanged, AddressOf OnViewerResourceSelectionChanged
            If m_Application IsNot Nothing Then viewer.SetApplication(m_Application)
            ' The first viewer of the platform is shown rather than the favorites.
            If m_CurrentViewer Is Nothing OrElse m_CurrentViewer Is m_FavoritesViewer Then m_ViewerSelector.SelectedIndex = m_ResourceViewers.Count - 1
        End Sub

        ''' <summary>
        ''' Shows the first viewer that supports the resource's type, with the resource selected.
        ''' </summary>
        Public Sub SelectResource(ByVal resource As ResourceUsageInfo)
            ' The resource must not be Nothing, since its type is read, and the favorites viewer
            ' is never chosen even when it would support the type.
            Dim viewer As IResourceViewer = m_ResourceViewers.FirstOrDefault(Function(v) v IsNot m_FavoritesViewer AndAlso v.SupportsResourceType(resource.GetType()))
            If viewer Is Nothing Then Return
            ' Setting the index shows the viewer through the selector's handler before the
            ' resource is selected in it.
            m_ViewerSelector.SelectedIndex = m_ResourceViewers.IndexOf(viewer)
            viewer.SelectResource(resource)
        End Sub

        Private Sub ShowViewer(ByVal viewer As IResourceViewer)
            ' Selecting the viewer already shown does nothing, so its buttons are not rebuilt and
            ' Activate is not called again.
            If viewer Is m_CurrentViewer Then Return
            m_ViewerPanel.Controls.Clear()
            ' Set before the Nothing check, so ShowViewer(Nothing) leaves an empty panel and no
            ' current viewer.
            m_CurrentViewer = viewer
            If viewer Is Nothing Then Return
            Dim viewerControl As Control = CType(viewer, Control)
            viewerControl.Dock = DockStyle.Fill
            m_ViewerPanel.Controls.Add(viewerControl)
            m_ViewModeSelector.Enabled = viewer.CanChangeViewMode()
            ' Relies on the ResourceViewMode values matching the item order, 0 for "All" and 1 for
            ' "Used only". The change event writes the same mode back, since m_CurrentViewer is
            ' already set.
            m_ViewModeSelector.SelectedIndex = CInt(viewer.ViewMode)
            m_ExportButton.Visible = TypeOf viewer Is ISupportsDataExport
            For Each item In m_CustomButtonItems
                m_ToolStrip.Items.Remove(item)
            Next
            m_CustomButtonItems.Clear()
            Dim provider As ICustomButtonProvider = TryCast(viewer, ICustomButtonProvider)
            If provider IsNot Nothing Then
                For Each button In provider.CustomButtons
                    Dim item As New ToolStripButton(button.ButtonText)
                    item.Name = button.ButtonKey
                    ' The Tag carries the button description that UpdateCustomButtons and
                    ' OnCustomButtonClick read back.
                    item.Tag = button
                    AddHandler item.Click, AddressOf OnCustomButtonClick
                    m_CustomButtonItems.Add(item)
                    m_ToolStrip.Items.Add(item)
                Next
            End If
            UpdateCustomButtons()
            viewer.Activate()
        End Sub

        Private Sub UpdateCustomButtons()
            Dim provider As ICustomButtonProvider = TryCast(m_CurrentViewer, ICustomButtonProvider)
            ' A viewer without custom buttons has none left to update, because ShowViewer has just
            ' removed them.
            If provider Is Nothing Then Return
            For Each item In m_CustomButtonItems
                item.Visible = provider.IsCustomButtonVisible(CType(item.Tag, CustomButtonInfo))
            Next
        End Sub

        ''' <summary>
        ''' The viewers of the old UI platform go; the new one registers its own when initialized.
        ''' </summary>
        Private Sub OnDevicePlatformChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' ToList takes a snapshot, since m_ResourceViewers is changed inside the loop.
            For Each viewer In m_ResourceViewers.Where(Function(v) v IsNot m_FavoritesViewer).ToList
                RemoveHandler viewer.ResourceSelectionChanged, AddressOf OnViewerResourceSelectionChanged
                ' The selector entry is removed while the viewer's index is still valid, before
                ' the list removal shifts the later viewers.
                m_ViewerSelector.Items.RemoveAt(m_ResourceViewers.IndexOf(viewer))
                m_ResourceViewers.Remove(viewer)
                ' The current viewer is taken off the panel before it is disposed.
                If viewer Is m_CurrentViewer Then ShowViewer(Nothing)
                CType(viewer, Control).Dispose()
            Next
            ' With [Favorites, A, B] and A shown, only Favorites is left at index 0, and since no
            ' viewer is current, selecting it shows the favorites.
            m_ViewerSelector.SelectedIndex = m_ResourceViewers.IndexOf(m_FavoritesViewer)
        End Sub

        Private Sub OnViewerResourceSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Selection changes in viewers that are not shown are ignored, because their buttons
            ' are not on the toolstrip.
            If sender Is m_CurrentViewer Then UpdateCustomButtons()
        End Sub

        Private Sub OnCustomButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim button As CustomButtonInfo = CType(CType(sender, ToolStripItem).Tag, CustomButtonInfo)
            ' The callback receives the current viewer as its sender.
            If button.Callback IsNot Nothing Then button.Callback.Invoke(m_CurrentViewer, EventArgs.Empty)
        End Sub

        Private Sub m_ViewerSelector_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_ViewerSelector.SelectedIndexChanged
            ' An index of -1 means nothing is selected and leaves the current viewer in place.
            If m_ViewerSelector.SelectedIndex >= 0 Then ShowViewer(m_ResourceViewers(m_ViewerSelector.SelectedIndex))
        End Sub

        Private Sub m_ViewModeSelector_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_ViewModeSelector.SelectedIndexChanged
            If m_CurrentViewer IsNot Nothing AndAlso m_ViewModeSelector.SelectedIndex >= 0 Then m_CurrentViewer.ViewMode = CType(m_ViewModeSelector.SelectedIndex, ResourceViewMode)
        End Sub

        Private Sub m_PrintButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_PrintButton.Click
            ' Printing is skipped until an application is set, even if a viewer is shown.
            If m_CurrentViewer IsNot Nothing AndAlso m_Application IsNot Nothing Then m_CurrentViewer.PrintQuickReport()
        End Sub

        Private Sub m_ExportButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ExportButton.Click
            Dim exporter As ISupportsDataExport = TryCast(m_CurrentViewer, ISupportsDataExport)
            If exporter IsNot Nothing Then exporter.ExportData()
        End Sub
#End Region 'Methods

    End Class

End Namespace
