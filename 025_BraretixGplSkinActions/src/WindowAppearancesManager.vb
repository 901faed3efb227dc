''' <summary>
''' An Action that walks a control tree and hands each recognized Infragistics control, image list
''' or status bar to the matching appearance action. Containers are followed through their Controls
''' collections. A toolbars manager or dock manager can be reached from several dock areas or
''' windows. Each is remembered in a list so it is skinned once per Execute. Execute clears both
''' lists after the walk, so a later call skins them again.
''' </summary>
Public Class WindowAppearancesManager
  Inherits Action

#Region "Propriétés Privées"

  ''' <summary>
  ''' Toolbars managers already skinned during the current Execute; several dock areas can lead to
  ''' the same manager.
  ''' </summary>
  Private m_ToolbarsManagers As New List(Of Infragistics.Win.UltraWinToolbars.UltraToolbarsManager)
  ''' <summary>
  ''' Dock managers already skinned during the current Execute, reached through any of their
  ''' dockable windows.
  ''' </summary>
  Private m_DockManagers As New List(Of Infragistics.Win.UltraWinDock.UltraDockManager)

#End Region

#Region "Propriétés Publiques"

  Public Property ChangeToolBarsAppearances As UltraToolBarsAppearancesManager

  Public Property ChangeTabAppearances As UltraTabAppearancesManager

  Public Property ChangeTreeAppearances As UltraTreeAppearancesManager

  Public Property ChangeExplorerBarAppearances As UltraExplorerBarAppearancesManager

  Public Property ChangeStatusBarAppearances As UltraStatusBarAppearancesManager

  Public Property ChangeMdiWindowAppearances As MdiWindowsManager

  Public Property ChangeDockWindowAppearances As UltraDockWindowsManager

  ''' <summary>
  ''' Unlike the other actions, the tool images and image list managers are created here instead of
  ''' being passed to the constructor.
  ''' </summary>
  Public Property ChangeToolImages As UltraToolImagesManager = New UltraToolImagesManager

  Public Property ChangeImageList As ImageListManager = New ImageListManager

  Public Property SchedulerManager As UltraScheduleAppearancesManager

#End Region

#Region "Methodes Publiques"

  '========================================================================================
  ' Constructeur
  Public Sub New(ByVal toolbar As UltraToolBarsAppearancesManager, _
                 ByVal tab As UltraTabAppearancesManager, _
                 ByVal tree As UltraTreeAppearancesManager, _
                 ByVal explorer As UltraExplorerBarAppearancesManager, _
                 ByVal statusBar As UltraStatusBarAppearancesManager, _
                 ByVal mdiManager As MdiWindowsManager, _
                 ByVal dockManager As UltraDockWindowsManager)

    '---------------------------------------------------------------------------------
    '   Variable initialisation
    Me.ChangeToolBarsAppearances = toolbar
    ' tab also supplies its Appearance to build SchedulerManager below, so it cannot be Nothing.
    Me.ChangeTabAppearances = tab
    Me.ChangeTreeAppearances = tree
    Me.ChangeExplorerBarAppearances = explorer
    Me.ChangeStatusBarAppearances = statusBar
    Me.ChangeMdiWindowAppearances = mdiManager
    Me.ChangeDockWindowAppearances = dockManager


    '---------------------------------------------------------------------------------
    '   Other settings
    Me.SchedulerManager = New UltraScheduleAppearancesManager(tab.Appearance)

  End Sub

  ''' <summary>
  ''' The walk runs first and the remembered managers are cleared afterwards, so deduplication only
  ''' spans a single call.
  ''' </summary>
  Public Overrides Sub Execute(ByVal value As Object, ByVal ParamArray params() As Object)

    Me.ExecuteAction(value, params)
    Me.ClearReferences()

  End Sub

  ''' <summary>
  ''' Dispatches on the runtime type of value, and only the first matching branch runs. An UltraTree
  ''' or status bar is handed to its action without visiting its children. Tab controls, explorer
  ''' bars, dock areas and dockable windows are skinned and then walked.
  ''' </summary>
  Private Sub ExecuteAction(ByVal value As Object, ByVal ParamArray params() As Object)

    '---------------------------------------------------------------------------------
    '   Update status bar
    If TypeOf value Is Infragistics.Win.UltraWinStatusBar.UltraStatusBar Then
      ChangeStatusBarAppearances.Execute(value, params)
      'Update toolbars
    ElseIf TypeOf value Is Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea Then
      ' The manager goes through the toolbars-manager branch below, with the dock area as its only
      ' param. Tool images follow, unless another dock area already led to that manager.
      If Me.m_ToolbarsManagers.Contains(CType(value, Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea).ToolbarsManager) = False Then
        ExecuteAction(CType(value, Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea).ToolbarsManager, value)
        ChangeToolImages.Execute(CType(value, Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea).ToolbarsManager, value)
      End If
      ' The dock area's child controls are walked in every case, without params.
      ExecuteAction(CType(value, Windows.Forms.Control).Controls)
      '---------------------------------------------------------------------------------
      '   Update toolbars
    ElseIf TypeOf value Is Infragistics.Win.UltraWinToolbars.UltraToolbarsManager Then
      If Me.m_ToolbarsManagers.Contains(CType(value, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager)) = False Then
        Me.m_ToolbarsManagers.Add(CType(value, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager))
        ChangeToolBarsAppearances.Execute(value, params)
      End If

      '---------------------------------------------------------------------------------
      '   Update trees
    ElseIf TypeOf value Is Infragistics.Win.UltraWinTree.UltraTree Then
      ChangeTreeAppearances.Execute(value, params)

      '---------------------------------------------------------------------------------
      '   Update tab controls
    ElseIf TypeOf value Is Infragistics.Win.UltraWinTabControl.UltraTabControl Then
      ChangeTabAppearances.Execute(value)
      ExecuteAction(CType(value, Windows.Forms.Control).Controls)

      '---------------------------------------------------------------------------------
      '   Update Side Window
    ElseIf TypeOf value Is Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar Then
      ChangeExplorerBarAppearances.Execute(value)
      ExecuteAction(CType(value, Windows.Forms.Control).Controls)

      '---------------------------------------------------------------------------------
      '   Update Dock Manager
    ElseIf TypeOf value Is Infragistics.Win.UltraWinDock.DockableWindow AndAlso CType(value, Infragistics.Win.UltraWinDock.DockableWindow).Owner IsNot Nothing Then
      ' Reached only when Owner is set. A dockable window without an owner falls through to the
      ' generic Control branch at the end.
      Dim manager As Infragistics.Win.UltraWinDock.UltraDockManager = CType(CType(value, Infragistics.Win.UltraWinDock.DockableWindow).Owner, Infragistics.Win.UltraWinDock.UltraDockManager)
      If Me.m_DockManagers.Contains(manager) = False Then
        ' The manager is skinned before it is recorded, once per Execute.
        ChangeDockWindowAppearances.Execute(manager)
        Me.m_DockManagers.Add(manager)
      End If
      ExecuteAction(CType(value, Windows.Forms.Control).Controls)

      '---------------------------------------------------------------------------------
      '   Update image lists
    ElseIf TypeOf value Is ImageList Then
      ChangeImageList.Execute(value, params)

      '---------------------------------------------------------------------------------
      '   Browse child controls
    ElseIf TypeOf value Is Control.ControlCollection Then
      ' Each child is dispatched with the same params.
      For Each item As Control In CType(value, Control.ControlCollection)
        ExecuteAction(item, params)
      Next
    ElseIf TypeOf value Is Control AndAlso CType(value, Windows.Forms.Control).Controls.Count > 0 Then
      ExecuteAction(CType(value, Control).Controls, params)
    End If

  End Sub

#End Region

#Region "Methodes Privées"

  ''' <summary>
  ''' Empties both lists so that the next Execute skins those managers again.
  ''' </summary>
  Private Sub ClearReferences()

    Me.m_DockManagers.Clear()
    Me.m_ToolbarsManagers.Clear()

  End Sub

#End Region

End Class
