' Builds the toolbar manager's tools from attributes found by reflection. CreateTools scans the
' executing assembly for public enums under this class's own namespace and orders their type-level
' ToolAttribute by NumericValue. It then clears every existing tool. For each enum it makes a
' popup menu, fills it with one tool per member, and hangs that menu under any parent menus
' already built. Members can also go on the toolbar or main menu bar chosen by SetToolButtonBar.
' The constructor must set the namespace before CreateTools runs, because the namespace limits the
' scan.
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Infragistics.Win.UltraWinToolbars
Imports NLog

Namespace UI.Enums
    Public Class ToolsConstructor

        Private m_ToolbarsManager As UltraToolbarsManager
        Private m_Application As SchedulerApplication
        ''' <summary>
        ''' Prefix that IsToolType matches against. It comes from the runtime type, so a subclass in
        ''' another namespace scans that namespace instead.
        ''' </summary>
        Private m_NameSpace As String
        Private _Logger As Logger
        Property [NameSpace] As String
            Get
                Return m_NameSpace
            End Get
            Protected Set(ByVal value As String)
                m_NameSpace = value
            End Set
        End Property
        Property Application As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(ByVal value As SchedulerApplication)
                m_Application = value
            End Set
        End Property
        Property ToolbarsManager As UltraToolbarsManager
            Get
                Return m_ToolbarsManager
            End Get
            Protected Set(ByVal value As UltraToolbarsManager)
                m_ToolbarsManager = value
            End Set
        End Property
        Protected Property Logger As Logger
            Set(value As Logger)
                _Logger = value
            End Set
            Get
                Return _Logger
            End Get
        End Property

        ''' <summary>
        ''' SetNameSpace runs here so that IsToolType has a prefix to match when CreateTools is
        ''' called later.
        ''' </summary>
        Public Sub New(owner As SchedulerApplication, manager As UltraToolbarsManager)
            Logger = NLog.LogManager.GetLogger(Braretix.Scheduler.Utils.LoggerNameProvider.Model)
            Application = owner
            ToolbarsManager = manager
            SetNameSpace()
        End Sub

        ''' <summary>
        ''' Drops the last segment of the runtime type name. For example,
        ''' "Braretix.Scheduler.UI.Enums.ToolsConstructor" becomes "Braretix.Scheduler.UI.Enums".
        ''' The Nothing element joins as an empty string, which leaves a trailing dot, and Trim
        ''' removes it.
        ''' </summary>
        Private Sub SetNameSpace()

            Dim l_NameSpace As String() = Me.GetType.FullName.Split("."c)
            l_NameSpace(l_NameSpace.Length - 1) = Nothing
            Me.NameSpace = String.Join(".", l_NameSpace).Trim(CChar("."))
        End Sub

        Public Sub CreateTools()

            ' The list is ordered by NumericValue, so an enum with a lower number has its menu
            ' built before enums that name it as a parent.
            Dim l_ToolsAttributeList As SortedList(Of Integer, ToolAttribute) = GetSortedListEnumAttributes()
            SetToolButtonBar()
            Me.ToolbarsManager.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
            ' Everything registered earlier is dropped, so the Exists checks below only see tools
            ' created in this pass.
            Me.ToolbarsManager.Tools.Clear()
            For Each l_Attribute As ToolAttribute In l_ToolsAttributeList.Values

                ' A failure on one enum type is logged and the loop moves on. For example, two
                ' members with the same NumericValue make SortedList.Add throw, which leaves that
                ' type menu empty or partly built and the other menus intact.
                Try
                    CreateToolWithAttribute(l_Attribute, Application.Toolbar, Application.MainMenu)
                Catch ex As Exception
                    Logger.Error("An error occurred while creating enum members:", ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Returns the first toolbar flagged as the main menu bar, or Nothing if there is none.
        ''' </summary>
        Private Function GetMainMenuBar() As UltraToolbar


            For Each l_ToolBar As UltraToolbar In Me.ToolbarsManager.Toolbars
                If l_ToolBar.IsMainMenuBar Then
                    Return l_ToolBar
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Each toolbar that is not the main menu bar is assigned in turn, so with several plain
        ''' toolbars Application.Toolbar ends up as the last one in the collection. With none, it
        ''' keeps its earlier value.
        ''' </summary>
        Private Sub SetToolButtonBar()

            For Each l_ToolBar As UltraToolbar In Me.ToolbarsManager.Toolbars
                If l_ToolBar.IsMainMenuBar Then
                    Application.MainMenu = l_ToolBar
                Else
                    Application.Toolbar = l_ToolBar
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds the argument array for Activator.CreateInstance, so the tool class in TypeValue
        ''' needs a constructor taking (key, attribute), or (key, stateSetKey, attribute) when a
        ''' state set key is given. For example, key "Save" with no state set gives {"Save",
        ''' attribute}.
        ''' </summary>
        Private Function GetArgumentByAttribute(name As String, stateSetKey As String, value As ToolAttribute) As Object()

            If String.IsNullOrEmpty(stateSetKey) Then
                Return New Object() {name, value}
            Else
                Return New Object() {name, stateSetKey, value}
            End If
        End Function

        ''' <summary>
        ''' Collects the ToolAttribute of each member of the enum in value.TypeValue, keyed by
        ''' NumericValue, so members come out in that order rather than declaration order. Two
        ''' members with the same NumericValue make Add throw.
        ''' </summary>
        Private Function GetAttributes(value As ToolAttribute) As SortedList(Of Double, ToolAttribute)
            Dim listEnumAttributes As New SortedList(Of Double, ToolAttribute)
            For Each l_Member As [Enum] In [Enum].GetValues(value.TypeValue)
                Dim l_CCB As ToolAttribute = GetEnumToolAttribute(l_Member)
                listEnumAttributes.Add(l_CCB.NumericValue, l_CCB)
            Next

            Return listEnumAttributes
        End Function

        ''' <summary>
        ''' The type menu is created or reused first, then each member tool is added to it in
        ''' NumericValue order. Last, the type menu is placed into each parent popup that was found,
        ''' with the type's caption and grouping applied per parent.
        ''' </summary>
        Private Sub CreateToolWithAttribute(value As ToolAttribute, toolbar As UltraToolbar, mainMenuBar As UltraToolbar)
            Dim parentNodes As Dictionary(Of ToolIds, Drived.PopupMenuTool) = GetTypeMenuToolParent(value)
            Dim typeMenuTool As Drived.PopupMenuTool = GetTypeMenuTool(value)
            Dim tool As ToolBase
            Dim sortedAttributes As SortedList(Of Double, ToolAttribute) = GetAttributes(value)
            For Each attribute As ToolAttribute In sortedAttributes.Values
                tool = GetToolBase(attribute, typeMenuTool, toolbar, mainMenuBar)
            Next
            If Not IsNothing(parentNodes) Then
                For Each parentMenuId As ToolIds In parentNodes.Keys
                    Dim menu As Drived.PopupMenuTool = parentNodes.Item(parentMenuId)
                    ' Reusing the instance already in the parent keeps the menu from appearing
                    ' twice there, and caption and group flag are reapplied either way.
                    If Not menu.Tools.Exists(typeMenuTool.Key) Then
                        tool = menu.Tools.AddTool(typeMenuTool.Key)
                    Else
                        tool = menu.Tools(typeMenuTool.Key)
                    End If
                    tool.InstanceProps.Caption = value.DisplayName
                    tool.InstanceProps.IsFirstInGroup = value.IsFirstInGroup(parentMenuId)
                Next


            End If
        End Sub

        ''' <summary>
        ''' Registers an option set the first time its key is named, so tools sharing a state set
        ''' key join one set. Empty keys are ignored.
        ''' </summary>
        Private Sub CheckStateOptionSets(value As String)
            If Not String.IsNullOrEmpty(value) AndAlso Not Me.ToolbarsManager.OptionSets.Exists(value) Then
                Me.ToolbarsManager.OptionSets.Add(False, value)
            End If

        End Sub

        ''' <summary>
        ''' The shared tool is created once per key. Later attributes with the same key reuse it, OR
        ''' their shortcut into it and overwrite its caption and image. The returned instance is the
        ''' one placed in the type menu.
        ''' </summary>
        Private Function GetToolBase(value As ToolAttribute, menu As Drived.PopupMenuTool, toolbar As UltraToolbar, mainMenuBar As UltraToolbar) As ToolBase
            Dim tool As ToolBase = Nothing
            If value Is Nothing Then
                Return tool
            End If
            If Me.ToolbarsManager.Tools.Exists(value.Key) Then
                tool = Me.ToolbarsManager.Tools.Item(value.Key)
            Else
                CheckStateOptionSets(value.StateSetKey)
                tool = CType(Activator.CreateInstance(value.TypeValue, GetArgumentByAttribute(value.Key, value.StateSetKey, value)), ToolBase)
                Me.ToolbarsManager.Tools.Add(tool)

            End If


            ' The OR keeps shortcut bits from earlier registrations of the same key, so a
            ' different value mixes both bit patterns instead of replacing the old one.
            tool.SharedPropsInternal.Shortcut = tool.SharedPropsInternal.Shortcut Or value.Shortcut
            tool.SharedPropsInternal.Caption = value.DisplayName
            SetImageOnTool(tool, value.Icon)
            ' ToolBar takes precedence: a member flagged for both the toolbar and the main menu is
            ' placed only on the toolbar.
            If (value.ButtonInfo And ToolbarButtons.ToolBar) = ToolbarButtons.ToolBar Then
                tool = toolbar.Tools.AddTool(tool.Key)
                tool.InstanceProps.IsFirstInGroup = (value.ButtonInfo And ToolbarButtons.FirstInGroup) = ToolbarButtons.FirstInGroup
                tool.SharedProps.ToolTipText = value.DisplayName
            ElseIf (value.ButtonInfo And ToolbarButtons.MainMenu) = ToolbarButtons.MainMenu Then
                tool = mainMenuBar.Tools.AddTool(tool.Key)
            End If
            ' Whatever the flags above say, every member is also added to the type menu. The
            ' reassignments above do not change tool.Key, so this adds the same shared tool.
            tool = menu.Tools.AddTool(tool.Key)
            ' Grouping inside the type menu is decided by the first entry of ParentIds.
            tool.InstanceProps.IsFirstInGroup = value.IsFirstInGroup(value.ParentIds(0))


            Return tool
        End Function

        ''' <summary>
        ''' Any exception while loading the image is swallowed and leaves the tool without an image.
        ''' Only an Icon or Bitmap result is applied, and one appearance serves both the small and
        ''' large sizes.
        ''' </summary>
        Private Sub SetImageOnTool(tool As ToolBase, key As String)
            If Not String.IsNullOrEmpty(key) Then
                Dim obj As Object = Nothing
                Dim bitmap As Bitmap = Nothing
                Try
                    obj = SchedulerApplication.GetScheduleImage(key)
                Catch ex As Exception

                End Try
                If obj Is Nothing Then
                    Return
                End If
                If TypeOf obj Is Icon Then
                    bitmap = DirectCast(obj, Icon).ToBitmap
                ElseIf TypeOf obj Is Bitmap Then
                    bitmap = DirectCast(obj, Bitmap)
                Else
                    Return
                End If

                Dim appearance As New Infragistics.Win.Appearance
                appearance.Image = bitmap

                tool.SharedPropsInternal.AppearancesSmall.Appearance = appearance
                tool.SharedPropsInternal.AppearancesLarge.Appearance = appearance
            End If
        End Sub

        ''' <summary>
        ''' The type menu is keyed by the attribute's Key, and an existing tool with that key is
        ''' cast to a popup menu. The image is reapplied on every call.
        ''' </summary>
        Private Function GetTypeMenuTool(value As ToolAttribute) As Drived.PopupMenuTool
            Dim Menu As Drived.PopupMenuTool = Nothing
            If Me.ToolbarsManager.Tools.Exists(value.Key) Then
                Menu = CType(Me.ToolbarsManager.Tools.Item(value.Key), Drived.PopupMenuTool)
            Else
                Menu = New Drived.PopupMenuTool(value.Key, value)
                Me.ToolbarsManager.Tools.Add(Menu)

            End If

            SetImageOnTool(Menu, value.Icon)
            Return Menu

        End Function

        ''' <summary>
        ''' Parents are looked up by the enum name of each ToolIds value. A parent is found only if
        ''' a tool with that name already exists, which within CreateTools means an attribute with a
        ''' lower NumericValue registered it. Parents that are not found are skipped, and any None
        ''' in the list makes the result empty.
        ''' </summary>
        Private Function GetTypeMenuToolParent(value As ToolAttribute) As Dictionary(Of ToolIds, Drived.PopupMenuTool)
            Dim parentTools As New Dictionary(Of ToolIds, Drived.PopupMenuTool)
            If value.ParentIds.Count >= 1 AndAlso Not value.ParentIds.Contains(ToolIds.None) Then
                For Each parId As ToolIds In value.ParentIds
                    If parId.Equals(ToolIds.None) Then
                        Continue For
                    End If

                    If Me.ToolbarsManager.Tools.Exists(parId.ToString) Then
                        parentTools.Add(parId, CType(Me.ToolbarsManager.Tools.Item(parId.ToString), Drived.PopupMenuTool))
                        Continue For
                    End If

                Next
            End If
            Return parentTools
        End Function

        Private Function GetSortedListEnumAttributes() As SortedList(Of Integer, ToolAttribute)

            Dim listEnumAttributes As New SortedList(Of Integer, ToolAttribute)
            ' Each type is checked and read inside its own Try, so a duplicate NumericValue or an
            ' error reading an attribute only drops that type and logs it.
            For Each typeValue As Type In Reflection.Assembly.GetExecutingAssembly().GetTypes
                Try
                    If Not IsToolType(typeValue) Then
                        Continue For
                    End If
                    Dim toolAttribute As ToolAttribute = GetTypeToolAttribute(typeValue)
                    ' Enums without a type-level ToolAttribute are ignored.
                    If toolAttribute IsNot Nothing Then
                        listEnumAttributes.Add(toolAttribute.NumericValue, toolAttribute)
                    End If

                Catch ex As Exception
                    Logger.Error("", ex)
                End Try
            Next

            Return listEnumAttributes
        End Function

        Private Function GetTypeToolAttribute(value As Type) As ToolAttribute
            Return Braretix.Scheduler.Tool.Attribute.GetTypeToolAttribute(value)
        End Function

        Private Function GetEnumToolAttribute(value As [Enum]) As ToolAttribute
            Return Braretix.Scheduler.Tool.Attribute.GetEnumMemberAttribute(Of ToolAttribute)(value)
        End Function

        ''' <summary>
        ''' StartsWith also accepts nested namespaces and any namespace whose name only begins with
        ''' the same text. For example, prefix "A.Enums" also matches "A.EnumsExtra.X".
        ''' </summary>
        Private Function IsToolType(typevalue As Type) As Boolean

            If Not typevalue.IsEnum OrElse Not typevalue.IsPublic Then
                Return False
            End If
            Return typevalue.FullName.StartsWith([NameSpace])

        End Function
    End Class

End Namespace
