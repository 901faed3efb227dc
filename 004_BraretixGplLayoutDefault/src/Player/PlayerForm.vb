' Hosts a runtime player window that shows a layout template for a loaded document inside a ribbon
' form with three connection-status panels. The host must assign Application first, because the
' setter also wires the status controls and LoadDocument reads the project manager and main form
' from it. LoadDocument only builds the template; it is added to the panel when the form is first
' shown. Ribbon tools pass their work to the application object, and the Metric/US state buttons
' and the template's MeasurementSystemChanged event keep each other in step under the
' m_ManualChange guard. Closing asks whether to save unless the close goes through ManualClose.
Imports Braretix.Gpl.UI.Controls
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.Layout.[Default].Views.Template
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Project
Imports Braretix.Gpl.Layout.[Default].Documents
Imports Braretix.Gpl.Layout.[Default].Documents.Synchronization
Imports Braretix.Gpl.UI.UIPlatforms.Synchronization
Imports Braretix.Win
Imports Braretix.Win.Controls
Imports Braretix.Gpl.Layout.Default.My.Resources

Namespace Player
    Partial Public Class PlayerForm
#Region "Fields"
        ''' <summary>
        ''' Declared WithEvents so OnApplicationProjectChanged follows ProjectChanged on whichever
        ''' application is assigned.
        ''' </summary>
        Private WithEvents m_Application As GplApplication
        Private m_Document As DefaultLayoutDocument
        ''' <summary>
        ''' Declared WithEvents so that when LoadDocument assigns a new template,
        ''' OnLayoutMeasurementSystemChanged is moved to that instance automatically.
        ''' </summary>
        Private WithEvents m_LayoutTemplate As DefaultLayoutTemplate
        ''' <summary>
        ''' Reentrancy guard, set while this form changes the measurement check states itself, so
        ''' the click and template events those changes cause are ignored.
        ''' </summary>
        Private m_ManualChange As Boolean
        ''' <summary>
        ''' When True, FormClosing skips the save prompt and the application quit; ManualClose sets
        ''' it only for the duration of its Close call.
        ''' </summary>
        Private m_ManualClose As Boolean = False

        ''' <summary>
        ''' Status controls created with the form; RegisterTools hosts each one in a status-bar
        ''' panel and Shown refreshes them.
        ''' </summary>
        Private m_ServerStatus As New ServerConnectionStatus
        Private m_DeviceStatus As New DeviceConnectionStatus
        Private m_NetworkInterfaceStatus As New NetworkInterfaceStatus
#End Region

#Region "Properties"
        Public Property Application() As Braretix.Gpl.UI.GplApplication
            Get
                Return Me.m_Application
            End Get

            Set(ByVal value As Braretix.Gpl.UI.GplApplication)
                ' The value is pushed to all three status controls so they report against the same
                ' application as the form.
                Me.m_Application = value
                Me.m_ServerStatus.Application = value
                Me.m_DeviceStatus.Application = value
                Me.m_NetworkInterfaceStatus.Application = value
            End Set
        End Property

        Public ReadOnly Property Document() As DefaultLayoutDocument
            Get
                Return Me.m_Document
            End Get
        End Property
#End Region

#Region "Events"
        Public Event ProgramSwitched As ProgramSwitchedEventHandler
#End Region

