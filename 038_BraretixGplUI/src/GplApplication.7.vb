' Handles the application's toolbar and menu commands: zooming drawing documents, showing docked
' panes, toggling thumbnails and gridlines, generating a class file from a drawing, connecting to
' devices, and saving, exporting, importing or creating projects. Most commands act on the active
' document of m_ProjectManager, and zoom commands do nothing unless that document is a
' DrawingDocumentController. ConnectToDevice is the hub for device changes: it swaps
' m_DevicePlatform and m_UIPlatform, moves event handlers from the old platform to the new one,
' hands the platform to the project, and can reopen the project from the new platform. Project
' commands replace m_ProjectManager and then refresh the window title, view options and command
' states.
Imports System.IO
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Debug
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Panes
Imports Braretix.Gpl.UI.Panes.CodeLibrary
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports Infragistics.Win.UltraWinToolbars

Imports Braretix.Gpl.Info.Odm

Imports GplUIStrings = Braretix.Gpl.UI.My.Resources.UI_Strings

'This file contains the material from the GplApplication class
'concerned with command handling.
Partial Public Class GplApplication

#Region "Fields"

	#Region "Window Panes"
	#End Region

	#Region "Window Panes"
	#End Region

#End Region

#Region "Events"
#End Region

#Region "Commands: Zoom"

	''' <summary>
	''' Maps the five list item keys to fixed zoom percentages, then reactivates the active document
	''' so the drawing gets focus back after the toolbar click.
	''' </summary>
	Private Sub UpdateZoomFromToolbar(e As ToolClickEventArgs)
		'Remember that we are accessing the toolbars via the Tools collection
		If m_ProjectManager Is Nothing OrElse Not TypeOf m_ProjectManager.ActiveDocument Is DrawingDocumentController Then Return
		' Any other key leaves the zoom unchanged, but the document is still reactivated below.
		Select Case e.ListToolItem.Key
			Case "Zoom25" : CType(m_ProjectManager.ActiveDocument, DrawingDocumentController).Zoom = 25
			Case "Zoom50" : CType(m_ProjectManager.ActiveDocument, DrawingDocumentController).Zoom = 50
			Case "Zoom75" : CType(m_ProjectManager.ActiveDocument, DrawingDocumentController).Zoom = 75
			Case "Zoom100" : CType(m_ProjectManager.ActiveDocument, DrawingDocumentController).Zoom = 100
			Case "Zoom200" : CType(m_ProjectManager.ActiveDocument, DrawingDocumentController).Zoom = 200
		End Select
		ProjectManager.ActiveDocument.Activate()
	End Sub

	''' <summary>
	''' Adds 25 percentage points, so 100 becomes 125; any upper limit is left to the controller's
	''' Zoom setter.
	''' </summary>
	Public Sub ZoomIn()
		If TypeOf m_ProjectManager.ActiveDocument Is DrawingDocumentController Then
			With CType(m_ProjectManager.ActiveDocument, DrawingDocumentController)
				.Zoom += 25
			End With
		End If
	End Sub

	''' <summary>
	''' Subtracts 25 percentage points, so 100 becomes 75; any lower limit is left to the
	''' controller's Zoom setter.
	''' </summary>
	Public Sub ZoomOut()
		If TypeOf m_ProjectManager.ActiveDocument Is DrawingDocumentController Then
			With CType(m_ProjectManager.ActiveDocument, DrawingDocumentController)
				.Zoom -= 25
			End With
		End If
	End Sub

	''' <summary>
	''' The current zoom is passed to the dialog, and GetData returning False (no value accepted)
	''' leaves the zoom as it was.
	''' </summary>
	Public Sub ZoomCustom()
		If TypeOf m_ProjectManager.ActiveDocument Is DrawingDocumentController Then
			With CType(m_ProjectManager.ActiveDocument, DrawingDocumentController)
				Dim val As Double

				'Get the zoom value from the user.
				If Not InputDialog.GetData(Of Double)("Custom Zoom", "Enter the zoom magnitude in percent.", 10, 1000, val, .Zoom, True) Then Return
				'Apply the zoom magnitude.
				.Zoom = val
			End With
		End If
	End Sub

	''' <summary>
	''' Builds a rectangle the size of the page at the origin, widens it by a 10 % margin centred on
	''' the page, and asks the view to fit it in both directions.
	''' </summary>
	Public Sub ZoomToPageSize()
		If Not TypeOf m_ProjectManager.ActiveDocument.View Is Views.IDrawingDocumentView Then Return
		Dim rect As New Rectangle(New Point(0, 0), CType(m_ProjectManager.ActiveDocument, DrawingDocumentController).PageSize)

		'-- Oversize a little to display page border --
		Dim xOver, yOver As Double
		' Example: a 1000 x 800 page gives margins of 100 and 80, so the rectangle becomes X -50,
		' Y -40, 1100 x 880, half of each margin on every side.
		xOver = rect.Width * 0.1
		yOver = rect.Height * 0.1
		rect.Width += xOver
		rect.Height += yOver
		rect.X -= xOver / 2
		rect.Y -= yOver / 2
		' Width and Height make both dimensions fit, and CenterScreen centres the result in the
		' window.
		CType(m_ProjectManager.ActiveDocument.View, Views.IDrawingDocumentView).ZoomToRectangle(rect, Views.WindowFitType.Width Or Views.WindowFitType.Height Or Views.WindowFitType.CenterScreen)
	End Sub

	''' <summary>
	''' Computes the bounding box of the selected shapes, then applies the same 10 % centred margin
	''' as ZoomToPageSize before fitting the view to it.
	''' </summary>
	Public Sub ZoomToFitSelection()
		If Not TypeOf m_ProjectManager.ActiveDocument.View Is Views.IDrawingDocumentView Then Return
		' leftMost and topMost are taken from the first shape and then can only shrink.
		' rightMost and bottomMost start at zero and can only grow. An empty selection leaves
		' a zero-sized rectangle at the origin.
		Dim firstShape As Boolean = True
		Dim leftMost As Integer = 0
		Dim topMost As Integer = 0
		Dim rightMost As Integer = 0
		Dim bottomMost As Integer = 0
		Dim rect As Rectangle
		For Each s As Shapes.IGraphicalObject In CType(m_ProjectManager.ActiveDocument, DrawingDocumentController).SelectedShapes
			If (s.Bounds.Left < leftMost) Or firstShape Then leftMost = s.Bounds.Left
			If s.Bounds.Right > rightMost Then rightMost = s.Bounds.Right
			If (s.Bounds.Top < topMost) Or firstShape Then topMost = s.Bounds.Top
			If s.Bounds.Bottom > bottomMost Then bottomMost = s.Bounds.Bottom
			firstShape = False
		Next
		' Example: shapes (10,20)-(110,80) and (50,0)-(210,40) give a box 10,0,200 x 80, and the
		' margins 20 and 8 turn it into 0,-4,220 x 88.
		rect = New Rectangle(leftMost, topMost, rightMost - leftMost, bottomMost - topMost)

		'-- Oversize a little to display page border --
		Dim xOver, yOver As Double
		xOver = rect.Width * 0.1
		yOver = rect.Height * 0.1
		rect.Width += xOver
		rect.Height += yOver
		rect.X -= xOver / 2
		rect.Y -= yOver / 2
		CType(m_ProjectManager.ActiveDocument.View, Views.IDrawingDocumentView).ZoomToRectangle(rect, Views.WindowFitType.Width Or Views.WindowFitType.Height Or Views.WindowFitType.CenterScreen)
	End Sub

