' A dialog, built on ObjectTreeSelector, for browsing remote devices in a tree, picking objects
' from them and running a device discovery with progress shown in the bottom panel. The toolbar
' discovery tool opens a parameter dialog and starts discovery on the tree manager. The manager
' reports back through DiscoveryStateChanged and ErrorOccurred, possibly off the UI thread, so
' progress and error display are marshalled with BeginInvoke. Errors are queued and shown only
' after progress is reset. Tree selections go to the manager, whose SelectionChanged validation
' enables OK. Closing with OK validates again, and any close that goes ahead sends a stop request.
Imports System.Collections.Concurrent
Imports System.Linq
Imports System.Text
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinToolbars
Imports NLog

Public Class BacnetIPRemoteDeviceObjectTreeSelector
	Inherits ObjectTreeSelector
	Private Const DevicesDiscoveryText As String = "Start Devices Discovery"
	''' <summary>
	''' Key of the discovery tool, used to look it up in Toolbars.Tools and to register it in
	''' StandardActions; the constant above is only its caption.
	''' </summary>
	Private Const DevicesDiscoveryActionText As String = "StartDevicesDiscovery"
	Private Const StopButtonText As String = "Stop"
	Private Const StoppingButtonText As String = "Stopping"

	''' <summary>
	''' Set True by UpdateProgress and False by ResetProgressIndicator; TryShowErrors holds queued
	''' errors back while it is True.
	''' </summary>
	Private m_DiscoveryInProgress As Boolean = False


	Private m_DevicesDiscoveryButtonTool As ButtonTool
	Private m_SingleDeviceSelectionMode As Boolean

	Private pbDiscoveryProgress As ProgressBar
	Private lblDiscoveryProgress As Label
	Private WithEvents btnStopDiscovery As Button
	''' <summary>
	''' Filled by OnErrorOccurred, possibly from another thread, and drained on the UI thread by
	''' TryShowErrors.
	''' </summary>
	Private m_ErrorMessages As ConcurrentQueue(Of String) = New ConcurrentQueue(Of String)()

	Private WithEvents m_HelpProvider As Win.Forms.HelpProvider = New Win.Forms.HelpProvider
	Private Property Logger As Logger = LogManager.GetLogger("RemoteDeviceObjectTreeSelector")

	''' <summary>
	''' The setter reapplies toolbar visibility at once, so the mode can be switched after
	''' construction.
	''' </summary>
	Public Property SingleDeviceSelectionMode() As Boolean
		Get
			Return m_SingleDeviceSelectionMode
		End Get
		Set(ByVal value As Boolean)
			m_SingleDeviceSelectionMode = value
			UpdateToolsAvailability()
		End Set
	End Property

	''' <summary>
	''' CreateDiscoveryTool must run before UpdateToolsAvailability, which looks the discovery tool
	''' up by key. CreateProgressIndicator positions its controls from btnOK.
	''' </summary>
	Public Sub New()
		MyBase.New()

		ConfigureHelp("2012")

		CreateDiscoveryTool()
		CreateProgressIndicator()
		UpdateToolsAvailability()
	End Sub

	''' <summary>
	''' Replaces the base setup without calling it: the tree is kept shown, and its show/hide tool
	''' is hidden and disabled.
	''' </summary>
	Protected Overrides Sub InitializeStandardActions()
		Toolbars.Tools("ShowHideTree").SharedProps.Enabled = False
		Toolbars.Tools("ShowHideTree").SharedProps.Visible = False
		DirectCast(Toolbars.Tools("ShowHideTree"), StateButtonTool).Checked = True

		DirectCast(Toolbars.Tools("ShowHideDetails"), StateButtonTool).Checked = True
	End Sub

	''' <summary>
	''' Handlers are detached from the old manager before the base swaps managers, so the old
	''' manager no longer drives this form. The DirectCast calls require a
	''' BacnetIPDisplayableRemoteDeviceTreeManager and throw for any other manager type.
	''' </summary>
	Protected Overrides Sub AssignTreeManager(manager As DisplayableObjectTreeManager)
		If TreeManager IsNot Nothing Then
			RemoveHandler DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).DiscoveryStateChanged, AddressOf OnDiscoveryStateChanged
			RemoveHandler DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).SelectionChanged, AddressOf OnTreeManagerSelectionChanged
			RemoveHandler DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).RequestCurrentSelectionAdding, AddressOf OnRequestCurrentSelectionAdding
			RemoveHandler DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).ErrorOccurred, AddressOf OnErrorOccurred
		End If
		MyBase.AssignTreeManager(manager)
		If TreeManager IsNot Nothing Then
			AddHandler DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).DiscoveryStateChanged, AddressOf OnDiscoveryStateChanged
			AddHandler DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).SelectionChanged, AddressOf OnTreeManagerSelectionChanged
			AddHandler DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).RequestCurrentSelectionAdding, AddressOf OnRequestCurrentSelectionAdding
			AddHandler DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).ErrorOccurred, AddressOf OnErrorOccurred
			' With multiple selection, OK adds objects without closing the form (see btnOK_Click),
			' hence the Add/Close captions.
			If TreeManager.AllowMultipleSelection Then
				btnOK.Text = "Add"
				btnCancel.Text = "Close"
			End If
		End If
	End Sub

	Protected Overrides Function AddObjectNode(obj As IDisplayableObject, parentNodeCollection As Infragistics.Win.UltraWinTree.TreeNodesCollection, setSort As Boolean) As Infragistics.Win.UltraWinTree.UltraTreeNode
		Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = MyBase.AddObjectNode(obj, parentNodeCollection, setSort)

		' Device nodes get an expansion indicator even when they have no child nodes yet.
		If TypeOf obj Is BacnetIPDisplayableRemoteDevice AndAlso node IsNot Nothing Then
			node.Override.ShowExpansionIndicator = Infragistics.Win.UltraWinTree.ShowExpansionIndicator.Always
		End If

		Return node
	End Function

	''' <summary>
	''' Single-device mode hides and disables navigation, expand/collapse, details and discovery
	''' tools, and unchecks ShowHideTree. The details state tool stays checked in both modes.
	''' </summary>
	Private Sub UpdateToolsAvailability()
		Toolbars.Tools("GoBack").SharedProps.Enabled = Not SingleDeviceSelectionMode
		Toolbars.Tools("GoBack").SharedProps.Visible = Not SingleDeviceSelectionMode

		Toolbars.Tools("GoForward").SharedProps.Enabled = Not SingleDeviceSelectionMode
		Toolbars.Tools("GoForward").SharedProps.Visible = Not SingleDeviceSelectionMode

		Toolbars.Tools("CollapseAll").SharedProps.Enabled = Not SingleDeviceSelectionMode
		Toolbars.Tools("CollapseAll").SharedProps.Visible = Not SingleDeviceSelectionMode

		Toolbars.Tools("ExpandAll").SharedProps.Enabled = Not SingleDeviceSelectionMode
		Toolbars.Tools("ExpandAll").SharedProps.Visible = Not SingleDeviceSelectionMode


		Toolbars.Tools("ShowHideDetails").SharedProps.Enabled = Not SingleDeviceSelectionMode
		Toolbars.Tools("ShowHideDetails").SharedProps.Visible = Not SingleDeviceSelectionMode

		Toolbars.Tools(DevicesDiscoveryActionText).SharedProps.Enabled = Not SingleDeviceSelectionMode
		Toolbars.Tools(DevicesDiscoveryActionText).SharedProps.Visible = Not SingleDeviceSelectionMode

		DirectCast(Toolbars.Tools("ShowHideTree"), StateButtonTool).Checked = Not SingleDeviceSelectionMode
		DirectCast(Toolbars.Tools("ShowHideDetails"), StateButtonTool).Checked = True

	End Sub

	Private Sub CreateDiscoveryTool()
		m_DevicesDiscoveryButtonTool = New ButtonTool(DevicesDiscoveryActionText)
		m_DevicesDiscoveryButtonTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Zoom")
		m_DevicesDiscoveryButtonTool.SharedProps.Caption = DevicesDiscoveryText

		Toolbars.Tools.Add(m_DevicesDiscoveryButtonTool)

		' The tool is added to the root Tools collection first, because AddTool on the Main
		' toolbar refers to it by key.
		Toolbars.Toolbars("Main").Tools.AddTool(DevicesDiscoveryActionText)

		' Clicking the tool runs StartDiscovery through the base StandardActions lookup.
		StandardActions.Add(DevicesDiscoveryActionText, AddressOf StartDiscovery)
	End Sub

	Protected Overrides Sub ExpandAll()
		MyBase.ExpandAll(Infragistics.Win.UltraWinTree.ExpandAllType.Always)
	End Sub

	''' <summary>
	''' In single-device mode the base adjustment is skipped, so the hidden tools keep the state
	''' UpdateToolsAvailability gave them.
	''' </summary>
	Protected Overrides Sub AdjustViewButtons()
		If Not SingleDeviceSelectionMode Then
			MyBase.AdjustViewButtons()
		End If
	End Sub

	''' <summary>
	''' Discovery starts only if the parameter dialog returns OK. The tool stays disabled until
	''' StopDiscovery re-enables it.
	''' </summary>
	Private Sub StartDiscovery()
		Dim manager As BacnetIPDisplayableRemoteDeviceTreeManager = DirectCast(Me.TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager)

		Using configurationSelectionForm As New BacnetIPRemoteDeviceDiscoveryConfigurationForm(manager.DiscoveryManager.DeviceDiscoveryParameters)
			configurationSelectionForm.ShowDialog(FindForm)

			If configurationSelectionForm.DialogResult = DialogResult.OK Then
				Logger.Trace($"StartDiscovery")
				m_DevicesDiscoveryButtonTool.SharedProps.Enabled = False
				manager.StartDiscovery()
			End If
		End Using
	End Sub

	''' <summary>
	''' sendRequest is False when the manager itself reported that discovery finished, so no stop
	''' request is sent back. It is True for the Stop button and for closing the form.
	''' </summary>
	Private Sub StopDiscovery(sendRequest As Boolean)
		Logger.Trace($"StopDiscovery sendRequest={sendRequest}")
		m_DevicesDiscoveryButtonTool.SharedProps.Enabled = True
		If sendRequest Then
			DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).StopDiscovery()
		End If
	End Sub

	''' <summary>
	''' Sets this form's help keyword as a topic id within the application help file, and shows the
	''' help button; the constructor passes a fixed id.
	''' </summary>
	Public Sub ConfigureHelp(helpKeywordTopicId As String)
		m_HelpProvider.SetHelpKeyword(Me, helpKeywordTopicId)
		m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
		m_HelpProvider.ShowHelpOnHelpButtonClicked = True

		m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath()

		HelpButton = True
	End Sub

	Protected Overrides Sub ObjectTreeDisplayer_Load(sender As Object, e As EventArgs)
		MyBase.ObjectTreeDisplayer_Load(sender, e)

		MaximizeBox = True
		Size = New Size(1000, 705)

		' OK stays disabled until OnTreeManagerSelectionChanged finds a valid selection.
		btnOK.Enabled = False
	End Sub

	Protected Overrides Sub ObjectTreeDisplayer_Shown(sender As Object, e As EventArgs)
		MyBase.ObjectTreeDisplayer_Shown(sender, e)
		Logger.Debug("Form shown.")
	End Sub

	''' <summary>
	''' With OK, a validation exception cancels the close without a message. The base handler runs
	''' next and may also cancel. The stop request is sent only if the close still goes ahead.
	''' </summary>
	Protected Overrides Sub ObjectTreeDisplayer_FormClosing(sender As Object, e As System.ComponentModel.CancelEventArgs)
		If DialogResult = DialogResult.OK Then
			Try
				DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).ValidateSelectedObjects()
			Catch ex As Exception
				e.Cancel = True
			End Try
		End If

		MyBase.ObjectTreeDisplayer_FormClosing(sender, e)

		If Not e.Cancel Then
			StopDiscovery(True)
		End If
	End Sub

	Protected Overrides Sub utvObjects_AfterSelect(sender As Object, e As Infragistics.Win.UltraWinTree.SelectEventArgs)
		MyBase.utvObjects_AfterSelect(sender, e)

		' Only BacnetIPDisplayableRemoteObject selections count; each one's Container is passed to
		' the manager, and other selected node types are dropped.
		Dim remoteObjects As List(Of IObjectPropertyContainer) = SelectedObjects.OfType(Of BacnetIPDisplayableRemoteObject)().[Select](Of IObjectPropertyContainer)(Function(obj) obj.Container).ToList()

		DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).SetSelectedObjects(remoteObjects)

	End Sub

	Public Sub SetOkButtonEnabledState(enabled As Boolean)
		btnOK.Enabled = enabled
	End Sub

	''' <summary>
	''' On single selection this closes with OK, which runs the FormClosing validation again.
	''' Exceptions from adding are shown as an information message, and the cursor is restored in
	''' Finally.
	''' </summary>
	Protected Overrides Sub btnOK_Click(sender As Object, e As EventArgs)
		Try
			Cursor = Cursors.WaitCursor
			DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).AddSelectedObjects()
			If Not Me.TreeManager.AllowMultipleSelection Then
				DialogResult = DialogResult.OK
				Close()
			End If

		Catch ex As Exception
			MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Called from the manager, maybe on a worker thread; it re-enters itself on the UI thread
	''' through BeginInvoke. A null or empty Description means discovery finished. For example,
	''' ("Scanning", 40) sets the bar to 40 and the label to "Scanning", while ("", 100) stops,
	''' resets and then shows queued errors.
	''' </summary>
	Private Sub OnDiscoveryStateChanged(sender As Object, e As DiscoveryStateChangedEventArgs)
		If InvokeRequired Then
			' Built before marshalling so the begin and done log lines carry the same text.
			Dim description = $"{If(String.IsNullOrEmpty(e.Description), "Discovery finished", e.Description)} - {e.Percentage}%"
			Logger.Trace($"OnDiscoveryStateChanged {description} (begin invoke)")
			BeginInvoke(Sub()
							OnDiscoveryStateChanged(sender, e)
							Logger.Trace($"OnDiscoveryStateChanged {description} (done)")
			End Sub)
		Else
			If String.IsNullOrEmpty(e.Description) Then
				StopDiscovery(False)
				ResetProgressIndicator()
				TryShowErrors()
			Else
				m_DevicesDiscoveryButtonTool.SharedProps.Enabled = False
				UpdateProgress(e.Description, e.Percentage)
			End If
		End If
	End Sub

	''' <summary>
	''' OK is enabled exactly when validation does not throw.
	''' </summary>
	Private Sub OnTreeManagerSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
		Logger.Trace("OnTreeManagerSelectionChanged")
		Try
			DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).ValidateSelectedObjects()
			SetOkButtonEnabledState(True)
		Catch ex As Exception
			SetOkButtonEnabledState(False)
		End Try
	End Sub

	''' <summary>
	''' A validation error is shown before any add is tried; btnOK_Click handles its own exceptions.
	''' </summary>
	Private Sub OnRequestCurrentSelectionAdding(sender As Object, e As EventArgs)
		Logger.Trace("OnRequestCurrentSelectionAdding")
		Try
			DirectCast(TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).ValidateSelectedObjects()
			btnOK_Click(Me, New EventArgs())
		Catch ex As Exception
			MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
		End Try
	End Sub

	''' <summary>
	''' While discovery runs the message only waits in the queue. It is shown when the finish event
	''' resets progress and calls TryShowErrors.
	''' </summary>
	Private Sub OnErrorOccurred(ByVal sender As Object, ByVal e As DiscoveryErrorEventArgs)
		m_ErrorMessages.Enqueue(e.Message)
		TryShowErrors()
	End Sub

	''' <summary>
	''' The flag is checked before marshalling. The heading counts every queued entry, including
	''' null or empty ones that the loop skips: two entries give "errors".
	''' </summary>
	Private Sub TryShowErrors()
		If m_DiscoveryInProgress = False Then
			If InvokeRequired Then
				BeginInvoke(Sub()
								TryShowErrors()
				End Sub)
			Else
				If m_ErrorMessages.Count > 0 Then
					Dim messageBuilder As New StringBuilder()

					messageBuilder.AppendLine($"The following error{If(m_ErrorMessages.Count > 1, "s", String.Empty)} occurred:")
					messageBuilder.AppendLine()

					While m_ErrorMessages.Count > 0
						Dim message As String = String.Empty
						If m_ErrorMessages.TryDequeue(message) AndAlso Not String.IsNullOrEmpty(message) Then
							messageBuilder.AppendLine(message)
						End If
					End While

					MessageBox.Show(messageBuilder.ToString(), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Controls are placed relative to btnOK. The bar sits at x 0 with width 266, the stop button
	''' at x 270 with OK's size, and the label at 270 plus the button width. Vertical offsets of 3
	''' and 5 align them with the OK button row.
	''' </summary>
	Private Sub CreateProgressIndicator()
		pbDiscoveryProgress = New ProgressBar()
		BottomPanel.Controls.Add(pbDiscoveryProgress)
		pbDiscoveryProgress.Location = New Point(0, btnOK.Location.Y + 3)
		pbDiscoveryProgress.Size = New Size(266, 17)

		btnStopDiscovery = New Button()
		BottomPanel.Controls.Add(btnStopDiscovery)
		btnStopDiscovery.Location = New Point(pbDiscoveryProgress.Size.Width + 4, btnOK.Location.Y)
		btnStopDiscovery.Size = btnOK.Size

		lblDiscoveryProgress = New Label()
		BottomPanel.Controls.Add(lblDiscoveryProgress)
		lblDiscoveryProgress.Size = btnStopDiscovery.Size
		lblDiscoveryProgress.AutoSize = True
		lblDiscoveryProgress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		lblDiscoveryProgress.Location = New Point(pbDiscoveryProgress.Size.Width + btnStopDiscovery.Size.Width + 4, btnOK.Location.Y + 5)
		lblDiscoveryProgress.ForeColor = ForeColor
		ResetProgressIndicator()
	End Sub

	Private Sub UpdateProgress(ByVal description As String, ByVal value As Integer)
		m_DiscoveryInProgress = True
		pbDiscoveryProgress.Visible = True
		' ProgressBar.Value throws ArgumentOutOfRangeException outside Minimum to Maximum, 0 to
		' 100 by default, so percentages must stay in that range.
		pbDiscoveryProgress.Value = value

		lblDiscoveryProgress.Text = description
		lblDiscoveryProgress.Visible = True

		btnStopDiscovery.Visible = True
	End Sub

	''' <summary>
	''' Restores the Stop caption and enabled state that btnStopDiscovery_Click changed.
	''' </summary>
	Private Sub ResetProgressIndicator()
		m_DiscoveryInProgress = False

		pbDiscoveryProgress.Visible = False
		lblDiscoveryProgress.Visible = False
		lblDiscoveryProgress.Text = String.Empty

		btnStopDiscovery.Visible = False
		btnStopDiscovery.Text = StopButtonText
		btnStopDiscovery.Enabled = True
	End Sub

	''' <summary>
	''' The Stop button stays disabled and shows Stopping until the finish event resets it, while
	''' StopDiscovery re-enables the toolbar discovery tool at once.
	''' </summary>
	Private Sub btnStopDiscovery_Click() Handles btnStopDiscovery.Click
		btnStopDiscovery.Enabled = False
		btnStopDiscovery.Text = StoppingButtonText
		StopDiscovery(True)
	End Sub
End Class

''' <summary>
''' Payload of DiscoveryStateChanged. An empty Description marks the end of discovery, and
''' Percentage feeds the progress bar.
''' </summary>
Public Class DiscoveryStateChangedEventArgs
	Public Property Description() As String
	Public Property Percentage() As Integer
End Class