#Region "Ctor"
        ''' <summary>
        ''' RegisterTools needs the designer-created toolbar manager and status bar, so it must run
        ''' after InitializeComponent; the settings in between lock the ribbon against runtime
        ''' customization.
        ''' </summary>
        Public Sub New()
            Me.InitializeComponent()
            Me.utmPlayer.Office2007UICompatibility = False
            Me.utmPlayer.ShowQuickCustomizeButton = False
            Me.utmPlayer.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
            Me.utmPlayer.Ribbon.FileMenuStyle = FileMenuStyle.Default
            Me.utmPlayer.Ribbon.QuickAccessToolbar.Visible = False
            Me.utmPlayer.Ribbon.AllowAutoHide = Infragistics.Win.DefaultableBoolean.False
            Me.utmPlayer.ShowShortcutsInToolTips = True

            'Commands
            Me.RegisterTools()
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' The document must have a Project, since its MeasurementSystem is read at the end; the
        ''' template is built here but placed into panTemplate only in PlayerForm_Shown.
        ''' </summary>
        Public Sub LoadDocument(ByVal document As DefaultLayoutDocument)
            Me.m_Document = document

            If Me.Application.ProjectManager IsNot Nothing _
                AndAlso Me.Application.ProjectManager.Project IsNot Nothing Then
                ' Keeps the caption in sync through OnProjectModified; later project swaps are
                ' rewired by OnApplicationProjectChanged.
                AddHandler Me.Application.ProjectManager.Project.ProjectChanged, AddressOf Me.OnProjectModified
            End If
            Me.Text = Me.Application.MainForm.Text
            Me.Icon = Me.Application.MainForm.Icon

            ' Any template from an earlier LoadDocument call is disposed before being replaced.
            If Me.m_LayoutTemplate IsNot Nothing Then
                Me.m_LayoutTemplate.Dispose()
                Me.m_LayoutTemplate = Nothing
            End If

            Me.m_LayoutTemplate = New DefaultLayoutTemplate(Me.Document, Me.Application)
            Me.m_LayoutTemplate.Dock = DockStyle.Fill
            Me.m_LayoutTemplate.BorderStyle = BorderStyle.None
            Me.m_LayoutTemplate.Location = New System.Drawing.Point(0, 0)
            Me.m_LayoutTemplate.Name = "LayoutTemplate"

            ' Setting the measurement system after the template is assigned lets its
            ' MeasurementSystemChanged event reach OnLayoutMeasurementSystemChanged, which is how
            ' the Metric/US buttons get their first checked state from the project.
            Me.m_LayoutTemplate.SetDisplayMode(DefaultLayoutDisplayMode.Runtime)
            Me.m_LayoutTemplate.MeasurementSystem = Me.Document.Project.MeasurementSystem
        End Sub
#End Region

#Region "Event handlers"
        ''' <summary>
        ''' On first show this runs the customizable "Window" hook, inserts the template with layout
        ''' suspended to avoid repeated relayout, and then refreshes the three status indicators.
        ''' </summary>
        Private Sub PlayerForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
            CustomizablePropertyManager.InvokeMethod("Window", Me)

            LayoutLogic.SuspendLayout(Me.panTemplate)
            Me.panTemplate.Controls.Add(Me.m_LayoutTemplate)
            LayoutLogic.ResumeLayout(Me.panTemplate)

            Me.m_DeviceStatus.UpdateStatus(e)
            Me.m_ServerStatus.UpdateStatus()
            Me.m_NetworkInterfaceStatus.UpdateStatus()
        End Sub

        ''' <summary>
        ''' For a close not started by ManualClose: focus is cleared before HasChanged is read, and
        ''' an unchanged project quits the application at once. Otherwise Cancel keeps the form
        ''' open, No quits with Quit(False), and Yes runs the synchronization dialog, quitting only
        ''' if it succeeds and cancelling the close if not. A ManualClose close skips all of this
        ''' and closes just this form.
        ''' </summary>
        Private Sub PlayerForm_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            If Not Me.m_ManualClose Then
                Me.ActiveControl = Nothing

                If Not Me.m_Application.ProjectManager.Project.HasChanged Then
                    Me.m_Application.Quit()
                    Return
                End If

                Dim result As DialogResult = MessageBox.Show(UI_Strings.GplApplication_CloseProject_SaveProject,
                                                             ApplicationInformation.ApplicationName,
                                                             MessageBoxButtons.YesNoCancel,
                                                             MessageBoxIcon.Question)

                If result = DialogResult.Cancel Then
                    e.Cancel = True
                ElseIf result = DialogResult.No _
                    OrElse Me.SynchronizeLayout() Then
                    Me.m_Application.Quit(False)
                Else
                    e.Cancel = True
                End If
            End If

        End Sub

        ''' <summary>
        ''' The status bar is 32 pixels high when the form is maximized and 23 otherwise.
        ''' </summary>
        Private Sub PlayerForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
            If Me.WindowState = FormWindowState.Maximized Then
                Me.usbPlayer.Height = 32
            Else
                Me.usbPlayer.Height = 23
            End If
        End Sub

#Region "Ribbon"
        ''' <summary>
        ''' Builds every tool through RibbonToolHelper, places them in the Home and Tools tabs and
        ''' the tab-item area, then hosts the status controls. The keys "MetricMeasurement" and
        ''' "USMeasurement" are also looked up in MeasurementSystemToolClick and
        ''' OnLayoutMeasurementSystemChanged, so a rename must change all three places.
        ''' </summary>
        Private Sub RegisterTools()
            Dim helper As RibbonToolHelper = New RibbonToolHelper(Me.utmPlayer.Ribbon)

            'Tools
            Dim saveTool As ButtonTool = helper.CreateButtonTool("Save", "Save", GplApplication.GetApplicationImage("SaveLarge"), AddressOf Me.SaveToolClick)
            saveTool.SharedProps.Shortcut = Shortcut.CtrlS

            ' Both state buttons start unchecked; OnLayoutMeasurementSystemChanged checks the
            ' right one once the template reports its system.
            Dim metricTool As StateButtonTool = helper.CreateStateTool("MetricMeasurement", "Metric", GplApplication.GetApplicationImage("MeasurementLarge"), False, AddressOf Me.MeasurementSystemToolClick)
            Dim usTool As StateButtonTool = helper.CreateStateTool("USMeasurement", "US", GplApplication.GetApplicationImage("MeasurementLarge"), False, AddressOf Me.MeasurementSystemToolClick)
            Dim measurementPopupTool As PopupMenuTool = helper.CreatePopupTool("MeasurementPopup", "Measurement System", GplApplication.GetApplicationImage("MeasurementLarge"), New ToolBase() {metricTool, usTool})

            ' The button caption uses the application name with each ASCII hyphen replaced by a
            ' Unicode hyphen character.
            Dim programDeviceTool As ButtonTool = helper.CreateButtonTool("SwitchToProgram", String.Format("Switch To {0}", ApplicationInformation.ApplicationName.Replace("-", "‐")), OdmInfo.MainIcon.ToBitmap(), AddressOf Me.SwitchToProgram)
            Dim synchronizeTool As ButtonTool = helper.CreateButtonTool("Synchronize", "Synchronize", GplApplication.GetApplicationImage("SynchronizeLarge"), AddressOf Me.SynchronizeToolClick)
            Dim importFromFileTool As ButtonTool = helper.CreateButtonTool("ImportFromFile", "Import From File", GplApplication.GetApplicationImage("ImportFromFileLarge"), AddressOf Me.ImportFromFileToolClick)
            Dim upgradeFirmwareTool As ButtonTool = helper.CreateButtonTool("FirmwareUpdate", "Upgrade Firmware", GplApplication.GetApplicationImage("UpgradeFirmware"), AddressOf Me.UpgradeFirmwareToolClick)
            Dim deviceTool As ButtonTool = helper.CreateButtonTool("DeviceInformation", "Device Information", GplApplication.GetApplicationImage("DeviceInformation"), AddressOf Me.DeviceInformationToolClick)

            Dim helpTool As ButtonTool = helper.CreateButtonTool("Help", "Help", GplApplication.GetApplicationImage("Help"), AddressOf Me.HelpToolClick)
            helpTool.SharedProps.Shortcut = Shortcut.F1
            Dim helpContentTool As ButtonTool = helper.CreateButtonTool("HelpContents", "Contents", GplApplication.GetApplicationImage("HelpContentsSmall"), AddressOf Me.HelpContentToolClick)
            helpContentTool.SharedProps.Shortcut = Shortcut.CtrlF1
            Dim aboutTool As ButtonTool = helper.CreateButtonTool("About", "About", GplApplication.GetApplicationImage("AboutSmall"), AddressOf Me.AboutBoxToolClick)
            aboutTool.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars

            'Ribbon display
            Dim homeTab As RibbonTab = helper.AddRibbonTab("Home")
            Dim configurationGroup As RibbonGroup = helper.AddRibbonTabGroup(homeTab, "Configuration")
            helper.AddRibbonGroupTool(configurationGroup, saveTool, False)
            helper.AddRibbonGroupTool(configurationGroup, measurementPopupTool, False)

            Dim programmingGroup As RibbonGroup = helper.AddRibbonTabGroup(homeTab, "Programming")
            helper.AddRibbonGroupTool(programmingGroup, programDeviceTool, False)

            Dim toolsTab As RibbonTab = helper.AddRibbonTab("Tools")
            Dim projectGroup As RibbonGroup = helper.AddRibbonTabGroup(toolsTab, "Project")
            helper.AddRibbonGroupTool(projectGroup, synchronizeTool, False)
            helper.AddRibbonGroupTool(projectGroup, importFromFileTool, False)
            Dim platformGroup As RibbonGroup = helper.AddRibbonTabGroup(toolsTab, "Platform")
            helper.AddRibbonGroupTool(platformGroup, upgradeFirmwareTool, False)
            helper.AddRibbonGroupTool(platformGroup, deviceTool, False)

            'Tab items
            helper.AddTabItemTool(helpContentTool, False)
            helper.AddTabItemTool(aboutTool, True)


            ' The panel keys must exist on the designer's status bar; each status control keeps a
            ' reference to its panel and is also hosted inside it.
            Me.m_ServerStatus.Panel = Me.usbPlayer.Panels("ServerStatus")
            Me.usbPlayer.Panels("ServerStatus").Control = Me.m_ServerStatus
            Me.m_DeviceStatus.Panel = Me.usbPlayer.Panels("DeviceStatus")
            Me.usbPlayer.Panels("DeviceStatus").Control = Me.m_DeviceStatus

            Me.m_NetworkInterfaceStatus.Panel = Me.usbPlayer.Panels("NetworkInterface")
            Me.usbPlayer.Panels("NetworkInterface").Control = Me.m_NetworkInterfaceStatus

            Me.usbPlayer.Appearance.FontData.Name = "Tahoma"
            Me.usbPlayer.Appearance.FontData.SizeInPoints = 8.5
        End Sub

        Private Sub UpgradeFirmwareToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            ' Firmware upgrade is a capability of the UI platform; a platform without it raises
            ' NotSupportedException naming the platform's type.
            Dim platform As ISupportDeviceFirmware = TryCast(Me.m_Application.UIPlatform, ISupportDeviceFirmware)

            If platform IsNot Nothing Then
                platform.UpgradeDeviceFirmware()
            Else
                Throw New NotSupportedException(String.Format("The {0} doesn't support device firmware upgrading.", Me.m_Application.UIPlatform.GetType().Name))
            End If
        End Sub

        Private Sub SynchronizeToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            Me.m_Application.Synchronize(Me)
        End Sub

        ''' <summary>
        ''' Save opens the same synchronization dialog as answering Yes on close, but its success
        ''' result is not used here.
        ''' </summary>
        Private Sub SaveToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            Me.SynchronizeLayout()
        End Sub

        Private Sub ImportFromFileToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            ' The player closes without the save prompt only when the import returns True.
            If Me.m_Application IsNot Nothing AndAlso Me.m_Application.ImportProjectFromFile(True) Then
                Me.ManualClose()
            End If
        End Sub

        ''' <summary>
        ''' Makes the two state buttons act like radio buttons. If Metric is checked and clicked
        ''' again, it becomes unchecked and is set back to checked under the guard. Clicking US
        ''' while Metric is checked sets the template to US, and the template's change event then
        ''' checks US and unchecks Metric.
        ''' </summary>
        Private Sub MeasurementSystemToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            If Not Me.m_ManualChange Then
                If Not DirectCast(e.Tool, StateButtonTool).Checked Then 'Refuse to uncheck measurement system.
                    Me.m_ManualChange = True

                    Try
                        DirectCast(e.Tool, StateButtonTool).Checked = True
                    Finally
                        Me.m_ManualChange = False
                    End Try
                ElseIf e.Tool.Key = "MetricMeasurement" Then
                    Me.m_LayoutTemplate.MeasurementSystem = Braretix.Network.Data.MeasurementSystem.Metric
                ElseIf e.Tool.Key = "USMeasurement" Then
                    Me.m_LayoutTemplate.MeasurementSystem = Braretix.Network.Data.MeasurementSystem.US
                End If
            End If
        End Sub

        Private Sub DeviceInformationToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
            Me.m_Application.DisplayDeviceInformation()
        End Sub

        ''' <summary>
        ''' Switching needs the project password to verify; then the main form is brought forward,
        ''' ProgramSwitched is raised, and this form closes without the save prompt.
        ''' </summary>
        Private Sub SwitchToProgram(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
            If Me.m_Application IsNot Nothing _
                AndAlso Me.m_Application.MainForm IsNot Nothing Then

                If Me.m_Application.VerifyProjectPassword(Me, Me.m_Application.ProjectManager) Then
                    WindowsUtils.SwitchWindows(Me, Me.m_Application.MainForm, False, True)
                    RaiseEvent ProgramSwitched(Me, EventArgs.Empty)
                    Me.ManualClose()
                End If
            End If
        End Sub

        Private Sub HelpToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
            ' The Help and Contents tools both open the help contents with the same argument.
            Me.m_Application.ShowHelpContents(2000)
        End Sub

        Private Sub HelpContentToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
            Me.m_Application.ShowHelpContents(2000)
        End Sub

        Private Sub AboutBoxToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
            Me.m_Application.ShowAboutBox()
        End Sub

        ''' <summary>
        ''' Cancelling here stops the toolbar list dropdown from ever opening.
        ''' </summary>
        Private Sub utmPlayer_BeforeToolbarListDropdown(ByVal sender As Object, ByVal e As BeforeToolbarListDropdownEventArgs) Handles utmPlayer.BeforeToolbarListDropdown
            e.Cancel = True
        End Sub

        ''' <summary>
        ''' Clears focus after every ribbon tool click.
        ''' </summary>
        Private Sub utmPlayer_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles utmPlayer.ToolClick
            Me.ActiveControl = Nothing
        End Sub
#End Region

        ''' <summary>
        ''' Copies the template's measurement system onto the state buttons: Metric or US leaves
        ''' exactly one checked, and any other value leaves both unchecked. The guard keeps
        ''' MeasurementSystemToolClick from acting on these changes.
        ''' </summary>
        Private Sub OnLayoutMeasurementSystemChanged(ByVal sender As Object, ByVal e As LayoutTemplateMeasurementSystemEventArgs) Handles m_LayoutTemplate.MeasurementSystemChanged
            If Not Me.m_ManualChange Then
                Me.m_ManualChange = True

                Try
                    CType(Me.utmPlayer.Tools("MetricMeasurement"), StateButtonTool).Checked = e.NewMeasurementSystem = Braretix.Network.Data.MeasurementSystem.Metric
                    CType(Me.utmPlayer.Tools("USMeasurement"), StateButtonTool).Checked = e.NewMeasurementSystem = Braretix.Network.Data.MeasurementSystem.US
                Finally
                    Me.m_ManualChange = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Moves the OnProjectModified subscription from the outgoing project to the incoming one,
        ''' so the caption always follows the active project.
        ''' </summary>
        Private Sub OnApplicationProjectChanged(ByVal sender As Object, ByVal e As ProjectChangedEventArgs) Handles m_Application.ProjectChanged
            If e.OldProject IsNot Nothing _
                AndAlso e.OldProject.Project IsNot Nothing Then
                RemoveHandler e.OldProject.Project.ProjectChanged, AddressOf Me.OnProjectModified
            End If
            If e.NewProject IsNot Nothing _
                AndAlso e.NewProject.Project IsNot Nothing Then
                AddHandler e.NewProject.Project.ProjectChanged, AddressOf Me.OnProjectModified
            End If
        End Sub

        ''' <summary>
        ''' Project change events may arrive off the UI thread, so the call is re-posted through
        ''' BeginInvoke and runs again on the UI thread before the main form's caption is copied.
        ''' </summary>
        Private Sub OnProjectModified(ByVal sender As Object, ByVal e As EventArgs)
            If Me.InvokeRequired Then
                'The update should be executed in the UI thread.
                Me.BeginInvoke(Sub(innerSender, innerE) Me.OnProjectModified(innerSender, innerE), sender, e)
            ElseIf Me.m_Application IsNot Nothing Then
                Me.Text = Me.m_Application.MainForm.Text
            End If
        End Sub

