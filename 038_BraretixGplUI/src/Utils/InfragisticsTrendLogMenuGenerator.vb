' Builds and drives the Infragistics toolbar and context menus for a trend-log chart. It turns
' tool clicks into TrendLogManager calls and keeps each item's enabled, checked and caption state
' in step with that manager. The Add and Create methods register each shared tool once in the
' UltraToolbarsManager, then place instances of it in a popup menu or on the main toolbar.
' Enum-based keys have the form TypeName&Member, sometimes followed by a further &Extra part.
' GetPopupMenu picks and refreshes the main, axis or series popup from
' TrendLogManager.SelectedItem, and ToolClick routes a clicked key by its type-name prefix. The
' constructor loads saved settings and subscribes to the manager's status event; Dispose saves the
' settings and unsubscribes.
Imports System.Drawing
Imports Braretix.Gpl.UI.Infragistics.WinFormsUI

Imports Braretix.Gpl.UI.Managers
Imports Braretix.Gpl.UI.Resources
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports Braretix.Win
Imports System.IO
Imports Braretix.Win.Metadata

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Braretix.Gpl.UI.WinFormsUI
Imports Infragistics.Win
Imports Braretix.Gpl.UI.Framework.Model
Imports Braretix.Gpl.UI.Framework
Imports Braretix.Shared
Imports Braretix.Win.Graphics.TrendLog
Imports Braretix.Win.Graphics
Imports SmartProperty
Imports Infragistics.Win.UltraWinEditors
Imports Braretix.Win.Tools
Imports Infragistics.Shared
Imports Braretix.Win.Metadata.System
Imports Braretix.Win.Graphics.TrendLog.Events
Imports Braretix.Data.Factories
Imports Braretix.Gpl.UI.ComponentModel
Imports Braretix.Gpl.UI.Synchro
Imports Braretix.Gpl.UI.Synchro.Mappers
Imports Braretix.Gpl.SharedIO
Imports System.Runtime.CompilerServices
Imports System.ComponentModel.Composition
Imports Braretix.Gpl.UI.Forms
Imports NLog

Namespace Utils
    ''' <summary>
    ''' Owns a subscription to TrendLogManager.MenuItemStatusChanged and writes the configuration
    ''' file on disposal, so each instance should be disposed when its chart goes away.
    ''' </summary>
    Public Class InfragisticsTrendLogMenuGenerator
        Implements IDisposable

        ''' <summary>
        ''' Keys under which the three context popups must already be registered in the toolbars
        ''' manager; GetPopupMenu looks them up by these exact strings.
        ''' </summary>
        Public Const MainMenu As String = "MainMenu"
        Public Const SeriesMenu As String = "SerisMenu"
        Public Const AxisMenu As String = "AxisMenu"

#Region " Data Member "

        Private m_Disposed As Boolean
        ''' <summary>
        ''' Keys of every shared tool this instance has added to the toolbars manager.
        ''' AddToolToManager checks this list so each key is added only once.
        ''' </summary>
        Private m_ToolKeys As New List(Of String)

#End Region

#Region " Properties "

        ''' <summary>
        ''' Returns the live list rather than a copy, so a caller that edits it changes which keys
        ''' AddToolToManager treats as already registered.
        ''' </summary>
        Public ReadOnly Property ToolKeys() As List(Of String)
            Get
                Return m_ToolKeys
            End Get
        End Property
        Private Property Logger As Logger = LogManager.GetLogger("PidLoop")

        Public Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(ByVal Value As Boolean)
                m_Disposed = Value
            End Set
        End Property

        ''' <summary>
        ''' Set by SetToolBar to the manager toolbar whose key is "toolbar" in any letter case. The
        ''' overloads that insert or append tools on the toolbar rely on it being found.
        ''' </summary>
        Public Property Toolbar As UltraToolbar

        Public Property ToolbarManager As UltraToolbarsManager

        Public Property TrendLogManager As TrendLogManager
        Public Property ToolbarOn As Boolean = True
        Public Property RibbonOn As Boolean = False

#End Region

#Region "Events"

        ''' <summary>
        ''' Raised for every status change from TrendLogManager except a display-name change, which
        ''' this class handles itself by rewriting captions.
        ''' </summary>
        Public Event MenuItemStatusChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Order matters here. SetToolBar runs first so later tool creation can use Toolbar. Both
        ''' folders must be assigned before LoadConfig, because GetConfigFile builds its path from
        ''' ProgramDataFolder. The handler is attached last, so status events raised while the
        ''' config loads are not forwarded.
        ''' </summary>
        Public Sub New(ByVal owner As TrendLogManager, ByVal toolManager As UltraToolbarsManager)

            Me.TrendLogManager = owner
            Me.ToolbarManager = toolManager

            SetToolBar()

            ' The folders are nested as <special folder>\<company name>\<product name>: one under
            ' the user's Documents folder and one under the machine-wide application data folder.
            Dim folder As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Global.Braretix.Gpl.Info.Odm.OdmInfo.CompanyName)
            owner.DocumentFolder = System.IO.Path.Combine(folder, Global.Braretix.Gpl.Info.Odm.OdmInfo.ProductName)

            folder = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Global.Braretix.Gpl.Info.Odm.OdmInfo.CompanyName)
            owner.ProgramDataFolder = System.IO.Path.Combine(folder, Global.Braretix.Gpl.Info.Odm.OdmInfo.ProductName)

            ' A missing or unreadable config file leaves the manager's current settings in place;
            ' see LoadConfig.
            LoadConfig(GetConfigFile())

            AddHandler TrendLogManager.MenuItemStatusChanged, AddressOf TrendLogManager_PropertyChanged
        End Sub


#End Region

