' Abstract base window that hosts a trend-log chart control and builds its Infragistics ribbon,
' toolbar and context menus through an InfragisticsTrendLogMenuGenerator. On Load the form hides
' itself and takes the TrendLogManager from TrendLogControl1. It then runs the subclass hooks
' PreInitialization, CreateSeries and PostInitialization around the menu build and finally shows
' itself. On closing it calls DisposeObjects and then disposes the generator and the manager. The
' m_Manual flag is raised while the code itself initializes tool states, and ToolClick ignores
' clicks while it is set. Menu tools carry Series or AxisInfo objects in their Tag, and keys
' joined with "&" mark per-series, per-axis or special-list submenus that are refreshed just
' before they drop down.
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.Model
Imports Braretix.Win.Graphics.TrendLog
Imports Braretix.Win.Tools
Imports Braretix.Win.Forms
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars

Imports NLog
Imports Braretix.Shared.Runtime

Namespace Forms
Public MustInherit Class TrendLogBaseForm
    Inherits Braretix.Network.Win.ObjectForm

#Region "Menu Key"

    ''' <summary>
    ''' Key prefixes for popup menus. DashStyleMenu, SeriesShapeMenu and LineStyleMenu are passed to
    ''' AddToolByTypeToSeries, which joins them with each series name, so a series "S1" gets a
    ''' submenu keyed "DashStyleMenu&amp;S1". RangeMenu and AlignMenu go to the generator's axis
    ''' item menus, and ColorMenu keys the top Change Color popup.
    ''' </summary>
    Public Const ColorMenu As String = "ColorMenu"
    Public Const RangeMenu As String = "RangeMenu"
    Public Const AlignMenu As String = "AlignMenu"
    Public Const SeriesHideMenu As String = "SeriesHideMenu"
    Public Const DashStyleMenu As String = "DashStyleMenu"
    Public Const SeriesShapeMenu As String = "SeriesShapeMenu"
    Public Const ThicknessMenu As String = "ThicknessMenu"
    Public Const LineStyleMenu As String = "LineStyleMenu"

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Declared WithEvents so MenuItemStatusChanged re-runs InitializeToolBar. It is created in
    ''' Load after CreateSeries, and it is disposed and cleared in FormClosing.
    ''' </summary>
    Private WithEvents m_MenuGenerator As InfragisticsTrendLogMenuGenerator
    Private m_Loaded As Boolean
    ''' <summary>
    ''' Set to the current time at the start of Load and exposed to subclasses through the DateTime
    ''' property.
    ''' </summary>
    Private m_DateTime As Date
    Private m_StepCount As Integer = 0
    ''' <summary>
    ''' Declared WithEvents so its PropertyChanged event drives the status-bar message. Load assigns
    ''' it from TrendLogControl1 through the TrendLogManager property, which also attaches that
    ''' handler.
    ''' </summary>
    Private WithEvents m_TrendLogManager As TrendLogManager
    Private m_Application As GplApplication

    ''' <summary>
    ''' Guard flag. It is True while this class sets tool states or builds popups itself, and
    ''' ToolbarsManager_ToolClick forwards clicks to the generator only while it is False.
    ''' </summary>
    Private m_Manual As Boolean = False
    ''' <summary>
    ''' Set True only at the end of FormClosing, after the generator and manager have been released,
    ''' so subclasses can test it.
    ''' </summary>
    Protected m_Disposed As Boolean = False

#End Region

    ''' <summary>
    ''' The logger is assigned before InitializeComponent, so it is already available to anything
    ''' the designer code triggers. The constructor is Protected because the class is MustInherit.
    ''' </summary>
    Protected Sub New()
        Logger = LogManager.GetLogger("PidLoop")

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Subclass hooks called in a fixed order by Load and FormClosing. PreInitialization runs
    ''' before the DesignMode check. CreateSeries runs before any menu is built, so the per-series
    ''' submenus see its series. PostInitialization runs after the menus and toolbar states are set
    ''' but before tools are hidden by view mode. DisposeObjects is the first step of closing.
    ''' </summary>
    Protected MustOverride Sub CreateSeries()
    Protected MustOverride Sub PreInitialization()
    Protected MustOverride Sub DisposeObjects()
    Protected MustOverride Sub PostInitialization()

#Region "Properties"

    Protected Property DateTime() As Date
        Get
            Return m_DateTime
        End Get
        Set(ByVal value As Date)
            m_DateTime = value
        End Set
    End Property

    Protected Property Logger As Logger

    ''' <summary>
    ''' Public wrapper over the same m_Manual flag that the internal code raises around programmatic
    ''' tool updates.
    ''' </summary>
    Public Property Manual() As Boolean
        Get
            Return m_Manual
        End Get
        Set(ByVal value As Boolean)
            m_Manual = value
        End Set
    End Property

    Protected Property MenuGenerator() As InfragisticsTrendLogMenuGenerator
        Get
            Return m_MenuGenerator
        End Get
        Set(ByVal value As InfragisticsTrendLogMenuGenerator)
            m_MenuGenerator = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning through this property also rebinds the WithEvents field, so PropertyChanged
    ''' handling follows the new manager.
    ''' </summary>
    Public Property TrendLogManager() As TrendLogManager
        Get
            Return m_TrendLogManager
        End Get
        Set(ByVal value As TrendLogManager)
            m_TrendLogManager = value
        End Set
    End Property

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' Readable by anyone, but only this class and subclasses can set it.
    ''' </summary>
    Public Property Loaded() As Boolean
        Get
            Return m_Loaded
        End Get
        Protected Set(value As Boolean)
            m_Loaded = value
        End Set
    End Property

#End Region

