' Drives the work-offline controls on the Home ribbon tab: a checkable popup tool with two state
' buttons, one for working offline with tracking and one for working offline without it. The tools
' are looked up from the ribbon's "Project" group the first time WorkOfflinePopupTool is read, and
' assigning them to the WithEvents fields connects the click handlers. Clicking a sub-option that
' becomes checked unchecks the other one. A popup click passes its state to the device platform's
' WorkOffline flag. Both handlers lock the project's tracking task only while offline without
' tracking.
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.UI.Utils

Namespace UIPlatforms

    Public Class WorkOfflineManager

#Region "Construction"

        Public Sub New(ByVal application As GplApplication)
            m_Application = application
        End Sub

#End Region

#Region "Utils and tools"

        ''' <summary>
        ''' Any read, including through WorkOffline and SetWorkOffline, looks up the tools on first
        ''' use.
        ''' </summary>
        Public ReadOnly Property WorkOfflinePopupTool() As Infragistics.Win.UltraWinToolbars.PopupMenuTool
            Get
                'Make sure that we have instanced all the tools
                If m_WorkOfflinePopupTool Is Nothing Then
                    Me.InitializeWorkOfflineGroupTools()
                End If
                Return m_WorkOfflinePopupTool
            End Get
        End Property

        ''' <summary>
        ''' These are WithEvents fields, so assigning them attaches the Handles clauses below, and
        ''' the handlers fire only after initialization.
        ''' </summary>
        Private WithEvents m_WorkOfflinePopupTool As Infragistics.Win.UltraWinToolbars.PopupMenuTool

        Private WithEvents m_WorkOfflineWithTrackingButtonTool As Infragistics.Win.UltraWinToolbars.StateButtonTool
        Private WithEvents m_WorkOfflineWithoutTrackingButtonTool As Infragistics.Win.UltraWinToolbars.StateButtonTool

        Public ReadOnly Property Application() As UI.GplApplication
            Get
                Return m_Application
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes only the popup's checked state.
        ''' </summary>
        Public Property WorkOffline() As Boolean
            Get
                Return Me.WorkOfflinePopupTool.Checked
            End Get
            Set(ByVal value As Boolean)
                Me.WorkOfflinePopupTool.Checked = value
            End Set
        End Property

        Public Sub InitializeWorkOfflineGroupTools()
            Dim rth As New RibbonToolHelper(Me.Application.ToolBars.Ribbon)
            Dim rt As RibbonTab = Me.Application.ToolBars.Ribbon.Tabs.Item("Home")
            Dim inGroup As RibbonGroup = rth.AddRibbonTabGroup(rt, "Project") ' Be carefull when adding new Group on RibbonTab. Do it here

            ' The keys "WorkOffline", "WorkOfflineWithTracking" and "WorkOfflineWithoutTracking"
            ' must match tools in the ribbon definition. The two state buttons are looked up as
            ' children of the popup.
            Me.m_WorkOfflinePopupTool = inGroup.Tools.Item("WorkOffline")
            Me.m_WorkOfflineWithTrackingButtonTool = Me.m_WorkOfflinePopupTool.Tools.Item("WorkOfflineWithTracking")
            Me.m_WorkOfflineWithoutTrackingButtonTool = Me.m_WorkOfflinePopupTool.Tools.Item("WorkOfflineWithoutTracking")

        End Sub

#End Region

#Region "Work offline"

        ''' <summary>
        ''' Both sub-options share this handler, and the clicked one is told apart by comparing
        ''' captions, so the two captions must differ. For example, if "with tracking" ends up
        ''' checked after the click, "without tracking" is unchecked. The popup stays checked if
        ''' either sub-option is checked.
        ''' </summary>
        Private Sub OnWorkOfflineToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles m_WorkOfflineWithTrackingButtonTool.ToolClick, m_WorkOfflineWithoutTrackingButtonTool.ToolClick
            ' Ignores clicks until all three tools have been assigned.
            If Me.m_WorkOfflineWithTrackingButtonTool IsNot Nothing AndAlso Me.m_WorkOfflineWithoutTrackingButtonTool IsNot Nothing AndAlso Me.m_WorkOfflinePopupTool IsNot Nothing Then
                Dim liToUpdate As StateButtonTool = If(e.Tool.SharedProps.Caption = Me.m_WorkOfflineWithTrackingButtonTool.SharedProps.Caption, Me.m_WorkOfflineWithTrackingButtonTool, Me.m_WorkOfflineWithoutTrackingButtonTool)
                Dim liToUncheck As StateButtonTool = If(e.Tool.SharedProps.Caption = Me.m_WorkOfflineWithTrackingButtonTool.SharedProps.Caption, Me.m_WorkOfflineWithoutTrackingButtonTool, Me.m_WorkOfflineWithTrackingButtonTool)
                If liToUpdate.Checked = True Then
                    liToUncheck.Checked = False
                End If
                Me.m_WorkOfflinePopupTool.Checked = liToUpdate.Checked OrElse liToUncheck.Checked
                ' LockTrackingTask is true only when "without tracking" and the popup are both
                ' checked.
                Application.ProjectManager.Project.TaskManager.LockTrackingTask = Me.m_WorkOfflineWithoutTrackingButtonTool.Checked AndAlso Me.m_WorkOfflinePopupTool.Checked


            End If

        End Sub

        ''' <summary>
        ''' Passes the popup's new checked state to the device platform. Turning offline on with
        ''' neither sub-option checked defaults to tracking, and the lock is recomputed by the same
        ''' rule as in the sub-option handler.
        ''' </summary>
        Private Sub OnWorkOfflinePopupToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles m_WorkOfflinePopupTool.ToolClick
            If Me.m_WorkOfflineWithTrackingButtonTool IsNot Nothing AndAlso Me.m_WorkOfflineWithoutTrackingButtonTool IsNot Nothing AndAlso Me.m_WorkOfflinePopupTool IsNot Nothing Then
                Me.Application.DevicePlatform.WorkOffline = Me.m_WorkOfflinePopupTool.Checked
                If Me.m_WorkOfflinePopupTool.Checked AndAlso Not Me.m_WorkOfflineWithTrackingButtonTool.Checked AndAlso Not Me.m_WorkOfflineWithoutTrackingButtonTool.Checked Then
                    Me.m_WorkOfflineWithTrackingButtonTool.Checked = True
                End If
                Application.ProjectManager.Project.TaskManager.LockTrackingTask = Me.m_WorkOfflineWithoutTrackingButtonTool.Checked AndAlso Me.m_WorkOfflinePopupTool.Checked

            End If
        End Sub

        ''' <summary>
        ''' Going online only unchecks the popup and leaves the sub-options as they are. Going
        ''' offline also checks the requested sub-option.
        ''' </summary>
        Public Sub SetWorkOffline(workOffline As Boolean, withoutTracking As Boolean)
            Me.WorkOffline = workOffline
            If workOffline Then
                If withoutTracking Then
                    Me.m_WorkOfflineWithoutTrackingButtonTool.Checked = True
                Else
                    Me.m_WorkOfflineWithTrackingButtonTool.Checked = True
                End If
            End If
        End Sub
#End Region


#Region "Data"
        ' The application
        Private m_Application As GplApplication
#End Region

    End Class
End Namespace