#Region " Methods "

        ''' <summary>
        ''' Takes the first toolbar whose key equals "toolbar" ignoring case. If none matches,
        ''' Toolbar keeps its previous value, which is Nothing on a new instance.
        ''' </summary>
        Private Sub SetToolBar()

            For Each tool As UltraToolbar In ToolbarManager.Toolbars

                If tool.Key.ToLower().Equals("toolbar") Then
                    Me.Toolbar = tool
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Registers the popup's shared tool once, then adds an instance of it. A non-null parent
        ''' gets the instance appended to its tools. Otherwise the instance is inserted into the
        ''' main toolbar at the given position. Caption, group separator and image are set on this
        ''' instance or its shared props, and the tooltip repeats the caption.
        ''' </summary>
        Public Function CreateToolBarMenu(ByVal parent As PopupMenuTool, ByVal key As String, ByVal displayName As String, ByVal image As Object, ByVal firstInGroup As Boolean, ByVal position As Integer) As PopupMenuTool

            AddToolToManager(New PopupMenuTool(key))

            Dim listMenuWithIcon As PopupMenuTool = Nothing
            If Not parent Is Nothing Then
                ' The DirectCast assumes the key was registered as a PopupMenuTool. A key first
                ' registered by this class as another tool type would make the cast fail.
                listMenuWithIcon = DirectCast(parent.Tools.AddTool(key), PopupMenuTool)
            Else
                listMenuWithIcon = DirectCast(Me.Toolbar.Tools.InsertTool(position, key), PopupMenuTool)
            End If

            listMenuWithIcon.InstanceProps.IsFirstInGroup = firstInGroup

            listMenuWithIcon.InstanceProps.Caption = displayName

            Call SetImageOnTool(listMenuWithIcon, image)

            listMenuWithIcon.SharedProps.ToolTipText = displayName

            Return listMenuWithIcon


        End Function

        ''' <summary>
        ''' The Infragistics tools collection holds one shared tool per key. Checking ToolKeys first
        ''' lets repeated calls with the same key reuse the shared tool, and only the first call's
        ''' tool object is kept.
        ''' </summary>
        Private Sub AddToolToManager(ByVal tool As ToolBase)
            If Not ToolKeys.Contains(tool.Key) Then
                Me.ToolbarManager.Tools.Add(tool)
                ToolKeys.Add(tool.Key)
            End If
        End Sub

        ''' <summary>
        ''' Appends at the end of the main toolbar by passing its current tool count as the insert
        ''' position, for example position 5 when the toolbar already holds five tools.
        ''' </summary>
        Public Function CreateToolBarMenu(ByVal parent As PopupMenuTool, ByVal key As String, ByVal displayName As String, ByVal image As Object, ByVal firstInGroup As Boolean) As PopupMenuTool
            Return CreateToolBarMenu(parent, key, displayName, image, firstInGroup, Me.Toolbar.Tools.Count)
        End Function

        ''' <summary>
        ''' Builds a popup whose key is the given key plus "&amp;SpecialList". It then adds one
        ''' instance of the shared tool for sharedItemKey per axis in items. Each instance gets the
        ''' formatted axis name as its caption and the axis as its Tag, and AxisMenuClick reads that
        ''' Tag to learn which axis was picked.
        ''' </summary>
        Public Sub CreateAxisToolbarSpecailItemMenu(ByVal parent As PopupMenuTool, ByVal key As String, ByVal displayName As String, ByVal sharedItemKey As Object, ByVal image As Object, ByVal firstInGroup As Boolean, ByVal format As String, ByVal items As List(Of AxisInfo))
            Dim listMenu As PopupMenuTool = CreateToolBarMenu(parent, key & "&SpecialList", displayName, image, firstInGroup)

            Dim key2 As String = GetKeyValue(sharedItemKey)

            For Each axis As AxisInfo In items
                ' Every entry shares the same key2 tool; only the instance caption and Tag tell
                ' the entries apart. key2 must already be registered in the manager for AddTool to
                ' find it.
                Dim tool As ToolBase = listMenu.Tools.AddTool(key2)
                tool.InstanceProps.Caption = String.Format(format, axis.DisplayName)
                tool.InstanceProps.Tag = axis
            Next
        End Sub

        'this method is only to create special encoding statue entry for listmenu item in Trendlog Manager.
        Public Sub CreateSeriesSpecailStateItemMenu(ByVal menu As PopupMenuTool, ByVal key As String, ByVal displayName As String, ByVal sharedItemKey As Object, ByVal image As Object, ByVal firstInGroup As Boolean, ByVal format As String)
            ' Each series gets its own state button keyed key2&seriesName. For example, key2
            ' "SeriesOperation&Hide" and series "Temp1" give "SeriesOperation&Hide&Temp1".
            ' SeriesMenuClick splits that key on '&' and reads the series from the instance Tag.
            Dim key2 As String = GetKeyValue(sharedItemKey)

            For Each series As Series In TrendLogManager.Series

                Dim _series As ToolBase = AddStateButtonTool(menu, key2 & "&" & series.Name, (String.Format(format, series.DisplayName)), Shortcut.None, False, Nothing)
                ' AddStateButtonTool sets the shared caption. Setting the instance caption and Tag
                ' as well lets UpdateName find and rename this entry when the series is renamed.
                _series.InstanceProps.Caption = String.Format(format, series.DisplayName)
                _series.InstanceProps.Tag = series

            Next

        End Sub

        ''' <summary>
        ''' Writes the image to the shared props, so every instance of the tool shows it.
        ''' </summary>
        Public Sub SetImageOnTool(ByVal tool As ToolBase, ByVal value As Object)
            SetImageOnTool(tool, value, True)
        End Sub

        ''' <summary>
        ''' Only Icon and Bitmap values are used; an Icon is converted to a Bitmap first. Nothing or
        ''' any other type leaves the tool unchanged. With sharedProps False, only this one instance
        ''' gets the small and large appearances and the image-only menu style.
        ''' </summary>
        Public Sub SetImageOnTool(ByVal tool As ToolBase, ByVal value As Object, ByVal sharedProps As Boolean)

            Dim image As Bitmap = Nothing
            If TypeOf value Is Icon Then
                image = (CType(value, Icon)).ToBitmap()
            ElseIf TypeOf value Is Bitmap Then
                image = CType(value, Bitmap)
            End If

            If Not image Is Nothing Then
                Dim imageapp As New Infragistics.Win.Appearance()
                imageapp.Image = image

                If sharedProps Then
                    tool.SharedPropsInternal.AppearancesSmall.Appearance = imageapp
                    tool.SharedPropsInternal.AppearancesLarge.Appearance = imageapp
                    tool.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageOnlyOnMenus
                Else
                    tool.InstanceProps.AppearancesSmall.Appearance = imageapp
                    tool.InstanceProps.AppearancesLarge.Appearance = imageapp
                    tool.InstanceProps.DisplayStyle = ToolDisplayStyle.ImageOnlyOnMenus
                End If
            End If
        End Sub

        ''' <summary>
        ''' key may be an enum member or any object; GetKeyValue turns it into the tool key. The
        ''' shortcut is ORed into whatever shortcut the shared tool already has rather than
        ''' replacing it. Caption is always set on the shared props, so the most recent call decides
        ''' the caption of every instance.
        ''' </summary>
        Public Function AddButtonTool(ByVal menu As PopupMenuTool,
                                   ByVal key As Object,
                                   ByVal displayName As String,
                                   ByVal shortcut As Shortcut,
                                   ByVal firstInGroup As Boolean) As ButtonTool

            Dim hotKey As String = GetKeyValue(key)

            AddToolToManager(New ButtonTool(hotKey))

            Dim button As ButtonTool = Nothing
            Dim button2 As ButtonTool = Nothing

            ' With no menu, the shared tool is only configured and no instance is placed. In that
            ' case the function returns Nothing, because only the menu branch assigns button2.
            If menu Is Nothing Then
                button = Me.ToolbarManager.Tools.Item(hotKey)
                button.SharedPropsInternal.Shortcut = button.SharedPropsInternal.Shortcut Or shortcut
                button.SharedPropsInternal.Caption = displayName
            Else
                button = menu.Tools.AddTool(hotKey)
                button.SharedPropsInternal.Shortcut = button.SharedPropsInternal.Shortcut Or shortcut
                button.InstanceProps.IsFirstInGroup = firstInGroup
                button.SharedPropsInternal.Caption = displayName

                button2 = button

            End If

            Return button2

        End Function

        ''' <summary>
        ''' Creates or reuses the button as above, then applies the image to the shared tool fetched
        ''' from the manager by key. This works even when the returned instance is Nothing.
        ''' </summary>
        Public Function AddButtonTool(ByVal menu As PopupMenuTool,
                                   ByVal key As Object,
                                   ByVal displayName As String,
                                   ByVal shortcut As Shortcut,
                                   ByVal firstInGroup As Boolean,
                                   ByVal image As Object) As ButtonTool
            Dim button As ButtonTool = AddButtonTool(menu, key, displayName, shortcut, firstInGroup)

            Call Me.SetImageOnTool(Me.ToolbarManager.Tools.Item(GetKeyValue(key)), image)
            Return button

        End Function

        ''' <summary>
        ''' After the menu instance is set up, a second instance of the same shared tool is added to
        ''' the main toolbar. That toolbar instance is returned, and its shared tooltip is set to
        ''' the display name.
        ''' </summary>
        Public Function AddButtonTool(ByVal menu As PopupMenuTool,
                                   ByVal key As Object,
                                   ByVal displayName As String,
                                   ByVal shortcut As Shortcut,
                                   ByVal firstInGroup As Boolean,
                                   ByVal image As Object,
                                   ByVal addToToolBar As Boolean) As ButtonTool
            AddButtonTool(menu, key, displayName, shortcut, firstInGroup, image)

            Dim tool As ButtonTool = Me.Toolbar.Tools.AddTool(GetKeyValue(key))
            tool.InstanceProps.IsFirstInGroup = firstInGroup
            tool.SharedProps.ToolTipText = displayName

            Return tool

        End Function

        ''' <summary>
        ''' Same flow as AddButtonTool but registers a StateButtonTool, which can hold a checked
        ''' state. The ToolKeys check here repeats the one inside AddToolToManager and has the same
        ''' outcome.
        ''' </summary>
        Public Function AddStateButtonTool(ByVal menu As PopupMenuTool, _
                                   ByVal key As Object, _
                                   ByVal displayName As String, _
                                   ByVal shortcut As Shortcut, _
                                   ByVal firstInGroup As Boolean) As ButtonTool

            Dim hotKey As String = GetKeyValue(key)

            If Not Me.ToolKeys.Contains(hotKey) Then
                AddToolToManager(New StateButtonTool(hotKey))
            End If

            Dim tool As StateButtonTool = Nothing
            Dim tool2 As ButtonTool = Nothing

            ' The menu-less path gives the shared tool a vertical two-colour gradient for its
            ' pressed state in small appearances, and returns Nothing. The menu path returns the
            ' new menu instance.
            If menu Is Nothing Then
                tool = Me.ToolbarManager.Tools(hotKey)
                tool.SharedPropsInternal.Shortcut = tool.SharedPropsInternal.Shortcut Or shortcut
                tool.SharedPropsInternal.Caption = displayName
                tool.SharedProps.AppearancesSmall.PressedAppearance.BackColor = Color.FromArgb(254, 242, 202)
                tool.SharedProps.AppearancesSmall.PressedAppearance.BackColor2 = Color.FromArgb(255, 217, 89)
                tool.SharedProps.AppearancesSmall.PressedAppearance.BackGradientStyle = GradientStyle.Vertical


            Else
                ' Assigning the result to a StateButtonTool variable assumes the key was
                ' registered as a state button; a plain ButtonTool under the same key would fail
                ' the conversion.
                tool = menu.Tools.AddTool(hotKey)
                tool.SharedPropsInternal.Shortcut = tool.SharedPropsInternal.Shortcut Or shortcut
                tool.InstanceProps.IsFirstInGroup = firstInGroup
                tool.SharedProps.Caption = displayName
                tool2 = tool
            End If

            Return tool2

        End Function

        ''' <summary>
        ''' Creates or reuses the state button, then sets the image on the shared tool, so menu and
        ''' toolbar instances all show it.
        ''' </summary>
        Public Function AddStateButtonTool(ByVal menu As PopupMenuTool, _
                                   ByVal key As Object, _
                                   ByVal displayName As String, _
                                   ByVal shortcut As Shortcut, _
                                   ByVal firstInGroup As Boolean, _
                                   ByVal image As Object) As ButtonTool

            Dim button As StateButtonTool = AddStateButtonTool(menu, key, displayName, shortcut, firstInGroup)
            Me.SetImageOnTool(Me.ToolbarManager.Tools.Item(GetKeyValue(key)), image)
            Return button

        End Function

        ''' <summary>
        ''' With addToToolBar True, a toolbar instance is added and returned in place of the menu
        ''' instance; otherwise the menu instance, or Nothing when menu is Nothing, is returned. The
        ''' tooltip is always set on the shared tool.
        ''' </summary>
        Public Function AddStateButtonTool(ByVal menu As PopupMenuTool, _
                                  ByVal key As Object, _
                                  ByVal displayName As String, _
                                  ByVal shortcut As Shortcut, _
                                  ByVal firstInGroup As Boolean, _
                                  ByVal image As Object, _
                                  ByVal addToToolBar As Boolean) As ButtonTool

            Dim tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = AddStateButtonTool(menu, key, displayName, shortcut, firstInGroup, image)
            If addToToolBar Then
                tool = DirectCast(Me.Toolbar.Tools.AddTool(GetKeyValue(key)), StateButtonTool)
            End If
            Me.ToolbarManager.Tools.Item(GetKeyValue(key)).SharedProps.ToolTipText = displayName

            Return tool

        End Function

        ''' <summary>
        ''' Turns an enum member into "TypeName&amp;Member", for example SeriesOperation.Hide into
        ''' "SeriesOperation&amp;Hide". Other values give their ToString text unchanged. The click
        ''' and initialisation code relies on the type-name prefix and the '&amp;' separator. value
        ''' must not be Nothing, since GetType is called on it.
        ''' </summary>
        Public Function GetKeyValue(ByVal value As Object) As String

            If value.GetType().IsEnum() Then
                Return String.Format("{0}&{1}", value.GetType.Name, value.ToString)
            Else
                Return value.ToString()
            End If
        End Function

        ''' <summary>
        ''' DisplayName and BaseDisplayName changes are handled here by patching captions. Every
        ''' other property change is passed on to subscribers of MenuItemStatusChanged with the
        ''' original sender.
        ''' </summary>
        Private Sub TrendLogManager_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)

            Select Case e.PropertyName
                Case "DisplayName", "BaseDisplayName"
                    UpdateName(e)
                Case Else
                    RaiseEvent MenuItemStatusChanged(sender, e)
            End Select

        End Sub

        ''' <summary>
        ''' Searches every instance of every ButtonTool, StateButtonTool included, for a caption
        ''' holding the old name in single quotes. A match is renamed only when its Tag is the very
        ''' object that raised the change. For example, caption "Hide 'Temp1'" with new name "Flow"
        ''' becomes "Hide '{0}'" and then "Hide 'Flow'".
        ''' </summary>
        Private Sub UpdateName(ByVal e As PropertyChangedArgs)
            Dim oldName As String = CStr(e.OldPropertyValue)
            Dim newName As String = CStr(e.NewPropertyValue)

            Dim key As String = String.Format("'{0}'", oldName)
            For Each Tool As ToolBase In Me.ToolbarManager.Tools
                If TypeOf Tool Is ButtonTool Then
                    For Each innerTool As ButtonTool In Tool.SharedProps.ToolInstances
                        If innerTool.InstanceProps.Caption.Contains(key) Then
                            ' The reference check on Tag stops two series or axes that share a
                            ' display name from both being renamed when only one changed.
                            If Not innerTool.InstanceProps.Tag Is Nothing AndAlso innerTool.InstanceProps.Tag Is e.Owner Then
                                innerTool.InstanceProps.Caption = String.Format(innerTool.InstanceProps.Caption.Replace(key, "'{0}'"), newName)
                            End If
                        End If
                    Next
                End If
            Next

        End Sub

        ''' <summary>
        ''' Walks a tools collection recursively, descending into popups and refreshing each button
        ''' whose key starts with one of the three operation enum names. Axis and series items are
        ''' checked against TrendLogManager.SelectedItem; a selection of the other kind reaches them
        ''' as Nothing. Buttons with any other key are left alone.
        ''' </summary>
        Friend Sub InitializeToolBar(ByVal items As ToolsCollection)

            For Each item As ToolBase In items
                Select Case True
                    Case TypeOf item Is PopupMenuTool
                        InitializeToolBar(DirectCast(item, PopupMenuTool).Tools)
                    Case TypeOf item Is ButtonTool
                        Select Case True
                            Case item.Key.StartsWith(GetType(AxisOperation).Name)
                                InitializeAxisMenuItem(item, TryCast(Me.TrendLogManager.SelectedItem, AxisInfo))
                            Case item.Key.StartsWith(GetType(SeriesOperation).Name)
                                InitializeSeriesMenuItem(item, TryCast(Me.TrendLogManager.SelectedItem, Series))
                            Case item.Key.StartsWith(GetType(BackgroundOperation).Name)
                                InitializeMainMenuItem(item)
                        End Select
                End Select
            Next

        End Sub

        ''' <summary>
        ''' The operation name is everything after the first '&amp;'. "AxisOperation&amp;ZoomIn"
        ''' gives "ZoomIn". A key with a third part, such as
        ''' "AxisOperation&amp;ChangeColor&amp;Red", gives "ChangeColor&amp;Red" and matches no
        ''' case.
        ''' </summary>
        Public Sub InitializeAxisMenuItem(ByVal item As ButtonTool, ByVal value As AxisInfo)

            Dim index As Integer = item.Key.IndexOf("&"c)
            Dim tKey As String = item.Key.Substring(index + 1)


            ' ChangeValueRange is only enabled while automatic ranging is off, because the manager
            ' sets the range itself while it is on.
            Select Case tKey

                Case AxisOperation.ChangeValueRange.ToString()
                    item.SharedProps.Enabled = Not Me.TrendLogManager.AutoRange

            End Select

            Select Case tKey

                ' Each check tests value for Nothing first, so with no axis these items are
                ' disabled. Thinning stops at thickness 1: an axis at thickness 2 enables it, one
                ' at 1 disables it.
                Case AxisOperation.ReduceThickness.ToString()
                    item.SharedProps.Enabled = value IsNot Nothing AndAlso value.Thickness > 1
                Case AxisOperation.ZoomIn.ToString(), AxisOperation.ZoomOut.ToString()
                    item.SharedProps.Enabled = Not Me.TrendLogManager.AutoRange AndAlso value IsNot Nothing AndAlso value.IsVertical
                Case AxisOperation.Align.ToString()
                    ' Align needs a visible scroll bar on the axis and needs the owning chart's
                    ' automatic alignment to be off.
                    item.SharedProps.Enabled = value IsNot Nothing AndAlso value.ScrollBar IsNot Nothing AndAlso value.ScrollBar.Visible AndAlso Not value.Owner.AutoAlignAxis
            End Select

        End Sub

        ''' <summary>
        ''' Unlike the axis and main-menu versions, this takes the second '&amp;'-separated part, so
        ''' "SeriesOperation&amp;Hide&amp;Temp1" gives "Hide". The key must contain at least one
        ''' '&amp;'.
        ''' </summary>
        Public Sub InitializeSeriesMenuItem(ByVal item As ButtonTool, value As Series)
            Dim menuStrings() As String = item.Key.Split("&"c)

            Dim tKey As String = menuStrings(1)


            Select Case tKey
                Case SeriesOperation.ChangePointPattern.ToString()
                    item.SharedProps.Enabled = Me.TrendLogManager.DrawSeriesPoint
                ' With no series, the enabled state is left as it was rather than being reset.
                Case SeriesOperation.ReduceThickness.ToString()
                    If value IsNot Nothing Then
                        item.SharedProps.Enabled = value.Thickness > 1
                    End If
                ' Enabled as soon as any one series is thicker than 1, since the all-series reduce
                ' can still thin that one. With no series it is disabled.
                Case SeriesOperation.ReduceThicknessForAllSeries.ToString()
                    Dim enabled As Boolean = False
                    For Each series1 As Series In Me.TrendLogManager.Series
                        If series1.Thickness > 1 Then
                            enabled = True
                            Exit For
                        End If
                    Next
                    item.SharedProps.Enabled = enabled
                ' Only state-button instances are synced, and only when a series is given. Checked
                ' mirrors the series' Visible value.
                Case SeriesOperation.Hide.ToString()

                    Dim stateButton As StateButtonTool = TryCast(item, Infragistics.Win.UltraWinToolbars.StateButtonTool)
                    If stateButton IsNot Nothing AndAlso value IsNot Nothing Then
                        stateButton.Checked = value.Visible
                    End If


            End Select
        End Sub

        ''' <summary>
        ''' The operation name is everything after the first '&amp;', as in InitializeAxisMenuItem.
        ''' </summary>
        Private Sub InitializeMainMenuItem(ByVal item As ButtonTool)
            Dim index As Integer = item.Key.IndexOf("&"c)
            Dim tKey As String = item.Key.Substring(index + 1)


            Select Case tKey

                ' Back and initial-view both depend on there being a previous view in the
                ' manager's view history; forward depends on a next view.
                Case BackgroundOperation.PreviousView.ToString(), BackgroundOperation.InitialView.ToString()
                    item.SharedPropsInternal.Enabled = Me.TrendLogManager.PreviousViewExists()
                Case BackgroundOperation.NextView.ToString()
                    item.SharedPropsInternal.Enabled = Me.TrendLogManager.NextViewExists()
                Case BackgroundOperation.Pause.ToString()
                    ' The CType calls in the cases below assume these keys were registered as
                    ' state buttons; a plain ButtonTool would fail the conversion.
                    Dim tool As StateButtonTool = CType(item, StateButtonTool)
                    tool.Checked = Me.TrendLogManager.Pause
                Case BackgroundOperation.AutoRange.ToString()
                    Dim tool As StateButtonTool = CType(item, StateButtonTool)
                    tool.Checked = Me.TrendLogManager.AutoRange
                Case BackgroundOperation.ShowLegend.ToString()
                    Dim tool As StateButtonTool = CType(item, StateButtonTool)
                    tool.Checked = Me.TrendLogManager.LegendOn
                Case BackgroundOperation.ShowSeriesPoint.ToString()
                    Dim tool As StateButtonTool = CType(item, StateButtonTool)
                    tool.Checked = Me.TrendLogManager.DrawSeriesPoint
                Case BackgroundOperation.ShowScrollbarOnlyWhenMouseEnter.ToString()
                    Dim tool As StateButtonTool = CType(item, StateButtonTool)
                    tool.Checked = Me.TrendLogManager.DynamicScrollBarDrawing
                ' The toggles for multiple horizontal or vertical axes are hidden unless that
                ' direction has at least two axes. Their checked state is still synced while
                ' hidden.
                Case BackgroundOperation.ShowMultipleHorizontalAxes.ToString()
                    item.SharedProps.Visible = Me.TrendLogManager.HorizontalAxis.Count > 1
                    Dim tool As StateButtonTool = CType(item, StateButtonTool)
                    tool.Checked = Me.TrendLogManager.MultipleHorizontalAxisPaint
                Case BackgroundOperation.ShowMultipleVerticalAxes.ToString()
                    item.SharedProps.Visible = Me.TrendLogManager.VerticalAxis.Count > 1
                    Dim tool As StateButtonTool = CType(item, StateButtonTool)
                    tool.Checked = Me.TrendLogManager.MultipleVerticalAxisPaint
                Case BackgroundOperation.ZoomInVertical.ToString(), BackgroundOperation.ZoomOutVertical.ToString()
                    item.SharedPropsInternal.Enabled = Not Me.TrendLogManager.AutoRange
                ' Automatic axis alignment can only be toggled while multiple vertical axes are
                ' painted, but its checked state is always synced.
                Case BackgroundOperation.AutoAlignAxis.ToString()
                    Dim tool As StateButtonTool = CType(item, StateButtonTool)
                    tool.Checked = Me.TrendLogManager.AutoAlignAxis
                    tool.SharedProps.Enabled = Me.TrendLogManager.MultipleVerticalAxisPaint
            End Select


        End Sub


        ''' <summary>
        ''' Same prefix dispatch as InitializeToolBar, but the axis or series to check against is
        ''' given by the caller instead of read from SelectedItem. A defaultItem of the wrong type
        ''' reaches the item method as Nothing.
        ''' </summary>
        Public Sub InitializeItem(ByVal item As ButtonTool, ByVal defaultItem As Object)
            Select Case True
                Case item.Key.StartsWith(GetType(BackgroundOperation).Name)
                    InitializeMainMenuItem(item)
                Case item.Key.StartsWith(GetType(SeriesOperation).Name)
                    InitializeSeriesMenuItem(item, TryCast(defaultItem, Series))
                Case item.Key.StartsWith(GetType(AxisOperation).Name)
                    InitializeAxisMenuItem(item, TryCast(defaultItem, AxisInfo))
            End Select
        End Sub

        ''' <summary>
        ''' Dispatches a clicked tool by the enum type name at the start of its key. Keys with any
        ''' other prefix, including popups such as the "&amp;SpecialList" menus, do nothing here.
        ''' </summary>
        Public Sub ToolClick(ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)

            Select Case True

                Case e.Tool.Key.StartsWith(GetType(BackgroundOperation).Name)
                    MainMenuClick(e)
                Case e.Tool.Key.StartsWith(GetType(SeriesOperation).Name)
                    SeriesMenuClick(e)

                Case e.Tool.Key.StartsWith(GetType(AxisOperation).Name)
                    AxisMenuClick(e)


            End Select

        End Sub

        ''' <summary>
        ''' The text after the first '&amp;' names the BackgroundOperation. Toggle operations flip
        ''' the matching manager property, and the other operations call the manager method of the
        ''' same purpose.
        ''' </summary>
        Private Sub MainMenuClick(ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
            Dim index As Integer = e.Tool.Key.IndexOf("&"c)
            Dim tKey As String = e.Tool.Key.Substring(index + 1)
            Select Case tKey
                Case BackgroundOperation.ExportData.ToString()
                    Me.TrendLogManager.ExportData()
                Case BackgroundOperation.ExportConfig.ToString()
                    Me.TrendLogManager.ExportConfig()
                Case BackgroundOperation.ImportConfig.ToString()
                    Me.TrendLogManager.ImportConfig()
                Case BackgroundOperation.PreviousView.ToString()
                    Me.TrendLogManager.PreviousView()
                Case BackgroundOperation.NextView.ToString()
                    Me.TrendLogManager.NextView()
                Case BackgroundOperation.InitialView.ToString()
                    Me.TrendLogManager.InitialView()
                Case BackgroundOperation.ChangeColorToWhite.ToString()
                    Me.TrendLogManager.ChangeBackColor(Color.White)
                Case BackgroundOperation.ChangeColorToBlack.ToString()
                    Me.TrendLogManager.ChangeBackColor(Color.Black)
                Case BackgroundOperation.ChangeColor.ToString()
                    Me.TrendLogManager.ChangeBackColor()
                Case BackgroundOperation.ChangeMouseColor.ToString()
                    Me.TrendLogManager.ChangeMouseMoveRectangleColor()
                Case BackgroundOperation.ChangeLineColor.ToString()
                    Me.TrendLogManager.ChangeBackLineColor()
                Case BackgroundOperation.ChangeInvalidPointDisplayMode.ToString()
                    Me.TrendLogManager.ChangeInvalidPointMode()
                Case BackgroundOperation.ChangeMaximumCount.ToString()
                    Me.TrendLogManager.ChangeMaximumCount()
                Case BackgroundOperation.Pause.ToString()
                    ' Each toggle reads the current manager value and writes its negation; the
                    ' checked state is refreshed the next time the menu is initialised.
                    Me.TrendLogManager.Pause = Not Me.TrendLogManager.Pause()
                Case BackgroundOperation.AutoAlignAxis.ToString()
                    Me.TrendLogManager.AutoAlignAxis = Not Me.TrendLogManager.AutoAlignAxis

                Case BackgroundOperation.AutoRange.ToString()
                    Me.TrendLogManager.AutoRange = Not Me.TrendLogManager.AutoRange()

                Case BackgroundOperation.ShowLegend.ToString()
                    Me.TrendLogManager.LegendOn = Not Me.TrendLogManager.LegendOn()
                Case BackgroundOperation.ShowSeriesPoint.ToString()
                    Me.TrendLogManager.DrawSeriesPoint = Not Me.TrendLogManager.DrawSeriesPoint()
                Case BackgroundOperation.ShowScrollbarOnlyWhenMouseEnter.ToString()
                    Me.TrendLogManager.DynamicScrollBarDrawing = Not Me.TrendLogManager.DynamicScrollBarDrawing()
                Case BackgroundOperation.ShowMultipleHorizontalAxes.ToString()
                    Me.TrendLogManager.MultipleHorizontalAxisPaint = Not Me.TrendLogManager.MultipleHorizontalAxisPaint()
                Case BackgroundOperation.ShowMultipleVerticalAxes.ToString()
                    Me.TrendLogManager.MultipleVerticalAxisPaint = Not Me.TrendLogManager.MultipleVerticalAxisPaint
                Case BackgroundOperation.ClearData.ToString()
                    Me.TrendLogManager.ClearData()
                Case BackgroundOperation.ReloadData.ToString()
                    Me.TrendLogManager.ReloadData()
                Case BackgroundOperation.ZoomInVertical.ToString()
                    Me.TrendLogManager.ZoomInAllVerticalAxis()
                Case BackgroundOperation.ZoomOutVertical.ToString()
                    Me.TrendLogManager.ZoomOutAllVerticalAxis()
                Case BackgroundOperation.ZoomInHorizontal.ToString()
                    Me.TrendLogManager.ZoomInAllHorizontalAxis()
                Case BackgroundOperation.ZoomOutHorizontal.ToString()
                    Me.TrendLogManager.ZoomOutAllHorizontalAxis()
            End Select
        End Sub

        ''' <summary>
        ''' The target series comes from the clicked instance's Tag when set, as for the per-series
        ''' entries built by CreateSeriesSpecailStateItemMenu, and otherwise from the current
        ''' selection.
        ''' </summary>
        Private Sub SeriesMenuClick(ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)

            Dim series As Series = Nothing
            Dim pointPattern As String = String.Empty

            If Not e.Tool.InstanceProps Is Nothing Then
                series = TryCast(e.Tool.InstanceProps.Tag, Series)
            End If

            If series Is Nothing Then
                series = TryCast(Me.TrendLogManager.SelectedItem, Series)
            End If

            ' A third key part is passed on as a style, pattern or weight argument. For example,
            ' "SeriesOperation&ChangeLineStyle&Dash" calls ChangeSeriesLineStyle(series, "Dash");
            ' a two-part key passes an empty string.
            Dim keys() As String = e.Tool.Key.Split("&"c)
            If keys.Length > 2 Then
                pointPattern = keys(2)
            End If

            Select Case keys(1)
                Case SeriesOperation.ChangeName.ToString()
                    Me.TrendLogManager.ChangeSeriesName(series)
                Case SeriesOperation.ChangeColor.ToString()
                    Me.TrendLogManager.ChangeSeriesColor(series, pointPattern)
                Case SeriesOperation.ChangePointColor.ToString()
                    Me.TrendLogManager.ChangeSeriesPointColor(series, pointPattern)
                Case SeriesOperation.ChangePointPattern.ToString()
                    Me.TrendLogManager.ChangeSeriesPointPattern(series, pointPattern)
                Case SeriesOperation.ChangeLinePattern.ToString()
                    Me.TrendLogManager.ChangeSeriesLinePattern(series, pointPattern)
                Case SeriesOperation.ChangeLineStyle.ToString()
                    Me.TrendLogManager.ChangeSeriesLineStyle(series, pointPattern)
                Case SeriesOperation.ChangeAllSeriesToLineStyle.ToString()
                    Me.TrendLogManager.ChangeAllSeriesToLineStyle(pointPattern)
                Case SeriesOperation.ChangeMaximumCount.ToString()
                    Me.TrendLogManager.ChangeSeriesMaximumCount(series)

                Case SeriesOperation.ChangeAllSeriesToLineWeight.ToString()
                    Me.TrendLogManager.ChangeAllSeriesToThickness(pointPattern)
                Case SeriesOperation.ChangeLineWeight.ToString()
                    Me.TrendLogManager.ChangeSeriesThickness(series, pointPattern)
                Case SeriesOperation.IncreaseThickness.ToString()
                    ' Adding or removing 1 and casting back to SeriesLineWeight relies on the enum
                    ' values matching thickness numbers. A series at thickness 2 goes to 3 here,
                    ' or to 1 when reducing.
                    Me.TrendLogManager.ChangeSeriesThickness(CType(series.Thickness + 1, SeriesLineWeight), series)
                Case SeriesOperation.IncreaseThicknessForAllSeries.ToString()
                    Me.TrendLogManager.ChangeAllSeriesThickness(1)
                Case SeriesOperation.ReduceThickness.ToString()
                    Me.TrendLogManager.ChangeSeriesThickness(CType(series.Thickness - 1, SeriesLineWeight), series)
                Case SeriesOperation.ReduceThicknessForAllSeries.ToString()
                    Me.TrendLogManager.ChangeAllSeriesThickness(-1)
                Case SeriesOperation.Clear.ToString()
                    Me.TrendLogManager.ClearSeriesData(series)
                Case SeriesOperation.Hide.ToString()
                    Me.TrendLogManager.ChangeSeriesVisibility(series)
            End Select
        End Sub

        ''' <summary>
        ''' The axis comes first from the clicked instance's Tag, as set by
        ''' CreateAxisToolbarSpecailItemMenu, and otherwise from the current selection. The third
        ''' key part, if any, is passed on as with series.
        ''' </summary>
        Private Sub AxisMenuClick(ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)

            Dim axis As AxisInfo = Nothing
            Dim pointPattern As String = String.Empty

            If Not e.Tool.InstanceProps Is Nothing Then
                axis = TryCast(e.Tool.InstanceProps.Tag, AxisInfo)
            End If

            If axis Is Nothing Then
                axis = TryCast(Me.TrendLogManager.SelectedItem, AxisInfo)
            End If

            Dim keys() As String = e.Tool.Key.Split("&"c)
            If keys.Length > 2 Then
                pointPattern = keys(2)
            End If

            Select Case keys(1)
                Case AxisOperation.ChangeName.ToString()
                    Me.TrendLogManager.ChangeAxisName(axis)
                Case AxisOperation.ChangeColor.ToString()
                    Me.TrendLogManager.ChangeAxisColor(axis, pointPattern)
                Case AxisOperation.ChangeValueRange.ToString()
                    Me.TrendLogManager.ChangeAxisValueRange(axis)

                Case AxisOperation.ChangeAllAxisToLineWeight.ToString()
                    Me.TrendLogManager.ChangeAllAxisToThickness(pointPattern)
                Case AxisOperation.IncreaseThickness.ToString()
                    Me.TrendLogManager.ChangeAxisThickness(1, axis)
                Case AxisOperation.ReduceThickness.ToString()
                    Me.TrendLogManager.ChangeAxisThickness(-1, axis)

                ' Zoom acts through ExecuteSingleAxisAction with two operation names in swapped
                ' order, and uses neither the resolved axis nor the third key part.
                Case AxisOperation.ZoomIn.ToString()
                    Me.TrendLogManager.ExecuteSingleAxisAction("ZoomIn", "ZoomOut")
                Case AxisOperation.ZoomOut.ToString()
                    Me.TrendLogManager.ExecuteSingleAxisAction("ZoomOut", "ZoomIn")
                Case AxisOperation.Align.ToString()
                    Me.TrendLogManager.AlignAxisByValue(axis)


            End Select
        End Sub

        ''' <summary>
        ''' Picks the context popup from the current selection. Nothing gives the main menu, an
        ''' AxisInfo gives the axis menu, and any other object gives the series menu. The popup is
        ''' refreshed before being returned, and must already be registered under its constant key.
        ''' </summary>
        Public Function GetPopupMenu() As PopupMenuTool

            If TrendLogManager.SelectedItem Is Nothing Then
                Dim menu As PopupMenuTool = Me.ToolbarManager.Tools.Item(MainMenu)
                InitializeMainMenu(menu)
                Return menu
            Else
                If TypeOf (TrendLogManager.SelectedItem) Is AxisInfo Then

                    Dim menu As PopupMenuTool = Me.ToolbarManager.Tools.Item(AxisMenu)
                    InitializeAxisMenu(menu)
                    Return menu
                Else
                    Dim menu As PopupMenuTool = Me.ToolbarManager.Tools.Item(SeriesMenu)
                    InitializeSeriesMenu(menu)
                    Return menu
                End If
            End If
        End Function

        ''' <summary>
        ''' Refreshes every leaf of the popup tree. The DirectCast requires every non-popup tool in
        ''' these menus to be a ButtonTool or StateButtonTool.
        ''' </summary>
        Private Sub InitializeMainMenu(ByVal menu As PopupMenuTool)
            For Each tool As ToolBase In menu.Tools
                If TypeOf tool Is PopupMenuTool Then
                    InitializeMainMenu(DirectCast(tool, PopupMenuTool))
                Else
                    InitializeItem(DirectCast(tool, ButtonTool), Me.TrendLogManager.SelectedItem)
                End If
            Next
        End Sub


        ''' <summary>
        ''' A selection that is not a Series leaves the series menu without a refresh.
        ''' </summary>
        Private Sub InitializeSeriesMenu(ByVal menu As PopupMenuTool)
            Dim series As Series = TryCast(TrendLogManager.SelectedItem, Series)

            If series IsNot Nothing Then
                InitializeSeriesMenu(menu, series)
            End If
        End Sub

        ''' <summary>
        ''' Refreshes each item for the given series. Then, if the popup's shared Tag names a
        ''' supported enum type, it checks the state button whose key ends with "&amp;" plus the
        ''' series' current value of that kind. For example, Tag "SeriesLineStyle" and a series
        ''' whose LineStyle is Dash check the button ending in "&amp;Dash". An unrecognised Tag
        ''' stops there.
        ''' </summary>
        Public Sub InitializeSeriesMenu(ByVal menu As PopupMenuTool, ByVal value As Series)

            For Each tool As ToolBase In menu.Tools
                If TypeOf tool Is PopupMenuTool Then
                    InitializeSeriesMenu(DirectCast(tool, PopupMenuTool), value)
                Else
                    InitializeItem(DirectCast(tool, ButtonTool), value)
                End If
            Next

            ' A Tag left empty marks a plain popup with no value list to mark.
            If Not String.IsNullOrEmpty(CStr(menu.SharedProps.Tag)) Then
                Dim metdataTag As String = menu.SharedProps.Tag.ToString()
                Dim keyToFind As String = String.Empty
                Select Case True
                    Case GetType(SeriesLinePattern).Name.Equals(metdataTag)
                        keyToFind = String.Format("&{0}", value.LinePattern.ToString())
                    Case GetType(SeriesPointPattern).Name.Equals(metdataTag)
                        keyToFind = String.Format("&{0}", value.PointPattern.ToString())
                    Case GetType(SeriesLineStyle).Name.Equals(metdataTag)
                        keyToFind = String.Format("&{0}", value.LineStyle.ToString())
                    Case GetType(SeriesLineWeight).Name.Equals(metdataTag)
                        ' Thickness 11 and above maps to MorePoint, for example 14 gives MorePoint.
                        ' Lower thicknesses are cast straight to the enum, so the enum's numeric
                        ' values must line up with thickness numbers.
                        Dim thickeness As SeriesLineWeight = CInt(IIf(value.Thickness >= SeriesLineWeight.MorePoint, SeriesLineWeight.MorePoint, value.Thickness))
                        keyToFind = String.Format("&{0}", thickeness.ToString())
                    Case GetType(LiveColorSet).Name.Equals(metdataTag)
                        ' Color.Name is the member name only for named colours. Any name that is
                        ' not a LiveColorSet member selects the Customize button instead.
                        keyToFind = value.Color.Name
                        If Not Manager.IsEnumMemberName(Of LiveColorSet)(keyToFind) Then
                            keyToFind = String.Format("&{0}", LiveColorSet.Customize.ToString())
                        Else
                            keyToFind = String.Format("&{0}", keyToFind)

                        End If
                    Case Else
                        Exit Sub
                End Select
                ' Only the first matching state button is set to checked; this loop does not clear
                ' other buttons.
                For Each tool As ToolBase In menu.Tools
                    Dim stateTool As StateButtonTool = TryCast(tool, StateButtonTool)
                    If stateTool IsNot Nothing AndAlso stateTool.Key.EndsWith(keyToFind) Then

                        stateTool.Checked = True
                        Exit For
                    End If
                Next
            End If
        End Sub



        ''' <summary>
        ''' Axis counterpart of InitializeSeriesMenu. Only a LiveColorSet Tag is recognised. It
        ''' checks the button for the axis colour when that colour's name is a LiveColorSet member,
        ''' and the Customize button otherwise.
        ''' </summary>
        Public Sub InitializeAxisMenu(ByVal menu As PopupMenuTool, ByVal value As AxisInfo)

            For Each tool As ToolBase In menu.Tools
                If TypeOf tool Is PopupMenuTool Then
                    InitializeAxisMenu(DirectCast(tool, PopupMenuTool), value)
                Else
                    InitializeItem(DirectCast(tool, ButtonTool), value)
                End If
            Next


            If Not String.IsNullOrEmpty(CStr(menu.SharedProps.Tag)) Then

                Dim metdataTag As String = menu.SharedProps.Tag.ToString()
                Dim keyToFind As String = String.Empty
                Select Case True
                    Case GetType(LiveColorSet).Name.Equals(metdataTag)
                        keyToFind = value.Color.Name
                        If Not Manager.IsEnumMemberName(Of LiveColorSet)(keyToFind) Then
                            keyToFind = String.Format("&{0}", LiveColorSet.Customize.ToString())
                        Else
                            keyToFind = String.Format("&{0}", keyToFind)

                        End If
                    Case Else
                        Exit Sub
                End Select
                For Each tool As ToolBase In menu.Tools
                    Dim stateTool As StateButtonTool = TryCast(tool, StateButtonTool)
                    If stateTool IsNot Nothing AndAlso stateTool.Key.EndsWith(keyToFind) Then
                        stateTool.Checked = True
                        Exit For
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' A selection that is not an AxisInfo leaves the axis menu without a refresh.
        ''' </summary>
        Private Sub InitializeAxisMenu(ByVal menu As PopupMenuTool)
            Dim value As AxisInfo = TryCast(TrendLogManager.SelectedItem, AxisInfo)

            If value IsNot Nothing Then
                InitializeAxisMenu(menu, value)
            End If

        End Sub

        ' Dispose(Boolean) should act differently depending upon whether or not it is called explicitly (from the default Dispose() implementation) or non-deterministically by the Garbage Collector dispatching the object's finalizer.
        ' Whether the method is called deterministically or not, it can do the following:
        '   - Initiate cleanup.
        '   - Release references.
        ' Only the deterministic calls can do the following (which can also be considered deterministic releases):
        '   - Release unmanaged resources.
        '   - Release managed resources.
        ' Therefore, when the method is called by the Garbage Collector, there is a risk that it may attempt to release references to other managed resources that are subject to Garbage Collection themselves. This may result in an access violation exception, an undefined or desynchronized state, or, in the best-case scenario, an unhandled exception.
        ' As a result, when the method is called from the Finalizer, two conditions should continue to hold:
        '   1. The cleanup phase should not assume that all system resources are still valid. In particular, this means that the cleanup should not attempt to free references to objects that are still subject to Garbage Collection.
        '   2. The cleanup could trigger calls to methods on other managed objects (for example, flushing a data buffer in memory to disk). Because those managed objects are also subject to Garbage Collection, no methods other than Finalize() should be called on them from a Finalizer.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Once Disposed is True, later calls do nothing, so the settings are saved and the
            ' handler removed at most once. A call with disposing False only sets the flag.
            If Not Disposed Then
                If disposing Then
                    ' Code to dispose the managed resources of the class
                    SaveConfig()
                    RemoveHandler TrendLogManager.MenuItemStatusChanged, AddressOf TrendLogManager_PropertyChanged
                End If
            End If
            Disposed = True
        End Sub
        ''' <summary>
        ''' Dispose(True) performs the saving and unsubscribing; SuppressFinalize then keeps the
        ''' runtime from finalizing the instance.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this method.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " Config "

        ''' <summary>
        ''' A missing file returns at once and keeps the manager's current settings. Any exception
        ''' from reading or applying the file is logged with the file name and not rethrown, so
        ''' construction still completes.
        ''' </summary>
        Private Sub LoadConfig(ByVal fileName As String)

            If Not File.Exists(fileName) Then Return

            Try

                Dim config As New TrendLogConfig(fileName, TrendLogManager)

                config.LoadTo(TrendLogManager)

            Catch ex As Exception
                Logger.Error(String.Format("An error occured while loading the config from the file '{0}.", fileName), ex)
            End Try

        End Sub

        ''' <summary>
        ''' Writes the manager's settings, together with its GroupName, to the same path LoadConfig
        ''' reads. Any exception is caught and discarded, so Dispose still goes on to remove the
        ''' event handler.
        ''' </summary>
        Private Sub SaveConfig()

            Try
                Dim config As New TrendLogConfig(TrendLogManager)
                config.SaveXml(GetConfigFile(), TrendLogManager.GroupName)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Always the fixed name TrendLogMonitorConfig.xml inside ProgramDataFolder, so the
        ''' constructor must set that folder before the first call.
        ''' </summary>
        Protected Friend Function GetConfigFile() As String
            Return Path.Combine(TrendLogManager.ProgramDataFolder, "TrendLogMonitorConfig.xml")
        End Function

#End Region

    End Class
End Namespace