#End Region

#Region "Commands: View"
	''' <summary>
	''' Each Show command passes one pane field to ShowDockedControl, so adding a pane means adding
	''' a field and a matching wrapper.
	''' </summary>
	Public Sub ShowProperties()
		ShowDockedControl(m_PropertyEditor)
	End Sub

	Public Sub ShowProjectExplorer()
		ShowDockedControl(m_ProjectExplorer)
	End Sub

	Public Sub ShowToolbox()
		ShowDockedControl(m_Toolbox)
	End Sub

	Public Sub ShowErrorList()
		ShowDockedControl(m_ErrorList)
	End Sub

	Public Sub ShowWatchList()
		ShowDockedControl(m_WatchListViewer)
	End Sub

	Public Sub ShowTasks()
		ShowDockedControl(m_TasksViewer)
	End Sub

	Public Sub ShowStatistics()
		ShowDockedControl(m_StatsListView)
	End Sub

	Public Sub ShowOutput()
		ShowDockedControl(m_OutputWindow)
	End Sub

	Public Sub ShowResourceViewer()
		ShowDockedControl(m_ResourcesViewer)
	End Sub

	Public Sub ShowCodeLibrary()
		ShowDockedControl(m_CodeLibraryManager)
	End Sub

	''' <summary>
	''' Message history is shown by the ErrorManager rather than as a docked pane.
	''' </summary>
	Public Sub ShowMessageHistory()
		ErrorManager.ShowTargets()
	End Sub

	''' <summary>
	''' Reapplies both toolbar toggles to every open document, for example after a new project has
	''' been created.
	''' </summary>
	Public Sub RefreshDocumentViewOptions()
		UpdateAllDocumentThumbnailVisibility()
		UpdateAllDocumentGridlinesVisibility()
	End Sub

	''' <summary>
	''' Stores the button's Checked state in the user settings, then applies it to every open
	''' document.
	''' </summary>
	Private Sub ThumbnailVisibleToolClicked(e As ToolClickEventArgs)
		My.MySettings.Default.ThumbnailVisible = CType(m_ToolBars.Tools("Thumbnail"), StateButtonTool).Checked
		UpdateAllDocumentThumbnailVisibility()
	End Sub

	''' <summary>
	''' Without a project manager only the setting changes; documents pick the value up through
	''' UpdateDocumentThumbnailVisibility later.
	''' </summary>
	Private Sub UpdateAllDocumentThumbnailVisibility()
		If m_ProjectManager Is Nothing Then Return
		For Each dc As DocumentController In m_ProjectManager.Documents
			UpdateDocumentThumbnailVisibility(dc)
		Next
	End Sub

	''' <summary>
	''' Takes the value from the toolbar button, not from the settings, and skips controllers that
	''' are not drawings.
	''' </summary>
	Public Sub UpdateDocumentThumbnailVisibility(ByVal controller As DocumentController)
		If Not TypeOf controller Is DrawingDocumentController Then Return
		CType(controller, DrawingDocumentController).SetThumbnailVisible(CType(m_ToolBars.Tools("Thumbnail"), StateButtonTool).Checked)
	End Sub

	''' <summary>
	''' Same pattern as the thumbnail toggle: persist the Checked state first, then apply it to all
	''' documents.
	''' </summary>
	Private Sub GridlinesVisibleToolClicked(e As ToolClickEventArgs)
		My.MySettings.Default.GridlinesVisible = CType(m_ToolBars.Tools("Gridlines"), StateButtonTool).Checked
		UpdateAllDocumentGridlinesVisibility()
	End Sub

	Private Sub UpdateAllDocumentGridlinesVisibility()
		If m_ProjectManager Is Nothing Then Return
		For Each dc As DocumentController In m_ProjectManager.Documents
			UpdateDocumentGridlinesVisibility(dc)
		Next
	End Sub

	''' <summary>
	''' Non-drawing controllers are skipped, and the visibility comes from the Gridlines toolbar
	''' button.
	''' </summary>
	Public Sub UpdateDocumentGridlinesVisibility(ByVal controller As DocumentController)
		If Not TypeOf controller Is DrawingDocumentController Then Return
		CType(controller, DrawingDocumentController).SetGridlinesVisible(CType(m_ToolBars.Tools("Gridlines"), StateButtonTool).Checked)
	End Sub


#End Region

#Region "Commands: Tools"
	''' <summary>
	''' Writes a .vb class for the active drawing; the class name is the document name without
	''' spaces ("Main Sheet" becomes "MainSheet") in the Shapes.Blocks namespace.
	''' </summary>
	Public Sub GenerateClassFromCurrentView()
		'Get the document of the current window
		If m_ProjectManager.ActiveDocument Is Nothing Then Return
		Dim dialog As New SaveFileDialog()
		dialog.Filter = "Visual Basic .Net Files (*.vb)|*.vb"
		Dim generator As DrawingClassGenerator
		Dim parameters As ClassGeneratorParameters

		If dialog.ShowDialog(Form.ActiveForm) = DialogResult.OK Then
			'Create parameters for the generator
			parameters = New ClassGeneratorParameters( _
			  CType(m_ProjectManager.ActiveDocument.Document, IDrawingDocument), _
			  m_ProjectManager.ActiveDocument.Document.Name.Replace(" ", ""))
			parameters.ClassNamespace = "Shapes.Blocks"

			'Create generator
			generator = New DrawingClassGenerator(parameters)
			' Write to file
			generator.WriteToFile(dialog.FileName)
		End If
		' Reached on both the OK and the cancel path, so the dialog is released either way.
		dialog.Dispose()
	End Sub

	Public Sub ShowToolboxBuilder()
		' Launches the builder executable from the application's own startup folder.
		Process.Start(Path.Combine(Application.StartupPath, OdmInfo.ToolboxBuilderFileName))
	End Sub

	Public Sub ShowApplicationOptions()
		' The options form receives this application so it can reach its settings and platforms,
		' and it is disposed once the modal dialog closes.
		Dim o As New Forms.Options() With {
		  .Application = Me
		}
		o.ShowDialog(Form.ActiveForm)
		o.Dispose()
	End Sub

	''' <summary>
	''' Without a device platform this does nothing, and any failure while displaying is logged
	''' instead of propagated.
	''' </summary>
	Public Sub DisplayDeviceInformation()
		If DevicePlatform Is Nothing Then Return
		Try
			UIPlatform.DisplayDeviceInformation()
		Catch ex As Exception
			ErrorManager.LogError(ex)
		End Try
	End Sub

#End Region

#Region "Commands: File"

	''' <summary>
	''' Closes the project (offering to save) and disconnects from the device without reloading the
	''' toolbox, opening a project or showing an error, then connects to the server if a direct
	''' connection manager exists.
	''' </summary>
	Public Sub ConnectToServer()
		If Not CloseProject(True) Then Return
		ConnectToDevice(Nothing, False, False, False)

		If Startup.GplApplicationRuntimeManager.Instance.DirectionConnectionManager Is Nothing Then Return
		Startup.GplApplicationRuntimeManager.Instance.DirectionConnectionManager.ConnectToServer()
	End Sub

	''' <summary>
	''' Needs an object server and a plugin starter that implements ISelectDeviceProvider; if either
	''' is missing, or no device is chosen, the current connection is left untouched.
	''' </summary>
	Public Sub SelectDevice()
		If ObjectServer Is Nothing Then Return
		Dim deviceProvider As Startup.ISelectDeviceProvider _
		  = TryCast(Startup.GplApplicationRuntimeManager.Instance.PluginStarter, Startup.ISelectDeviceProvider)
		If deviceProvider Is Nothing Then Return
		Dim d As IDevice = deviceProvider.SelectDevice(Me)
		If d Is Nothing Then Return
		ConnectToDevice(d, True, True, True)
	End Sub

	''' <summary>
	''' Passing Nothing disconnects. Order matters: close the project, acquire device access, verify
	''' the model, build the new platform, unhook and dispose the old one, hook the new one, rebuild
	''' the UI platform, then reopen the project and initialize.
	''' </summary>
	Public Sub ConnectToDevice(
		  device As IDevice, reloadToolbox As Boolean, openProject As Boolean, showErrorOnNullPlatform As Boolean)
		'Return, if required, if user do not want to close project
		If openProject AndAlso Not CloseProject(True) Then Return
		' If another holder keeps the device's access key, the call continues as a disconnect with
		' device set to Nothing.
		If device IsNot Nothing AndAlso
		  Not m_DeviceAccessManager.AcquireResource(device.AccessKeyValue, Win.Runtime.ResourceAccessManager.InstanceFocusMode.Transient) Then
			'We should avoid showing twice the error messsage "not able to connect to the same device"
			If device IsNot Nothing Then showErrorOnNullPlatform = False
			device = Nothing
		End If
		' Releasing on the Nothing path frees any access this instance held for a previous device.
		If device Is Nothing Then
			m_DeviceAccessManager.ReleaseResource()
		Else
			Try
				UIPlatform.VerifyModelType(device)
			Catch ex As PlatformInitializationException
				' An unsupported model resets the application to the disconnected state with a
				' toolbox reload, and this call ends there.
				ConnectToDevice(Nothing, True, False, False)
				Return
			End Try
		End If
		Cursor.Current = Cursors.WaitCursor
		Dim newPlatform As Platforms.Platform = Platforms.PlatformManager.GetDevicePlatform(device, m_MainForm)
		' Returning here keeps the old platform and handlers in place; when the flag is False a
		' Nothing platform falls through and replaces the old one.
		If showErrorOnNullPlatform AndAlso newPlatform Is Nothing Then
			MessageBox.Show(GplUIStrings.GplApplication_ConnectToDevice_DeviceNotRecognized, _
			 ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
			Cursor.Current = Cursors.Default
			Return
		End If

		' Handlers are removed before Dispose so the old debugger and platform no longer call into
		' this class, and the same four handlers are added to the new platform below.
		If m_DevicePlatform IsNot Nothing Then
			RemoveHandler m_DevicePlatform.Debugger.DebugSessionStarting, AddressOf OnDebugSessionStarting
			RemoveHandler m_DevicePlatform.Debugger.DebugSessionStarted, AddressOf OnDebugSessionStarted
			RemoveHandler m_DevicePlatform.Debugger.DebugSessionFinished, AddressOf OnDebugSessionFinished

			RemoveHandler m_DevicePlatform.DeviceConnectionStateChanged, AddressOf OnDevicePlatformDeviceStateChanged

			m_DevicePlatform.Dispose()
		End If

		m_DevicePlatform = newPlatform

		If m_DevicePlatform IsNot Nothing Then
			AddHandler m_DevicePlatform.Debugger.DebugSessionStarting, AddressOf OnDebugSessionStarting
			AddHandler m_DevicePlatform.Debugger.DebugSessionStarted, AddressOf OnDebugSessionStarted
			AddHandler m_DevicePlatform.Debugger.DebugSessionFinished, AddressOf OnDebugSessionFinished

			AddHandler m_DevicePlatform.DeviceConnectionStateChanged, AddressOf OnDevicePlatformDeviceStateChanged
		End If

		' The project receives the new platform even when it is Nothing.
		If m_ProjectManager IsNot Nothing Then
			'Remember that the project can have no platform (e.g. offline mode).
			m_ProjectManager.Project.SetDevicePlatform(m_DevicePlatform)
		End If

		' The UI platform is tied to the device platform's type, so it is always discarded and is
		' recreated only when a device platform exists.
		If m_UIPlatform IsNot Nothing Then
			m_UIPlatform.Dispose()
			m_UIPlatform = Nothing
		End If
		If m_DevicePlatform IsNot Nothing Then
			m_UIPlatform = UIPlatformManager.GetUIPlatform(m_DevicePlatform.GetType, Me)
			' With no platform, the GenerateDebug tool keeps whatever visibility it had before.
			ToolBars.Tools("GenerateDebug").SharedProps.Visible = m_DevicePlatform.AllowTurningOffDebugging
		End If

		'Refresh the toolbox.
		If reloadToolbox Then
			Me.Toolbox.RefreshToolbox()
		End If

		If m_DevicePlatform IsNot Nothing Then
			' The new platform inherits the application's current offline mode.
			DevicePlatform.WorkOffline = WorkOfflineManager.WorkOffline
		End If
		'Notify that we just changed the platform.
		OnDevicePlatformChanged(EventArgs.Empty)

		' The project is opened only after the platform switch, so OpenProject loads it from the
		' new platform's server.
		If openProject Then Me.OpenProject()
		VerifyIfDeviceShouldBeSetup()
		If m_UIPlatform IsNot Nothing Then
			' DevicePlatformInitialized is raised even if Initialize or the command refresh
			' throws; the exception then propagates and the cursor reset below is skipped.
			Try
				m_UIPlatform.Initialize()
				ActivateOrDeactivateCommands()
			Finally
				OnPlatformInitialized(EventArgs.Empty)
			End Try
		End If

		Cursor.Current = Cursors.Default

	End Sub

	Private Sub OnPlatformInitialized(e As EventArgs)
		RaiseEvent DevicePlatformInitialized(Me, e)
	End Sub


	''' <summary>
	''' Does nothing when no MDI tab is active.
	''' </summary>
	Public Sub CloseCurrentDocument()
		If MdiManager.ActiveTab Is Nothing Then Return
		'Close the document attached to this window tab (if any).
		MdiManager.ActiveTab.Close()
	End Sub


	''' <summary>
	''' Discards SaveProject's result; failures have already been logged.
	''' </summary>
	Public Sub SaveProjectToDatabase()
		SaveProject()
	End Sub
	''' <summary>
	''' A missing device or project is thrown and caught like any save error, so every failure is
	''' logged and returns False, and the cursor is restored in Finally.
	''' </summary>
	Public Function SaveProject() As Boolean
		Cursor.Current = Cursors.WaitCursor
		Try
			If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then
				Throw New InvalidOperationException(GplUIStrings.General_NoDeviceConnected)
			End If
			If m_ProjectManager Is Nothing OrElse m_ProjectManager.Project Is Nothing Then
				Throw New InvalidOperationException(GplUIStrings.General_NoProjectOpened)
			End If

			'Save project to device.
			DevicePlatform.SaveProject(m_ProjectManager.Project, False)
			Return True
		Catch ex As Exception
			ErrorManager.LogError(ex)
		Finally
			Cursor.Current = Cursors.Default
		End Try
		Return False
	End Function

	''' <summary>
	''' Pre-fills the dialog with the project name, or leaves it blank without a project manager;
	''' the export result is ignored because failures are logged.
	''' </summary>
	Public Sub ExportProjectToFile()
		'Default file name.
		m_SaveProjectDialog.FileName = String.Empty
		If m_ProjectManager IsNot Nothing Then
			m_SaveProjectDialog.FileName = m_ProjectManager.Project.Name
		End If
		'Show dialog.
		If m_SaveProjectDialog.ShowDialog(Form.ActiveForm) <> DialogResult.OK Then Return
		'User chose a file, save.
		ExportProjectToFile(m_SaveProjectDialog.FileName, True)
	End Sub

	Public Function ExportProjectToFile(fileName As String) As Boolean
		Return ExportProjectToFile(fileName, True)
	End Function

	''' <summary>
	''' Returns False after logging when there is no device, no project, or the save fails.
	''' </summary>
	Public Function ExportProjectToFile(fileName As String, includeExternalAssemblies As Boolean) As Boolean
		Try
			If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then
				Throw New InvalidOperationException(GplUIStrings.General_NoDeviceConnected)
			End If
			If m_ProjectManager Is Nothing OrElse m_ProjectManager.Project Is Nothing Then
				Throw New InvalidOperationException(GplUIStrings.General_NoProjectOpened)
			End If
			Dim oldName As String = m_ProjectManager.Project.Name
			Try
				' Example: exporting to "Line A.gpl" renames the project to "Line A" when the
				' setting is on.
				If My.MySettings.Default.UpdateProjectNameWhenExporting Then
					m_ProjectManager.Project.Name = Path.GetFileNameWithoutExtension(fileName)
				End If
				m_ProjectManager.Project.SaveToFile(fileName, includeExternalAssemblies)
				'Update main form text with updated project name.
				RefreshMainFormText()
				'Add successfully exported project to MRU.
				AddProjectToMru(fileName, True)
			Catch ex As Exception
				' Any failure in saving, refreshing the title or updating the MRU restores the
				' previous name before the outer handler logs it.
				m_ProjectManager.Project.Name = oldName
				Throw
			End Try
		Catch ex As Exception
			ErrorManager.LogError(ex)
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Refreshes command states after the attempt, whether or not a project was created.
	''' </summary>
	Public Sub CreateNewProject()
		CreateNewProject(True)
		ActivateOrDeactivateCommands()
	End Sub
	''' <summary>
	''' Returns False when the user cancels closing the current project. The new project gets the
	''' current device platform, a default name, the measurement system from the settings, and one
	''' drawing sheet.
	''' </summary>
	Public Function CreateNewProject(askToSave As Boolean) As Boolean
		If Not CloseProject(askToSave) Then Return False
		'Close the current project.
		If m_ProjectManager IsNot Nothing Then
			Me.CloseProject(False)
		End If

		'Create a new project.
		m_ProjectManager = New ProjectManager(Me, New Model.Project())
		m_ProjectManager.Project.SetDevicePlatform(m_DevicePlatform)
		m_ProjectManager.Project.Properties.Name = "My Project"
		m_ProjectManager.Project.MeasurementSystem = My.MySettings.Default.MeasurementSystem

		'Create a document
		Dim doc As DrawingDocument = New Model.DrawingDocument("New Programming Sheet")
		doc.PageSetup.PageSize = Model.GeneralSettings.DrawingSheetPageSize
		doc.PageSetup.PageSizeOption = Model.GeneralSettings.DrawingSheetPageSizeOption
		m_ProjectManager.Project.Documents.Add(doc)
		' Raised after the sheet is added, so listeners see the complete project.
		m_ProjectManager.Project.NotifyProjectChanged()

		'Refresh document visual attributes.
		RefreshDocumentViewOptions()
		RefreshMainFormText()
		RefreshProtectTool()
		' Nothing is passed as the previous manager, so ProjectChanged subscribers see no old
		' project.
		DistributeProjectManager(Nothing)

		Return True
	End Function

	''' <summary>
	''' The layout manager and the project explorer get the manager before ProjectChanged is raised,
	''' so event handlers find those panes already updated.
	''' </summary>
	Private Sub DistributeProjectManager(oldManager As ProjectManager)
		'Distribute the project manager.
		m_LayoutManager.ProjectManager = m_ProjectManager
		m_ProjectExplorer.ProjectManager = m_ProjectManager

		RaiseEvent ProjectChanged(Me, New ProjectChangedEventArgs(oldManager, m_ProjectManager))
	End Sub

	Public Sub ImportProjectFromFile()
		ImportProjectFromFile(True)
		ActivateOrDeactivateCommands()
	End Sub

	Public Function ImportProjectFromFile(askToSave As Boolean) As Boolean
		'Open the file dialog.
		m_OpenProjectDialog.FileName = String.Empty
		If m_OpenProjectDialog.ShowDialog(Form.ActiveForm) <> DialogResult.OK Then Return False
		' Processes pending messages so the window can repaint after the dialog closes and before
		' the import starts.
		Application.DoEvents()
		Return ImportProjectFromFile(m_OpenProjectDialog.FileName, askToSave)
	End Function

	''' <summary>
	''' The file is opened read-only, and the project is resolved against the current device
	''' platform before it is opened without a save prompt.
	''' </summary>
	Public Function ImportProjectFromFile(fileName As String, askToSave As Boolean) As Boolean
		If Not AskToSaveProject() Then Return False
		Try
			Cursor.Current = Cursors.WaitCursor
			Dim retVal As Boolean
			Using s As New FileStream(fileName, FileMode.Open, FileAccess.Read)
				Dim p As Model.Project = Model.Project.FromStreamAndResolve(s, DevicePlatform)
				'If needed, ask user if controller specific configuration should be applied.
				Dim oCtrlSpecific As ISupportsProjectControllerSpecificData = TryCast(DevicePlatform, ISupportsProjectControllerSpecificData)
				' The readback question appears only when the platform implements
				' ISupportsProjectControllerSpecificData and reports that its data applies to this
				' project.
				If oCtrlSpecific IsNot Nothing AndAlso oCtrlSpecific.CanApplyControllerSpecificDataToProject(p) AndAlso
				  MessageBox.Show(String.Format("Controller specific configurations (Network objects, EnOcean) have been found on the device for the project being imported.{0}{1}Readback controller’s specific configurations into project?", vbCrLf, vbCrLf),
				  ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
					Dim cs As DelayedControllerSpecificDataApplicator = New DelayedControllerSpecificDataApplicator(p)
				End If
				retVal = OpenProject(p, False)
			End Using
			' The MRU is updated and change notifications are raised only when OpenProject reports
			' success.
			If retVal Then
				'Add project to MRU (should occur only if project was actualy opened).
				AddProjectToMru(fileName, True)
				m_ProjectManager.Project.NotifyProjectChanged()
			End If
			Return retVal
		Catch ex As IncompatibleProjectVersionException
			' An incompatible version keeps the file in the MRU, while any other failure, such as
			' a missing file, removes it.
			ManageIncompatibleVersionException(ex)
			Return False
		Catch ex As Exception
			RemoveProjectFromMru(fileName, True)
			ErrorManager.LogError(ex)
			Return False
		Finally
			Cursor.Current = Cursors.Default
		End Try
		Return True
	End Function

	Public Sub ManageImportProjectFromFile(e As ToolClickEventArgs)
		' The text of the recent-file list item is used directly as the file path.
		ImportProjectFromFile(e.ListToolItem.Text, True)
	End Sub


	''' <summary>
	''' Loads the project held by the device platform's server; if the server has none, a blank
	''' project is created without a save prompt. Errors are logged or handled, and the result is
	''' False.
	''' </summary>
	Public Function OpenProject() As Boolean
		Try
			If DevicePlatform Is Nothing Then Return False
			Dim p As Model.Project = DevicePlatform.GetProjectFromServer()
			If p IsNot Nothing Then
				Return OpenProject(p, False)
			Else
				Return CreateNewProject(False)
			End If
		Catch ex As IncompatibleProjectVersionException
			ManageIncompatibleVersionException(ex)
		Catch ex As Exception
			ErrorManager.LogError(ex)
		End Try
		Return False
	End Function


#End Region

End Class
