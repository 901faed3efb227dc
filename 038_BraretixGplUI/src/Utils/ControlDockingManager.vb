' Registers a fixed set of application tool windows (toolbox, explorers, property editor, output
' and list panes) and makes sure each one has a pane in the application's dock manager. The
' constructor builds the list of controls, each with a caption, an image and a docked side.
' VerifyDockedControls then loads the saved layout and adds a pane only for controls that the
' layout did not restore. New panes take their pinned state from panes already in the same area. A
' preferred index decides where a new pane goes among that area's panes.
Imports Braretix.Shared.Windows.Controls
Imports Infragistics.Win.UltraWinDock

Namespace Utils

    Public Class ControlDockingManager
        Private m_Application As GplApplication

        ''' <summary>
        ''' One entry per tool window, filled once by the constructor and read by every later
        ''' VerifyDockedControls call.
        ''' </summary>
        Private m_DockedControls As New List(Of ControlDockInfo)

        Public Sub New(ByVal application As GplApplication)
            m_Application = application
            InitializeControlsToDock()
        End Sub

        Private Sub InitializeControlsToDock()
            m_DockedControls.Add(New ControlDockInfo(m_Application.Toolbox, "Toolbox", GplApplication.GetApplicationImage("Toolbox"), DockedLocation.DockedLeft))
            m_DockedControls.Add(New ControlDockInfo(m_Application.CodeLibraryManager, "Code Library", GplApplication.GetApplicationImage("CodeLibrary"), DockedLocation.DockedLeft))
            m_DockedControls.Add(New ControlDockInfo(m_Application.ProjectExplorer, "Project Explorer", GplApplication.GetApplicationImage("Project"), DockedLocation.DockedRight))
            m_DockedControls.Add(New ControlDockInfo(m_Application.PropertyEditor, "Properties", GplApplication.GetApplicationImage("Properties"), DockedLocation.DockedRight))
            ' The only entry given an explicit index: 0 asks for the front of the bottom area.
            m_DockedControls.Add(New ControlDockInfo(m_Application.ErrorList, "Error List", GplApplication.GetApplicationImage("ErrorList"), DockedLocation.DockedBottom, 0, False))
            m_DockedControls.Add(New ControlDockInfo(m_Application.StatsListView, "Statistics", GplApplication.GetApplicationImage("Statistics"), DockedLocation.DockedBottom))
            m_DockedControls.Add(New ControlDockInfo(m_Application.ResourcesViewer, "Resource Viewer", GplApplication.GetApplicationImage("ResourcesViewer"), DockedLocation.DockedBottom))
            m_DockedControls.Add(New ControlDockInfo(m_Application.OutputWindow, "Output", GplApplication.GetApplicationImage("Build"), DockedLocation.DockedBottom))
            m_DockedControls.Add(New ControlDockInfo(m_Application.SearchResultsPane, "Search Results", GplApplication.GetApplicationImage("Find"), DockedLocation.DockedBottom))
            m_DockedControls.Add(New ControlDockInfo(m_Application.WatchListViewer, "Watch List", GplApplication.GetApplicationImage("Watch"), DockedLocation.DockedBottom))
            m_DockedControls.Add(New ControlDockInfo(m_Application.TasksViewer, "Task Viewer", GplApplication.GetApplicationImage("Tasks"), DockedLocation.DockedBottom))
        End Sub

        ''' <summary>
        ''' Adds a dock pane for each registered control that has none yet, so it can be called
        ''' again without creating duplicates.
        ''' </summary>
        Public Sub VerifyDockedControls()
            ' The saved layout must load first so that PaneFromControl sees the panes it restores.
            ' Only controls missing from that layout then get a new pane.
            m_Application.DockManager.LoadComponentSettings()

            For Each controlInfo In m_DockedControls
                If m_Application.DockManager.PaneFromControl(controlInfo.Control) Is Nothing Then
                    Dim dockArea As DockAreaPane = GetDockAreaFromPosition(controlInfo.DockedPosition)
                    Dim controlPane = New DockableControlPane(controlInfo.Control)
                    controlPane.Size = controlInfo.Control.Size
                    controlPane.Text = controlInfo.ControlPaneText
                    controlPane.Settings.TabAppearance.Image = controlInfo.ControlPaneImage

                    ' A new pane copies the pinned state of the area's first pane so the area
                    ' stays consistent; an empty area uses the entry's own flag.
                    If dockArea.HasChildPanes Then
                        controlPane.Pinned = CType(dockArea.Panes(0), DockableControlPane).Pinned
                    Else
                        controlPane.Pinned = controlInfo.Pinned
                    End If

                    ' Out-of-range indexes append. For example, the default Integer.MaxValue
                    ' always appends, while index 0 inserts at the front of an area with 3 panes.
                    ' In an empty area, 0 >= 0 holds, so it appends.
                    If controlInfo.PreferredIndex < 0 OrElse controlInfo.PreferredIndex >= dockArea.Panes.Count Then
                        dockArea.Panes.Add(controlPane)
                    Else
                        dockArea.Panes.Insert(controlPane, controlInfo.PreferredIndex)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the first existing dock area on the requested side, creating and adding a new
        ''' area there if none exists.
        ''' </summary>
        Private Function GetDockAreaFromPosition(ByVal dockedLocation As Infragistics.Win.UltraWinDock.DockedLocation)
            For Each dock In m_Application.DockManager.DockAreas
                If dock.DockedLocation = dockedLocation Then
                    Return dock
                End If
            Next

            Return m_Application.DockManager.DockAreas.Add(dockedLocation)
        End Function

        ''' <summary>
        ''' Describes one tool window to dock: the control, its tab caption and image, the side it
        ''' docks to, its pinned state and its preferred position within that side.
        ''' </summary>
        Private Class ControlDockInfo
            Private m_Control As Control
            Private m_ControlPaneText As String
            Private m_ControlPaneImage As Image
            ''' <summary>
            ''' Side used when a constructor does not supply one.
            ''' </summary>
            Private m_DockedPosition As DockedLocation = DockedLocation.DockedBottom
            Private m_Pinned As Boolean
            ''' <summary>
            ''' Integer.MaxValue is never a valid pane index, so by default VerifyDockedControls
            ''' appends the pane.
            ''' </summary>
            Private m_PreferredIndex As Integer = Integer.MaxValue

            Public ReadOnly Property Control() As Control
                Get
                    Return m_Control
                End Get
            End Property

            Public ReadOnly Property ControlPaneText() As String
                Get
                    Return m_ControlPaneText
                End Get
            End Property

            Public ReadOnly Property ControlPaneImage() As Image
                Get
                    Return m_ControlPaneImage
                End Get
            End Property

            Public Property DockedPosition() As DockedLocation
                Get
                    Return m_DockedPosition
                End Get
                Set(ByVal value As DockedLocation)
                    m_DockedPosition = value
                End Set
            End Property

            Public Property Pinned() As Boolean
                Get
                    Return m_Pinned
                End Get
                Set(ByVal value As Boolean)
                    m_Pinned = value
                End Set
            End Property

            Public Property PreferredIndex() As Integer
                Get
                    Return m_PreferredIndex
                End Get
                Set(ByVal value As Integer)
                    m_PreferredIndex = value
                End Set
            End Property

            Public Sub New(ByVal control As Control, ByVal controlPaneText As String, ByVal controlPaneImage As Image)
                m_Control = control
                m_ControlPaneText = controlPaneText
                m_ControlPaneImage = controlPaneImage
            End Sub

            Public Sub New(ByVal control As Control, ByVal controlPaneText As String, ByVal controlPaneImage As Image, ByVal dockedPosition As DockedLocation)
                m_Control = control
                m_ControlPaneText = controlPaneText
                m_ControlPaneImage = controlPaneImage
                m_DockedPosition = dockedPosition
            End Sub

            Public Sub New(ByVal control As Control, ByVal controlPaneText As String, ByVal controlPaneImage As Image, ByVal dockedPosition As DockedLocation, ByVal preferredIndex As Integer, ByVal pinned As Boolean)
                m_Control = control
                m_ControlPaneText = controlPaneText
                m_ControlPaneImage = controlPaneImage
                m_DockedPosition = dockedPosition
                m_PreferredIndex = preferredIndex
                m_Pinned = pinned
            End Sub
        End Class
    End Class
End Namespace