#Region "Public"

    ''' <summary>
    ''' Skipped in the designer. Subclass objects are released first, then the menu generator, then
    ''' the manager. Clearing both fields afterwards makes TrendLogControl1_MouseUp's Nothing check
    ''' skip the popup once the form is closing.
    ''' </summary>
    Private Sub PidMonitorForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If DesignMode Then
            Return
        End If
        DisposeObjects()
        If m_MenuGenerator IsNot Nothing Then
            m_MenuGenerator.Dispose()
        End If

        If TrendLogManager IsNot Nothing Then
            TrendLogManager.Dispose()
        End If

        m_MenuGenerator = Nothing
        m_TrendLogManager = Nothing
        m_Disposed = True
    End Sub

    ''' <summary>
    ''' Builds the whole window. The manager's Manual flag stays True for the entire setup and is
    ''' reset in the Finally block even when a step throws.
    ''' </summary>
    Private Sub PIDViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        Me.Hide()
        m_DateTime = DateTime.Now
        TrendLogManager = Me.TrendLogControl1.TrendLogManager
        TrendLogManager.Manual = True
        Try
            PreInitialization()
            ' Returning here still runs the Finally block, but Me.Show below is skipped, so in the
            ' designer only PreInitialization has run.
            If DesignMode Then
                Return
            End If

            ' Requires Application, with its device platform and device, to be assigned before the
            ' form loads. It also requires the status bar to have a panel keyed "Device".
            Me.UltraStatusBar1.Panels("Device").Text = Application.DevicePlatform.Device.Name

            CustomizablePropertyManager.InvokeMethod("Window", Me)


            ' Add series to be displayed on the screen.
            CreateSeries()

            ' Set help file name.
            Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

            ' Create menu for the form.
            MenuGenerator = New InfragisticsTrendLogMenuGenerator(TrendLogManager, UltraToolbarsManager1)

            ' CreateMenu needs the generator created just above. InitializeToolBar then copies the
            ' current manager state into the toolbar tools while m_Manual suppresses click
            ' handling.
            CreateMenu()
            InitializeToolBar()

            PostInitialization()

            ' CreateMenu sets RibbonOn True and ToolbarOn False, so unless PostInitialization
            ' changes them the plain toolbar is hidden and the ribbon stays visible.
            If MenuGenerator.ToolbarOn = False Then
                MenuGenerator.Toolbar.Visible = False
            End If

            If MenuGenerator.RibbonOn = False Then
                UltraToolbarsManager1.Ribbon.Visible = False
            End If

            ' In live-points mode the Reload button is hidden. In any other mode Pause, Clear and
            ' the maximum-count item are hidden instead. That last item is found inside the popup
            ' keyed "Setting", so an override of CreateToolbarSettingMenu must keep that key and
            ' that item.
            If TrendLogManager.ViewMode = TrendLogViewMode.LivePoints Then
                MenuGenerator.Toolbar.Tools(MenuGenerator.GetKeyValue(BackgroundOperation.ReloadData)).SharedProps.Visible = False
            Else
                MenuGenerator.Toolbar.Tools(MenuGenerator.GetKeyValue(BackgroundOperation.Pause)).SharedProps.Visible = False
                MenuGenerator.Toolbar.Tools(MenuGenerator.GetKeyValue(BackgroundOperation.ClearData)).SharedProps.Visible = False

                CType(MenuGenerator.Toolbar.Tools("Setting"), PopupMenuTool).Tools(MenuGenerator.GetKeyValue(BackgroundOperation.ChangeMaximumCount)).SharedProps.Visible = False

            End If

        Finally
            TrendLogManager.Manual = False
        End Try
        Me.Show()
    End Sub


#End Region

#Region "Private"

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The three named popups must be registered first because the later builders fetch them by
    ''' key. Each option set is named after an enum type, and that name is the groupName later
    ''' handed to AddToolByType. The Boolean is the option set's allow-all-up flag. CreateMainMenu
    ''' must run before CreateToolbarMenuItems, because the toolbar menus add existing keys such as
    ''' ShowLegend, AutoRange and ChangeColorToWhite by reference.
    ''' </summary>
    Private Sub CreateMenu()

        MenuGenerator.RibbonOn = True
        MenuGenerator.ToolbarOn = False


        ' Main Menu
        UltraToolbarsManager1.Tools.Add(New PopupMenuTool("MainMenu"))
        ' Series Menu
        UltraToolbarsManager1.Tools.Add(New PopupMenuTool("SerisMenu"))
        ' Axis Menu
        UltraToolbarsManager1.Tools.Add(New PopupMenuTool("AxisMenu"))

        ' Option Set.
        UltraToolbarsManager1.OptionSets.Add(False, GetType(SeriesLinePattern).Name)
        UltraToolbarsManager1.OptionSets.Add(False, GetType(SeriesLineStyle).Name)
        UltraToolbarsManager1.OptionSets.Add(False, GetType(SeriesPointPattern).Name)
        UltraToolbarsManager1.OptionSets.Add(True, GetType(SeriesLineWeight).Name)
        UltraToolbarsManager1.OptionSets.Add(True, GetType(LiveColorSet).Name)
        UltraToolbarsManager1.OptionSets.Add(True, GetType(KnownColor).Name)

        CreateAxisMenu()
        CreateSeriesMenu()
        CreateMainMenu()
        CreateToolbarMenuItems()
    End Sub


    ''' <summary>
    ''' The call order sets the order in which tools appear inside each ribbon group. AddToolToRibon
    ''' indexes tabs and groups by name, so each group must exist when it is used. Among the groups
    ''' used here, only "Data" under "Home" is created by this class, in CreateToolbarDataMenu.
    ''' </summary>
    Private Sub CreateToolbarMenuItems()
        CreateToolbarAlignMenu()
        CreateToolbarZoomMenu()

        CreateToolbarColorMenu()
        CreateToolbarLineWeightMenu()
        CreateToolbarLinePatternMenu()
        CreateToolbarLineStyleMenu()
        CreateToolbarPointPatternMenu()

        CreateToolbarSettingMenu()
        CreateToolbarDataMenu()
    End Sub

    ''' <summary>
    ''' Overridable settings popup. It reuses keys already added to MainMenu, and the maximum-count
    ''' entry gets its own caption on this instance only, leaving the MainMenu caption unchanged.
    ''' Load looks this popup up by the key "Setting".
    ''' </summary>
    Protected Overridable Sub CreateToolbarSettingMenu()
        Dim popupMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "Setting", "Setting", TrendLogManager.GetImage(ActionIcon.Setting), False)

        popupMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ShowLegend)).InstanceProps.IsFirstInGroup = True

        popupMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ShowScrollbarOnlyWhenMouseEnter))
        Dim tool As ToolBase = popupMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ChangeMaximumCount))
        tool.InstanceProps.IsFirstInGroup = True
        tool.InstanceProps.Caption = "Change Maximum Series Point Count"
        AddToolToRibon("Tools", "Settings", popupMenu.Key)

    End Sub

    ''' <summary>
    ''' Builds a line-weight popup with two bulk submenus, one for every axis and one for every
    ''' series, plus one submenu per series. String.Format with no placeholders returns its text
    ''' unchanged, so the extra argument has no effect. Weights without an image are skipped because
    ''' skipNullImage is True.
    ''' </summary>
    Private Sub CreateToolbarLineWeightMenu()
        Dim mainMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "LineWeight", "Line Weight", TrendLogManager.GetImage(ActionIcon.LineWeight), False)
        AddToolToRibon("Home", "Style", mainMenu.Key)
        mainMenu.Tools.AddTool(MenuGenerator.GetKeyValue(SeriesOperation.IncreaseThicknessForAllSeries)).InstanceProps.IsFirstInGroup = True
        mainMenu.Tools.AddTool(MenuGenerator.GetKeyValue(SeriesOperation.ReduceThicknessForAllSeries))
        Dim popupMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(mainMenu, "ChangeAllAxisToLineWeightMenu", String.Format("All the Axis", ""), Nothing, True)
        AddToolByType(Of SeriesLineWeight)(popupMenu, Nothing, MenuGenerator.GetKeyValue(AxisOperation.ChangeAllAxisToLineWeight), True, False, GetType(SeriesLineWeight).Name)
        popupMenu = MenuGenerator.CreateToolBarMenu(mainMenu, "ChangeAllSeriesToLineWeightMenu", String.Format("All the Series", ""), Nothing, True)
        AddToolByType(Of SeriesLineWeight)(popupMenu, Nothing, MenuGenerator.GetKeyValue(SeriesOperation.ChangeAllSeriesToLineWeight), True, False, GetType(SeriesLineWeight).Name)
        AddToolByTypeToSeries(Of SeriesLineWeight)(mainMenu, "ChangeLineWeightMenu", MenuGenerator.GetKeyValue(SeriesOperation.ChangeLineWeight), True, False, GetType(SeriesLineWeight).Name)
    End Sub

    ''' <summary>
    ''' Zoom buttons are added both to MainMenu, with their shortcuts, and to the ribbon "Zoom"
    ''' group. Only the first button starts a new group. The range popup reuses the AutoRange key
    ''' from CreateMainMenu and adds one range item for each vertical axis.
    ''' </summary>
    Private Sub CreateToolbarZoomMenu()
        Dim mainMenu As PopupMenuTool
        mainMenu = CType(UltraToolbarsManager1.Tools("MainMenu"), PopupMenuTool)
        Dim tool As ToolBase = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ZoomInVertical, "Zoom In (Vertical)", Shortcut.CtrlT, True, TrendLogManager.GetImage(ActionIcon.ZoomInVertical), True)
        AddToolToRibon("Home", "Zoom", tool.Key)
        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ZoomInHorizontal, "Zoom In (Horizontal)", Shortcut.CtrlG, False, TrendLogManager.GetImage(ActionIcon.ZoomInHorizontal), True)
        AddToolToRibon("Home", "Zoom", tool.Key)

        Dim subMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "Zoom", "Range and Zoom", TrendLogManager.GetImage(ActionIcon.Range), False)
        subMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.AutoRange))
        AddToolToRibon("Home", "Zoom", subMenu.Key)
        MenuGenerator.CreateAxisToolbarSpecailItemMenu(subMenu, RangeMenu, "Change Value Range", AxisOperation.ChangeValueRange, Nothing, True, "Axis '{0}'...", TrendLogManager.GetAxisInfos(TrendLogManager.AxisList.Vertical))

        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ZoomOutVertical, "Zoom Out (Vertical)", Shortcut.CtrlU, False, TrendLogManager.GetImage(ActionIcon.ZoomOutVertical), True)
        AddToolToRibon("Home", "Zoom", tool.Key)
        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ZoomOutHorizontal, "Zoom Out (Horizontal)", Shortcut.CtrlJ, False, TrendLogManager.GetImage(ActionIcon.ZoomOutHorizontal), True)
        AddToolToRibon("Home", "Zoom", tool.Key)

    End Sub

    ''' <summary>
    ''' The background items reuse MainMenu keys, and only the first two get shorter instance
    ''' captions. The per-series color submenus list LiveColorSet values but join the KnownColor
    ''' option set.
    ''' </summary>
    Private Sub CreateToolbarColorMenu()
        Dim menu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, ColorMenu, "Change Color", TrendLogManager.GetImage(ActionIcon.Color), True)
        AddToolToRibon("Home", "Style", menu.Key)
        Dim backgroundMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(menu, "ColorMenuBack", "Change Background Color", Nothing, False)
        backgroundMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ChangeColorToWhite)).InstanceProps.Caption = "White"
        backgroundMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ChangeColorToBlack)).InstanceProps.Caption = "Black"
        backgroundMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ChangeColor))
        backgroundMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ChangeLineColor))
        backgroundMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ChangeMouseColor))

        Dim seriesMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(menu, "ChangeSeriesColorMenu", "Change Series Color", Nothing, True)

        AddToolByTypeToSeries(Of LiveColorSet)(seriesMenu, "ColorMenu&Series", MenuGenerator.GetKeyValue(SeriesOperation.ChangeColor), False, True, GetType(KnownColor).Name)

    End Sub

    ''' <summary>
    ''' Alignment items exist only when axis grouping is enabled. The target axes are the horizontal
    ''' list when horizontal group actions are always on, otherwise the vertical and grouped ones.
    ''' The key contains "&amp;SpecialList", so BeforeToolDropdown refreshes its items each time it
    ''' opens.
    ''' </summary>
    Private Sub CreateToolbarAlignMenu()
        Dim mainSubMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "AxisToolBarMenu&SpecialList", "Axis", TrendLogManager.GetImage(ActionIcon.Align), False)
        If TrendLogManager.IsAxisGroupEnabled Then
            MenuGenerator.AddStateButtonTool(mainSubMenu, BackgroundOperation.AutoAlignAxis, "Auto Align Axis", Shortcut.CtrlA, False, Nothing, False)
            If TrendLogManager.HorizontalGroupActionAlwaysOn Then
                MenuGenerator.CreateAxisToolbarSpecailItemMenu(mainSubMenu, AlignMenu, "Align Axis by Value", AxisOperation.Align, Nothing, False, "to Axis '{0}'", TrendLogManager.GetAxisInfos(TrendLogManager.AxisList.Horizontal))
            Else
                MenuGenerator.CreateAxisToolbarSpecailItemMenu(mainSubMenu, AlignMenu, "Align Axis by Value", AxisOperation.Align, Nothing, False, "to Axis '{0}'", TrendLogManager.GetAxisInfos(TrendLogManager.AxisList.Vertical Or TrendLogManager.AxisList.Grouped))
            End If
        End If
        Dim toolItem As ToolBase = mainSubMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ShowMultipleVerticalAxes))
        toolItem.InstanceProps.IsFirstInGroup = True
        AddToolToRibon("Home", "Align", mainSubMenu.Key)
    End Sub

    ''' <summary>
    ''' The "Data" group is created and added to the Home tab before AddToolToRibon looks it up by
    ''' name.
    ''' </summary>
    Private Sub CreateToolbarDataMenu()
        Dim mainMenu As PopupMenuTool = CType(UltraToolbarsManager1.Tools("MainMenu"), PopupMenuTool)

        Dim category As New RibbonGroup("Data")
        UltraToolbarsManager1.Ribbon.Tabs("Home").Groups.Add(category)

        Dim tool As ToolBase = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ReloadData, "Reload", Shortcut.None, False, TrendLogManager.GetTrendLogImage("ReloadData"), True)
        AddToolToRibon("Home", "Data", tool.Key)
        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ClearData, "Clear All Series", Shortcut.None, False, TrendLogManager.GetImage(ActionIcon.Clear), True)
        AddToolToRibon("Home", "Data", tool.Key)
    End Sub

    ''' <summary>
    ''' Line patterns that have no image are left out (skipNullImage True). Each series gets a
    ''' submenu keyed DashStyleMenu&amp;name.
    ''' </summary>
    Private Sub CreateToolbarLinePatternMenu()
        Dim popupMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "ChangeLinePatternMenu", "Line Pattern", TrendLogManager.GetImage(ActionIcon.LinePattern), False)
        AddToolByTypeToSeries(Of SeriesLinePattern)(popupMenu, DashStyleMenu, MenuGenerator.GetKeyValue(SeriesOperation.ChangeLinePattern), True, False, GetType(SeriesLinePattern).Name)
        AddToolToRibon("Home", "Style", popupMenu.Key)
    End Sub

    ''' <summary>
    ''' Combines a submenu that applies one style to every series with one submenu per series, all
    ''' sharing the SeriesLineStyle option set.
    ''' </summary>
    Private Sub CreateToolbarLineStyleMenu()
        ' LineStyle
        Dim mainMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "ChangeLineStyleMenu", "Line Style", TrendLogManager.GetImage(ActionIcon.Style), False)
        ' LineStyle: All Series
        Dim subMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(mainMenu, "ChangeAllSeriesToLineStyleMenu", String.Format("All the Series", ""), Nothing, True)
        AddToolByType(Of SeriesLineStyle)(subMenu, Nothing, MenuGenerator.GetKeyValue(SeriesOperation.ChangeAllSeriesToLineStyle), True, False, GetType(SeriesLineStyle).Name)
        ' LineStyle: Separate Series    
        AddToolByTypeToSeries(Of SeriesLineStyle)(mainMenu, LineStyleMenu, MenuGenerator.GetKeyValue(SeriesOperation.ChangeLineStyle), True, False, GetType(SeriesLineStyle).Name)
        AddToolToRibon("Home", "Style", mainMenu.Key)
    End Sub

    ''' <summary>
    ''' The show-points toggle reuses the MainMenu key. Point patterns are listed even when they
    ''' have no image (skipNullImage False).
    ''' </summary>
    Private Sub CreateToolbarPointPatternMenu()
        Dim popupMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "ChangePointPatternMenu", "Point Pattern", TrendLogManager.GetImage(ActionIcon.PointPattern), False)
        popupMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ShowSeriesPoint))
        AddToolByTypeToSeries(Of SeriesPointPattern)(popupMenu, SeriesShapeMenu, MenuGenerator.GetKeyValue(SeriesOperation.ChangePointPattern), False, False, GetType(SeriesPointPattern).Name)
        AddToolToRibon("Home", "Style", popupMenu.Key)
    End Sub

    ''' <summary>
    ''' Does nothing when the ribbon is off. Otherwise it places a large image-and-text instance of
    ''' an existing tool in the named tab and group, and an empty caption falls back to the tool's
    ''' tooltip text.
    ''' </summary>
    Protected Sub AddToolToRibon(ByVal category As String, ByVal groupName As String, ByVal key As String)
        If MenuGenerator.RibbonOn Then
            Dim tool As ToolBase = UltraToolbarsManager1.Ribbon.Tabs(category).Groups(groupName).Tools.AddTool(key)
            tool.InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Large
            If String.IsNullOrEmpty(tool.InstanceProps.Caption) Then
                tool.InstanceProps.Caption = tool.SharedProps.ToolTipText
            End If
            tool.InstanceProps.DisplayStyle = ToolDisplayStyle.ImageAndText

        End If
    End Sub

    ''' <summary>
    ''' Creates one submenu per series, keyed menuKey&amp;seriesName and tagged with the series.
    ''' BeforeToolDropdown relies on that key and Tag to initialize the submenu for the right
    ''' series. With no series, the parent menu stays empty.
    ''' </summary>
    Private Sub AddToolByTypeToSeries(Of T)(ByVal menu As PopupMenuTool, ByVal menuKey As String, ByVal toolKey As String, ByVal skipNullImage As Boolean, ByVal isFirsGroup As Boolean, ByVal groupName As String)
        For Each series As Series In TrendLogManager.Series
            Dim theMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(menu, String.Format("{0}&{1}", menuKey, series.Name), String.Format("Series '{0}'", series.Name), Nothing, isFirsGroup)
            theMenu.InstanceProps.Tag = series
            AddToolByType(Of T)(theMenu, series, toolKey, skipNullImage, isFirsGroup, groupName)
        Next
    End Sub

    ''' <summary>
    ''' Same scheme as the series version, but covers vertical axes first and then horizontal axes,
    ''' tagging each submenu with its axis info.
    ''' </summary>
    Private Sub AddToolByTypeToAxis(Of T)(ByVal menu As PopupMenuTool, ByVal menuKey As String, ByVal toolKey As String, ByVal skipNullImage As Boolean, ByVal isFirsGroup As Boolean, ByVal groupName As String)
        For Each axis As VerticalAxisInfo In TrendLogManager.VerticalAxis
            Dim theMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(menu, String.Format("{0}&{1}", menuKey, axis.Name), String.Format("Axis '{0}'", axis.Name), Nothing, isFirsGroup)
            theMenu.InstanceProps.Tag = axis
            AddToolByType(Of T)(theMenu, axis, toolKey, skipNullImage, isFirsGroup, groupName)
        Next
        For Each axis As HorizontalAxisInfo In TrendLogManager.HorizontalAxis
            Dim theMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(menu, String.Format("{0}&{1}", menuKey, axis.Name), String.Format("Axis '{0}'", axis.Name), Nothing, isFirsGroup)
            theMenu.InstanceProps.Tag = axis
            AddToolByType(Of T)(theMenu, axis, toolKey, skipNullImage, isFirsGroup, groupName)
        Next
    End Sub
    ''' <summary>
    ''' Adds one state button per value of enum T, keyed from toolKey&amp;value. For example,
    ''' toolKey "K" and value Thin give GetKeyValue("K&amp;Thin"). Each button is registered once on
    ''' the manager with no parent, then an instance is placed in this menu and tagged with parent.
    ''' Each value must carry a DisplayNameAttribute, because its DisplayName becomes the caption.
    ''' The menu's shared Tag records the enum type name.
    ''' </summary>
    Private Sub AddToolByType(Of T)(ByVal menu As PopupMenuTool, ByVal parent As Object, ByVal toolKey As String, ByVal skipNullImage As Boolean, ByVal isFirsGroup As Boolean, ByVal groupName As String)
        menu.SharedProps.Tag = GetType(T).Name

        ' Values arrive ordered by their underlying numbers, so menu order follows the enum
        ' values, not their names.
        For Each value As T In GetSortedValues(GetType(T))
            ' do not display option with no image.
            Dim image As Object = TrendLogManager.GetImage(value)
            If image Is Nothing AndAlso skipNullImage Then
                Continue For
            End If

            Dim key As String = MenuGenerator.GetKeyValue(String.Format("{0}&{1}", toolKey, value.ToString()))

            MenuGenerator.AddStateButtonTool(Nothing, key, value.ToString(), Shortcut.None, False)
            Dim tool As StateButtonTool = CType(menu.Tools.AddTool(key), StateButtonTool)
            tool.InstanceProps.Caption = CType(Braretix.Win.Tools.Manager.GetEnumItemAttribute(value), DisplayNameAttribute).DisplayName
            tool.InstanceProps.Tag = parent
            ' Joining the named option set makes buttons of one kind behave as a group, and
            ' groupName must match a set added in CreateMenu.
            tool.OptionSet = UltraToolbarsManager1.OptionSets(groupName)
            If image IsNot Nothing Then
                MenuGenerator.SetImageOnTool(tool, image, False)
            End If
            isFirsGroup = False
        Next
    End Sub

    ''' <summary>
    ''' Enum.GetValues returns a fresh array, so sorting it in place leaves no shared state changed.
    ''' </summary>
    Private Function GetSortedValues(ByVal value As Type) As Array
        Dim result As Array = [Enum].GetValues(value)
        Array.Sort(result)
        Return result
    End Function

    ''' <summary>
    ''' Fills the axis context popup. For the zoom icons, a customized image wins when
    ''' CustomizablePropertyManager returns one, and either image is cloned before use. Align by
    ''' Value is added only when axis grouping is enabled.
    ''' </summary>
    Private Sub CreateAxisMenu()
        Dim mainMenu As PopupMenuTool = CType(UltraToolbarsManager1.Tools("AxisMenu"), PopupMenuTool)
        Dim menu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(mainMenu, "ChangeColorAxisBase", "Change Color", Nothing, True)
        AddToolByType(Of LiveColorSet)(menu, Nothing, MenuGenerator.GetKeyValue(AxisOperation.ChangeColor), False, False, GetType(LiveColorSet).Name)
        MenuGenerator.AddButtonTool(mainMenu, AxisOperation.ChangeValueRange, "Change Value Range...", Shortcut.None, True)
        MenuGenerator.AddButtonTool(mainMenu, AxisOperation.IncreaseThickness, "Increase Line Weight", Shortcut.None, False)
        MenuGenerator.AddButtonTool(mainMenu, AxisOperation.ReduceThickness, "Reduce Line Weight", Shortcut.None, False)
        Dim obj As Object = CustomizablePropertyManager.GetPropertyValue(GetType(TrendLogBaseForm), "ZoomIn")
        MenuGenerator.AddButtonTool(mainMenu, AxisOperation.ZoomIn, "Zoom In", Shortcut.None, True, If(obj IsNot Nothing, obj.Clone, GplApplication.GetApplicationImage("ZoomIn").Clone))
        obj = CustomizablePropertyManager.GetPropertyValue(GetType(TrendLogBaseForm), "ZoomOut")
        MenuGenerator.AddButtonTool(mainMenu, AxisOperation.ZoomOut, "Zoom Out", Shortcut.None, False, If(obj IsNot Nothing, obj.Clone, GplApplication.GetApplicationImage("ZoomOut").Clone))
        If TrendLogManager.IsAxisGroupEnabled Then
            MenuGenerator.AddButtonTool(mainMenu, AxisOperation.Align, "Align by Value", Shortcut.None, True, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Fills the series context popup. Each choice is first registered as a parent-less state tool,
    ''' and then a submenu with the enum options is added under the same key prefix.
    ''' </summary>
    Private Sub CreateSeriesMenu()
        Dim mainMenu As PopupMenuTool = CType(UltraToolbarsManager1.Tools("SerisMenu"), PopupMenuTool)
        MenuGenerator.AddStateButtonTool(Nothing, SeriesOperation.ChangeColor, "Change Color...", Shortcut.None, False)
        Dim menu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(mainMenu, "ChangeColorBase", "Change Color", Nothing, True)
        AddToolByType(Of LiveColorSet)(menu, Nothing, MenuGenerator.GetKeyValue(SeriesOperation.ChangeColor), False, False, GetType(KnownColor).Name)
        MenuGenerator.AddButtonTool(mainMenu, SeriesOperation.ChangePointColor, "Change Point Color...", Shortcut.None, False)
        MenuGenerator.AddButtonTool(mainMenu, SeriesOperation.ChangeMaximumCount, "Change Maximum Count...", Shortcut.None, False)
        MenuGenerator.AddButtonTool(mainMenu, SeriesOperation.IncreaseThicknessForAllSeries, "Increase Line Weight For All The Series", Shortcut.CtrlI, False)
        MenuGenerator.AddButtonTool(mainMenu, SeriesOperation.ReduceThicknessForAllSeries, "Reduce Line Weight For All The Series", Shortcut.CtrlR, False)
        MenuGenerator.AddButtonTool(mainMenu, SeriesOperation.Clear, "Clear", Shortcut.None, True)
        MenuGenerator.AddStateButtonTool(mainMenu, SeriesOperation.Hide, "Show/Hide", Shortcut.None, True)

        MenuGenerator.AddStateButtonTool(Nothing, SeriesOperation.ChangeLineWeight, "Change Line Weight...", Shortcut.None, False)
        menu = MenuGenerator.CreateToolBarMenu(mainMenu, "ChangeLineWeightBase", "Change Line Weight", Nothing, True)
        AddToolByType(Of SeriesLineWeight)(menu, Nothing, MenuGenerator.GetKeyValue(SeriesOperation.ChangeLineWeight), False, False, GetType(SeriesLineWeight).Name)

        MenuGenerator.AddStateButtonTool(Nothing, SeriesOperation.ChangeLinePattern, "Change Line Pattern...", Shortcut.None, False)
        menu = MenuGenerator.CreateToolBarMenu(mainMenu, "DashStyleMenuBase", "Change Line Pattern", Nothing, True)
        AddToolByType(Of SeriesLinePattern)(menu, Nothing, MenuGenerator.GetKeyValue(SeriesOperation.ChangeLinePattern), True, False, GetType(SeriesLinePattern).Name)

        MenuGenerator.AddStateButtonTool(Nothing, SeriesOperation.ChangeLineStyle, "Change Line Style...", Shortcut.None, False)
        menu = MenuGenerator.CreateToolBarMenu(mainMenu, "LineStyleMenuBase", "Change Line Style", Nothing, True)
        AddToolByType(Of SeriesLineStyle)(menu, Nothing, MenuGenerator.GetKeyValue(SeriesOperation.ChangeLineStyle), True, False, GetType(SeriesLineStyle).Name)

        MenuGenerator.AddStateButtonTool(Nothing, SeriesOperation.ChangePointPattern, "Change Point Pattern...", Shortcut.None, False)
        menu = MenuGenerator.CreateToolBarMenu(mainMenu, "SeriesShapeMenuBase", "Change Point Pattern", Nothing, True)
        AddToolByType(Of SeriesPointPattern)(menu, Nothing, MenuGenerator.GetKeyValue(SeriesOperation.ChangePointPattern), False, False, GetType(SeriesPointPattern).Name)


    End Sub

    ''' <summary>
    ''' Empty by default. It is called before any standard item is added to MainMenu, so items added
    ''' by an override come first.
    ''' </summary>
    Protected Overridable Sub CustomizexMenuItems(ByVal menu As PopupMenuTool)

    End Sub

    ''' <summary>
    ''' Tools sent to the ribbon have their last argument set to True. The rest appear only in
    ''' MainMenu, where several are later reused by key from the toolbar menus.
    ''' </summary>
    Private Sub CreateMainMenu()
        Dim mainMenu As PopupMenuTool = CType(UltraToolbarsManager1.Tools("MainMenu"), PopupMenuTool)
        CustomizexMenuItems(mainMenu)

        ' Import Configuration from File
        Dim tool As ToolBase = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ImportConfig, "Import Configuration from File", Shortcut.None, True, GplApplication.GetApplicationImage("Open").Clone, True)
        AddToolToRibon("Tools", "Configuration", tool.Key)

        ' Export Configuration to File
        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ExportConfig, "Export Configuration to File", Shortcut.None, False, GplApplication.GetApplicationImage("Save").Clone, True)
        AddToolToRibon("Tools", "Configuration", tool.Key)

        ' Export Data to File
        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ExportData, "Export Data to File", Shortcut.None, False, TrendLogManager.GetImage(ActionIcon.Export), True)
        AddToolToRibon("Tools", "Data", tool.Key)

        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.PreviousView, "Previous View", Shortcut.CtrlM, True, TrendLogManager.GetImage(ActionIcon.PreviousView), True)
        AddToolToRibon("Home", "View", tool.Key)
        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.NextView, "Next View", Shortcut.CtrlN, False, TrendLogManager.GetImage(ActionIcon.NextView), True)
        AddToolToRibon("Home", "View", tool.Key)
        tool = MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.InitialView, "Initial View", Shortcut.CtrlW, False, TrendLogManager.GetImage(ActionIcon.InitialView), True)
        AddToolToRibon("Home", "View", tool.Key)

        MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ChangeColorToWhite, "Background Color to White", Shortcut.None, True)
        MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ChangeColorToBlack, "Background Color to Black", Shortcut.None, False)
        MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ChangeColor, "Customize Background Color...", Shortcut.None, False)
        MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ChangeMouseColor, "Change Mouse Rectangle Color...", Shortcut.None, False)
        MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ChangeLineColor, "Background Line Color...", Shortcut.None, False)
        MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ChangeInvalidPointDisplayMode, "Change Invalid Point Display Mode...", Shortcut.None, False)
        MenuGenerator.AddButtonTool(mainMenu, BackgroundOperation.ChangeMaximumCount, "Change Maximum Count...", Shortcut.None, False)
        tool = MenuGenerator.AddStateButtonTool(mainMenu, BackgroundOperation.Pause, "Pause", Shortcut.CtrlP, True, TrendLogManager.GetImage(ActionIcon.Pause), True)
        AddToolToRibon("Home", "View", tool.Key)
        MenuGenerator.AddStateButtonTool(mainMenu, BackgroundOperation.ShowLegend, "Show Legend", Shortcut.CtrlL, False)
        MenuGenerator.AddStateButtonTool(mainMenu, BackgroundOperation.ShowSeriesPoint, "Show Series Points", Shortcut.CtrlS, False)
        MenuGenerator.AddStateButtonTool(mainMenu, BackgroundOperation.ShowScrollbarOnlyWhenMouseEnter, "Show Scrollbar Only When Mouse Enters", Shortcut.None, False)
        MenuGenerator.AddStateButtonTool(mainMenu, BackgroundOperation.ShowMultipleHorizontalAxes, "Show Multiple Horizontal Axes", Shortcut.None, False)
        MenuGenerator.AddStateButtonTool(mainMenu, BackgroundOperation.ShowMultipleVerticalAxes, "Show Multiple Vertical Axes", Shortcut.None, False)

        MenuGenerator.AddStateButtonTool(mainMenu, BackgroundOperation.AutoRange, "Auto Range", Shortcut.None, False)
        If TrendLogManager.IsAxisGroupEnabled Then
            MenuGenerator.AddStateButtonTool(mainMenu, BackgroundOperation.AutoAlignAxis, "Auto Align Axes", Shortcut.None, False)
        End If

        ' The Show/Hide popup lists one hide state item per series. Its "&SpecialList" key makes
        ' BeforeToolDropdown refresh each item's checked state on every opening.
        Dim axisInfoList As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "Hide&SpecialList", "Show/Hide", TrendLogManager.GetImage(ActionIcon.Hide), False)
        MenuGenerator.CreateSeriesSpecailStateItemMenu(axisInfoList, SeriesHideMenu, "Hide", SeriesOperation.Hide, Nothing, False, "Series '{0}'")
        AddToolToRibon("Home", "View", axisInfoList.Key)

    End Sub

    ''' <summary>
    ''' Every tool in the menu must be a ButtonTool or derive from one, because each is cast before
    ''' the generator initializes it against the current selection.
    ''' </summary>
    Private Sub InitializeMainMenu(ByVal menu As PopupMenuTool)
        m_Manual = True
        Dim mainSubMenuEnum As ToolEnumerator = menu.Tools.GetEnumerator()
        Do While mainSubMenuEnum.MoveNext()
            Dim tool As ButtonTool = CType(mainSubMenuEnum.Current, ButtonTool)
            MenuGenerator.InitializeItem(tool, TrendLogManager.SelectedItem)
        Loop
        m_Manual = False
    End Sub

    ''' <summary>
    ''' Does nothing unless the current selection is a Series. Otherwise it initializes each
    ''' ButtonTool in the menu for that series.
    ''' </summary>
    Private Sub InitializeSeriesMenu(ByVal menu As PopupMenuTool)
        Dim selectItem As Series = TryCast(TrendLogManager.SelectedItem, Series)

        If selectItem IsNot Nothing Then
            Dim mainSubMenuEnum As ToolEnumerator = menu.Tools.GetEnumerator()
            Do While mainSubMenuEnum.MoveNext()
                Dim tool As ButtonTool = CType(mainSubMenuEnum.Current, ButtonTool)
                MenuGenerator.InitializeItem(tool, selectItem)
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Same as the series version, but only for a selected AxisInfo.
    ''' </summary>
    Private Sub InitializeAxisMenu(ByVal menu As PopupMenuTool)
        Dim selectedItem As AxisInfo = TryCast(TrendLogManager.SelectedItem, AxisInfo)

        If selectedItem IsNot Nothing Then
            Dim mainSubMenuEnum As ToolEnumerator = menu.Tools.GetEnumerator()
            Do While mainSubMenuEnum.MoveNext()
                Dim tool As ButtonTool = CType(mainSubMenuEnum.Current, ButtonTool)
                MenuGenerator.InitializeItem(tool, selectedItem)
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Raises m_Manual so that tool-state changes made while syncing the toolbar are not forwarded
    ''' as user clicks.
    ''' </summary>
    Friend Sub InitializeToolBar()
        m_Manual = True
        MenuGenerator.InitializeToolBar(MenuGenerator.Toolbar.Tools)
        m_Manual = False
    End Sub

