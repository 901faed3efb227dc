' Configures a scene's enumeration filter. On load outside the designer, it subscribes to the
' scene's enable and static-filter values and syncs the controls to their current values. It then
' fills the filter-register editor and the member list, and finally binds the filter panel to the
' scene. Disposed removes the same two handlers. Scene must be set before Load, since both Load
' and Disposed dereference it without a check.
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Win

Namespace UIPlatforms.ShortStack
Public Class SmartVueEnumerationFilterConfigurator
    Private m_Scene As SmartVueScene

	Public Property Scene As SmartVueScene
		Get
			Return m_Scene
		End Get
		Set(value As SmartVueScene)
			m_Scene = value
		End Set
	End Property

	Private Sub SmartVueEnumerationFilterConfigurator_Load(sender As Object, e As EventArgs) Handles Me.Load
		If Not Me.DesignMode Then
			AddHandler m_Scene.EnableEnumerationFilter.ValueChanged, AddressOf EnableAvailabilityFilterValueChanged
			AddHandler m_Scene.IsStaticEnumerationFilter.ValueChanged, AddressOf StaticAvailabilityFilterValueChanged
			InitializeControls()
			pnlAvailabilityFilter.ObjectToBind = m_Scene
		End If
	End Sub

	Private Sub SmartVueEnumerationFilterConfigurator_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
		If Not Me.DesignMode Then
			' These are the same delegates added in Load, so the scene stops calling into this
			' control once it is disposed.
			RemoveHandler m_Scene.EnableEnumerationFilter.ValueChanged, AddressOf EnableAvailabilityFilterValueChanged
			RemoveHandler m_Scene.IsStaticEnumerationFilter.ValueChanged, AddressOf StaticAvailabilityFilterValueChanged
		End If
	End Sub

	Private Sub llblAddFilterRegister_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblAddFilterRegister.LinkClicked
		Using sRegisterCreator As New SmartVueRegisterCreator
			sRegisterCreator.SceneManager = Me.m_Scene.SceneManager
			sRegisterCreator.RegisterType = GetType(SmartVueValidityBitRegister)

			' On OK, the editor is reloaded before the assignment, so the newly created register
			' is already among its items when it becomes the scene's filter register.
			If sRegisterCreator.ShowDialog() = DialogResult.OK Then
				'---------------------------------------------------------------------
				' Update the values into the combo box.
				'---------------------------------------------------------------------
				LoadValidityBitFieldRegisters(Me.epeFilterRegisters)

				Me.m_Scene.FilterRegister.Value = sRegisterCreator.Register
			End If
		End Using
	End Sub

	Private Sub InitializeControls()
		UpdateEnableAvailabilityFilter(Me.m_Scene.EnableEnumerationFilter.Value)
		UpdateFilterType(Me.m_Scene.IsStaticEnumerationFilter.Value)
		LoadValidityBitFieldRegisters(Me.epeFilterRegisters)

		' For string or value enumerations, the selected register's enumeration members are
		' listed. A ValueSelect or Index of -1 means nothing is selected, and the list stays
		' empty.
		If m_Scene.SceneFunction.Value = SmartVueSceneFunction.SelectStringEnumeration _
		   OrElse m_Scene.SceneFunction.Value = SmartVueSceneFunction.SelectValueEnumeration Then

			If m_Scene.SceneValue.Value.ValueSelect <> -1 Then
				Dim sEnumValue As SmartVueEnumRegister = m_Scene.SceneValue.Value
				If sEnumValue.EnumerationValue.Value IsNot Nothing AndAlso sEnumValue.EnumerationValue.Value.Index <> -1 Then
					For Each sMember As String In sEnumValue.EnumerationValue.Value.Members
						Me.clbMembers.Items.Add(sMember)
					Next
				End If
			End If
		ElseIf (m_Scene.SceneFunction.Value >= SmartVueSceneFunction.SelectUnitIconGroup) AndAlso (m_Scene.SceneFunction.Value <= SmartVueSceneFunction.SelectClockIconGroup) Then
			' The icon branch depends on the SmartVueSceneFunction ordering, covering every value
			' from SelectUnitIconGroup through SelectClockIconGroup.
			If m_Scene.SceneValue.Value.ValueSelect <> -1 Then
				Dim sIconRegister As SmartVueEnumRegister = m_Scene.SceneValue.Value
				If sIconRegister.IsIconRegister Then
					Dim sIcons As Dictionary(Of Long, String) = Braretix.Shared.Tools.EnumTools.GetEnumMembersUsingDescription(sIconRegister.IconType)
					Dim sTempCounter As Integer = 0
					' Only icons from Offset onward are listed, up to this many. sTempCounter
					' counts every enum member, while sCounter counts only those added.
					Dim sNumberOfSelectableIcons As Integer = sIconRegister.GetNumberOfSelectableIcons()
					Dim sCounter As Integer = 0

					For Each sIcon As KeyValuePair(Of Long, String) In sIcons
						' Example: with Offset 2, 3 selectable icons and 10 members, items 0 and 1
						' are skipped, items 2, 3 and 4 are added, and the rest are passed over
						' without leaving the loop.
						If sTempCounter >= sIconRegister.Offset.Value AndAlso sCounter < sNumberOfSelectableIcons Then
							Me.clbMembers.Items.Add(sIcon.Value)
							sCounter += 1
						End If
						sTempCounter += 1
					Next
				End If
			End If
		End If
	End Sub

	Private Sub EnableAvailabilityFilterValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
		UpdateEnableAvailabilityFilter(e.NewValue)
	End Sub

	Private Sub StaticAvailabilityFilterValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
		UpdateFilterType(e.NewValue)
	End Sub

	Private Sub UpdateEnableAvailabilityFilter(isEnable As Boolean)
		Me.ogbFilterConfiguration.Enabled = isEnable
	End Sub

	''' <summary>
	''' Exactly one panel is shown: the member list for a static filter, or the register picker
	''' otherwise.
	''' </summary>
	Private Sub UpdateFilterType(IsStaticAvailabilityFilter As Boolean)
		Me.opnlAvailableMembers.ProgrammerVisible = IsStaticAvailabilityFilter
		Me.opnlFilterRegister.ProgrammerVisible = Not IsStaticAvailabilityFilter
	End Sub

	''' <summary>
	''' The items are rebuilt from scratch, so repeated calls leave no duplicates. Only non-default,
	''' user-visible validity-bit registers qualify, and each is shown by its custom name.
	''' </summary>
	Private Sub LoadValidityBitFieldRegisters(editor As EnumPropertyEditor)
		editor.CustomEnumItems.Clear()

		For Each sRegister As SmartVueRegister In Scene.SceneManager.GetAllRegisters()
			If Not sRegister.IsDefaultRegister AndAlso sRegister.IsVisibleToUser AndAlso TypeOf sRegister Is SmartVueValidityBitRegister Then
				Dim sSmartVueCustomEnumItem As New CustomEnumItem(sRegister)

				sSmartVueCustomEnumItem.DisplayMode = CustomEnumDisplayMode.CustomName

				editor.CustomEnumItems.Add(sSmartVueCustomEnumItem)
			End If
		Next

		' This runs after the items change, so the editor's displayed value matches the new item
		' set.
		editor.RefreshValue()
	End Sub
End Class
End Namespace
