' Customizes the dynamic property UI for BacnetIPRemoteDeviceInfo objects. It adds a "More >>"/"<<
' Less" button beside the Name editor, and the other editors it customizes for that owner can be
' hidden or shown. The hidden state lives in the tree manager's persistent state store, under a
' key built from this handler's type name, so it outlasts any one handler instance. Editors are
' collected as they are customized. A click flips the state, updates each collected editor and the
' button text, and resizes the nearest enclosing SplitContainer.
Imports Braretix.Gpl.Model.Configuration.IP

Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls
Imports Braretix.Shared
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Runtime

Public Class IPDynamicUIRemoteDeviceInfoCustomizationHandler
	Inherits DynamicUICustomizationHandler

	Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
		MyBase.New(dynamicUIControl)

	End Sub

	''' <summary>
	''' When nothing is stored yet, the getter stores and returns True, so editors start hidden and
	''' the button reads "More &gt;&gt;".
	''' </summary>
	Private Property HideControls As Boolean?
		Get
			Dim value As Object = Me.DynamicUIControl.TreeManager.PersistentStateStore.GetState(Me.GetType().Name & ".HideControls")
			If (value Is Nothing) Then
				value = (True)
				Me.HideControls = (value)
			End If
			Return DirectCast(value, Boolean?)
		End Get
		Set(value As Boolean?)
			Me.DynamicUIControl.TreeManager.PersistentStateStore.SetState(Me.GetType().Name & ".HideControls", value)
		End Set
	End Property

	''' <summary>
	''' Filled by CustomizePropertyEditor and only appended to here; ToggleHideableRemoteDeviceInfo
	''' sets the visibility of each entry.
	''' </summary>
	Private m_HideableControls As List(Of System.Windows.Forms.Control) = New List(Of System.Windows.Forms.Control)()

	Public Overrides Sub Dispose()
		If (Me.IsDisposed) Then
		End If
		MyBase.Dispose()
	End Sub

	Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' prop must be an ObjectMember, otherwise the CType throws; only BacnetIPRemoteDeviceInfo
	''' owners are accepted.
	''' </summary>
	Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
		If (TypeOf CType(prop, ObjectMember).Owner Is BacnetIPRemoteDeviceInfo) Then
			Return True
		End If

		Return False
	End Function

	Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
		If (Not MyBase.NotifyPropertyEditorCustomizing(prop, editor)) Then
			Return
		End If

		Dim deviceInfo As BacnetIPRemoteDeviceInfo = TryCast(CType(prop, ObjectMember).Owner, BacnetIPRemoteDeviceInfo)
		If (deviceInfo Is Nothing) Then
			Return
		End If

		' The Name property carries the toggle button; every other property of the owner becomes a
		' hideable editor.
		If (prop Is deviceInfo.Name) Then
			Dim btnShowMoreLess As Button = New Button()

			Me.SetShowMoreLessButtonText(btnShowMoreLess)

			AddHandler btnShowMoreLess.Click, Sub(sender, e)
				' The search starts at the dynamic UI's parent; if no SplitContainer is found, the
				' click does nothing.
				Dim parentSplitContainer As SplitContainer = FindParentSplitContainer(Me.DynamicUIControl.Parent)
				If (parentSplitContainer IsNot Nothing) Then
					Try
						' Layout is suspended around the toggle and the splitter move. Finally
						' resumes it even if the toggle throws.
						LayoutLogic.SuspendLayout(parentSplitContainer)

						Me.ToggleHideableRemoteDeviceInfo(btnShowMoreLess, parentSplitContainer)
					Finally
						LayoutLogic.ResumeLayout(parentSplitContainer)
					End Try
				End If
			End Sub

			editor.ExtraControls.Add(btnShowMoreLess)
		Else
			Me.m_HideableControls.Add(editor)

			' New editors take the current persisted state, so they match editors built earlier.
			CType(editor, Control).Visible = Not Me.HideControls
		End If
	End Sub

	Private Sub ToggleHideableRemoteDeviceInfo(ByVal btnShowMoreLess As Button, ByVal parentSplitContainer As SplitContainer)
		Me.HideControls = Not (Me.HideControls)

		Me.SetShowMoreLessButtonText(btnShowMoreLess)

		For Each control As Control In Me.m_HideableControls
			control.Visible = Not Me.HideControls
		Next

		' This runs after the visibility changes, so the splitter follows the first child's new
		' preferred height as editors appear or disappear.
		parentSplitContainer.SplitterDistance = Me.DynamicUIControl.Controls.Item(0).GetPreferredSize(New Size(0, 0)).Height
	End Sub

	Private Sub SetShowMoreLessButtonText(ByVal btnShowMoreLess As Button)
		btnShowMoreLess.Text = If(HideControls, "More >>", "<< Less")
	End Sub

	''' <summary>
	''' Checks ctrl itself before its ancestors and returns Nothing at the top of the chain. ctrl
	''' must not be Nothing because its Parent is read.
	''' </summary>
	Private Function FindParentSplitContainer(ByVal ctrl As Control) As SplitContainer
		If (TypeOf ctrl Is SplitContainer) Then
			Return CType(ctrl, SplitContainer)
		ElseIf (ctrl.Parent Is Nothing) Then
			Return Nothing
		Else
			Return FindParentSplitContainer(ctrl.Parent)
		End If
	End Function
End Class