#End Region

#Region "Event"


    ''' <summary>
    ''' A right-click on the chart shows the generator's context popup, but only while the manager
    ''' is alive and allows popups. The popup is built with m_Manual raised, and the flag is reset
    ''' even if building fails.
    ''' </summary>
    Private Sub TrendLogControl1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TrendLogControl1.MouseUp
        If TrendLogManager IsNot Nothing AndAlso
            TrendLogManager.Disposed = False AndAlso TrendLogManager.EnablePopupMenu Then
            Dim popupMenu As PopupMenuTool = Nothing
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                Try
                    m_Manual = True
                    popupMenu = MenuGenerator.GetPopupMenu()
                Finally
                    m_Manual = False
                End Try
                If popupMenu IsNot Nothing Then
                    popupMenu.ShowPopup()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Refreshes submenu items just before they open. Per-series and per-axis submenus are
    ''' recognized by the "&amp;" in their key plus a non-Nothing Tag. Keys containing
    ''' "&amp;SpecialList" also contain "&amp;", so they reach the second branch only when their own
    ''' Tag is Nothing.
    ''' </summary>
    Private Sub UltraToolbarsManager1_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles UltraToolbarsManager1.BeforeToolDropdown
        If e.Tool.Key.Contains("&") AndAlso e.Tool.InstanceProps.Tag IsNot Nothing Then
            Dim obj As Object = e.Tool.InstanceProps.Tag
            If obj IsNot Nothing Then
                Try
                    m_Manual = True
                    Select Case True
                        Case TypeOf obj Is Series

                            MenuGenerator.InitializeSeriesMenu(CType(e.Tool, PopupMenuTool), CType(obj, Series))
                        Case TypeOf obj Is AxisInfo
                            MenuGenerator.InitializeAxisMenu(CType(e.Tool, PopupMenuTool), CType(obj, AxisInfo))
                    End Select
                Finally
                    m_Manual = False
                End Try
            End If
        ElseIf e.Tool.Key.Contains("&SpecialList") Then
            Try
                m_Manual = True
                Dim menuItems As ToolEnumerator = CType(e.Tool, PopupMenuTool).Tools.GetEnumerator
                Do While (menuItems.MoveNext())
                    Dim menuItem As ToolBase = menuItems.Current()
                    Dim obj As Object = menuItem.InstanceProps.Tag
                    ' Each item is initialized by its Tag type. Nested popups are left as they
                    ' are, and untagged plain items are initialized with no target.
                    Select Case True
                        Case TypeOf obj Is Series
                            MenuGenerator.InitializeSeriesMenuItem(menuItem, CType(obj, Series))
                        Case TypeOf obj Is AxisInfo
                            MenuGenerator.InitializeAxisMenuItem(menuItem, CType(obj, AxisInfo))
                        Case TypeOf menuItem Is PopupMenuTool
                            ' do nothing
                        Case Else
                            MenuGenerator.InitializeItem(menuItem, Nothing)
                    End Select

                Loop
            Finally
                m_Manual = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Overridable click handler. Clicks that arrive while m_Manual is set come from this class's
    ''' own setup code and are dropped.
    ''' </summary>
    Protected Overridable Sub ToolbarsManager_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        If Not m_Manual Then
            MenuGenerator.ToolClick(e)
        End If
    End Sub


    ''' <summary>
    ''' Any change the generator reports resyncs the whole toolbar.
    ''' </summary>
    Private Sub m_MenuGenerator_MenuItemStatusChanged(ByVal sender As Object, ByVal e As Braretix.Win.Graphics.TrendLog.Events.PropertyChangedArgs) Handles m_MenuGenerator.MenuItemStatusChanged
        InitializeToolBar()
    End Sub

    ''' <summary>
    ''' For "SeriesValues", the point list is joined with "; " and written to the Message panel. For
    ''' example, points A and B build "A; B; ", which trims to "A; B" and is shown as "A; B.". A
    ''' Nothing or empty list clears the panel without adding a period.
    ''' </summary>
    Private Sub m_TrendLogManager_PropertyChanged(ByVal sender As Object, ByVal e As Braretix.Win.Graphics.TrendLog.Events.PropertyChangedArgs) Handles m_TrendLogManager.PropertyChanged
        Select Case e.PropertyName
            Case "SeriesValues"
                Dim result As String = String.Empty
                If e.NewPropertyValue IsNot Nothing Then
                    For Each value As PointInfo In CType(e.NewPropertyValue, List(Of PointInfo))
                        result = result & value.ToString() & "; "
                    Next
                End If
                Dim pointsText As String = result.Trim(";"c, " "c)
                Me.UltraStatusBar1.Panels("Message").Text = pointsText & If(String.IsNullOrEmpty(pointsText), "", ".")
        End Select
    End Sub

#End Region
End Class
End Namespace