#End Region

#Region "Helpers"
        'to be used to manually close the form, and bypass the close message
        Private Sub ManualClose()
            ' The flag is set before Close so FormClosing skips the prompt and the quit, and
            ' Finally resets it even if Close throws.
            Try
                Me.m_ManualClose = True
                Me.Close()
            Finally
                Me.m_ManualClose = False
            End Try
        End Sub

        ''' <summary>
        ''' Shows the modal synchronization dialog with a manager creator bound to this form's
        ''' document and returns its success flag; the Using block disposes the dialog afterwards.
        ''' </summary>
        Private Function SynchronizeLayout() As Boolean
            Using synchronization As New Braretix.Gpl.UI.UIPlatforms.Synchronization.Synchronization()
                synchronization.HelpKeyword = "0"
                synchronization.Text = "Configuration Assistant Synchronization"
                synchronization.Application = Me.Application
                synchronization.SynchronizationManagerCreator = New DefaultLayoutSynchronizationManagerCreator(Me.Document)
                synchronization.ShowDialog()

                Return synchronization.SynchronizationDoneSuccessfully
            End Using
        End Function

#End Region

#Region "Types"
        ''' <summary>Represents the method used to handle program switched events.</summary>
        Public Delegate Sub ProgramSwitchedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

    End Class
End Namespace
