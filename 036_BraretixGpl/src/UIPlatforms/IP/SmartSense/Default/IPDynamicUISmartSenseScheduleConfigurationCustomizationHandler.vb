' Adds a configuration icon to the schedule-index editor of a SmartSense schedule holder in a
' dynamic property UI, as long as the owning schedule is not in Advanced mode.
' CanCustomizePropertyEditor picks the editors that qualify. CustomizePropertyEditor builds the
' icon and stores the holder's enabled and index properties in an EditorCustomizationInfo. The
' added and removed overrides subscribe and unsubscribe ValueChanged handlers on those properties.
' The handlers move work to the UI thread and recompute the icon's enabled state from the schedule
' read back from the icon's Tag, and clicking the icon opens a modal schedule dialog.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Extensions
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Utils


Namespace UIPlatforms.IP.SmartSense.Default
	Public Class IPDynamicUISmartSenseScheduleConfigurationCustomizationHandler
		Inherits CommonDynamicUIEditorConfigurationIconCustomizationHandler

#Region " CTOR "

		Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
			MyBase.New(dynamicUIControl)
		End Sub

#End Region

		''' <summary>
		''' Returns True only for the holder's ScheduleIndex property whose nearest
		''' SmartSenseSchedule owner exists and whose mode is not Advanced; any other property, a
		''' holder with no schedule ancestor, or an Advanced schedule gives False.
		''' </summary>
		Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean

			Dim result As Boolean

			If TypeOf CType(prop, ObjectMember).Owner Is SmartSenseScheduleHolder Then

				Dim holder = CType(CType(prop, ObjectMember).Owner, SmartSenseScheduleHolder)

				If prop Is holder.ScheduleIndex Then

					Dim schedule = holder.NearestOwner(Of SmartSenseSchedule)

					If schedule Is Nothing Then

						result = False
					Else
						result = (schedule.ScheduleMode.Value <> SmartSenseScheduleMode.Advanced)

					End If
				Else
					result = False
				End If
			Else
				result = False
			End If

			Return result

		End Function

		Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)

			' The base notification must return True before anything is built; unlike
			' CanCustomizePropertyEditor, neither the ScheduleIndex identity nor the schedule mode
			' is tested here.
			If MyBase.NotifyPropertyEditorCustomizing(prop, editor) AndAlso TypeOf CType(prop, ObjectMember).Owner Is SmartSenseScheduleHolder Then

				Dim holder = CType(CType(prop, ObjectMember).Owner, SmartSenseScheduleHolder)

				Dim parentSchedule = holder.NearestOwner(Of SmartSenseSchedule)

				' A holder with no SmartSenseSchedule ancestor gets no icon.
				If parentSchedule IsNot Nothing Then

					CustomizeScheduleHolderPropertyEditor(holder, editor, parentSchedule)

				End If
			End If

		End Sub

		Private Sub CustomizeScheduleHolderPropertyEditor(scheduleHolder As SmartSenseScheduleHolder, editor As PropertyEditor, schedule As SmartSenseSchedule)


			Dim configurationIcon = Me.CreateConfigurationIcon(schedule)

			' The enabled state is computed once here; later updates come from the ValueChanged
			' handlers registered for this customization.
			CType(configurationIcon, System.Windows.Forms.Control).Enabled = Me.EvaluateConfigurationIconEnabledState(configurationIcon)

			CType(configurationIcon, CommonControlIcon).TooltipMessage = "Configure schedule..."

			' Both properties are kept so the change handlers can find the right icon by comparing
			' the changed property by reference.
			Dim campInfos As New EditorCustomizationInfo() With
				{
					.Icon = configurationIcon,
					.EnabledProperty = scheduleHolder.ScheduleManagementEnabled,
					.IndexProperty = scheduleHolder.ScheduleIndex
				}

			Me.AddEditorCustomization(editor, campInfos)

		End Sub

#Region " CUSTOMIZATION MANAGEMENT "

		Protected Overrides Sub OnEditorCustomizationAdded(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)

			MyBase.OnEditorCustomizationAdded(editor, customizationInfo)

			' The cast assumes every customization passing through this handler is an
			' EditorCustomizationInfo, which is the only kind this class creates.
			RegisterEditorCustomizationHandlers(editor, CType(customizationInfo, EditorCustomizationInfo))

		End Sub

		Protected Overrides Sub OnEditorCustomizationRemoved(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)

			MyBase.OnEditorCustomizationRemoved(editor, customizationInfo)

			UnregisterEditorCustomizationHandlers(editor, CType(customizationInfo, EditorCustomizationInfo))

		End Sub

		Private Sub RegisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)

			If customizationInfo.EnabledProperty IsNot Nothing Then

				' Either property may be Nothing, and only non-null ones are subscribed;
				' registration and removal must stay paired, or handlers stay attached to the
				' properties.
				AddHandler customizationInfo.EnabledProperty.ValueChanged, New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf OnValueEnabledPropertyChanged)

			End If
			If customizationInfo.IndexProperty IsNot Nothing Then

				AddHandler customizationInfo.IndexProperty.ValueChanged, New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf OnValueIndexPropertyChanged)

			End If
		End Sub

		Private Sub UnregisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)

			If customizationInfo.EnabledProperty IsNot Nothing Then

				' A new delegate to the same method on the same instance matches the earlier
				' subscription, because delegate equality compares target and method.
				RemoveHandler customizationInfo.EnabledProperty.ValueChanged, New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf OnValueEnabledPropertyChanged)

			End If
			If customizationInfo.IndexProperty IsNot Nothing Then

				RemoveHandler customizationInfo.IndexProperty.ValueChanged, New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf OnValueIndexPropertyChanged)

			End If
		End Sub

		Private Sub OnValueEnabledPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)

			' Events that arrive after the control is gone or disposed are dropped.
			If Me.DynamicUIControl Is Nothing OrElse Me.DynamicUIControl.IsDisposed Then

				Return
			End If

			If Me.DynamicUIControl.InvokeRequired Then

				' Re-posts the same call with the original arguments onto the UI thread and
				' returns; the re-entered call then passes this check and does the work.
				Me.DynamicUIControl.BeginInvoke(New EventHandler(Of PropertyValueChangedEventArgs)(AddressOf Me.OnValueEnabledPropertyChanged), sender, e)

				Return
			End If

			' Only root events reporting a real value change cause a refresh; the loop stops at
			' the first customization whose EnabledProperty is the changed property.
			If e.RootEvent.ValueChanged Then

				For Each customizationInfo In Me.EditorCustomizationInfos

					Dim campInfos = CType(customizationInfo.Value, EditorCustomizationInfo)

					If campInfos.EnabledProperty Is e.RootEvent.Property Then

						CType(campInfos.Icon, System.Windows.Forms.Control).Enabled = Me.EvaluateConfigurationIconEnabledState(campInfos.Icon)

						Exit For
					End If
				Next
			End If
		End Sub

		Private Sub OnValueIndexPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)

			If Me.DynamicUIControl Is Nothing OrElse Me.DynamicUIControl.IsDisposed Then

				Return
			End If

			If Me.DynamicUIControl.InvokeRequired Then

				Me.DynamicUIControl.BeginInvoke(New EventHandler(Of PropertyValueChangedEventArgs)(AddressOf Me.OnValueIndexPropertyChanged), sender, e)

				Return
			End If

			' Same matching as the enabled handler, on IndexProperty; the new index value is not
			' read, and the enabled state is recomputed from the icon's schedule.
			If e.RootEvent.ValueChanged Then

				For Each customizationInfo In Me.EditorCustomizationInfos

					Dim campInfos = CType(customizationInfo.Value, EditorCustomizationInfo)

					If campInfos.IndexProperty Is e.RootEvent.Property Then

						CType(campInfos.Icon, System.Windows.Forms.Control).Enabled = Me.EvaluateConfigurationIconEnabledState(campInfos.Icon)

						Exit For
					End If
				Next
			End If
		End Sub

#End Region

#Region " CUSTOMIZATION CONFIGURATION ICON "

		Protected Overrides Sub OnConfigurationIconClick(icon As CommonConfigurationIcon)

			' The cast throws if the icon's Tag holds anything other than a SmartSenseSchedule.
			Dim schedule = CType(CType(icon, System.Windows.Forms.Control).Tag, SmartSenseSchedule)

			Using form As New SmartSenseScheduleConfigurationForm()

				form.Text = "Schedule Options"

				form.Application = MyBase.Application

				' With mode, holder and value holder hidden, the dialog edits only the remaining
				' options of this schedule.
				form.HideScheduleMode = True
				form.HideScheduleHolder = True
				form.HideValueHolder = True

				form.Schedule = schedule

				' The callback gives the dialog's own dynamic UI control the value selection
				' handler.
				form.UICustomizationHandlersRegistrationCallback = Sub(dynamicUIControl As PropertyContainerDynamicUI)

																	   dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseValueSelectionCustomizationHandler(dynamicUIControl))
																   End Sub

				form.ShowDialog()
			End Using

			' Runs after the dialog closes, however it closed, so the icon's error text reflects
			' any edits.
			CType(icon, CommonControlIcon).ErrorMessage = MyBase.GetConfigurationIconErrorMessage(icon)
		End Sub

		Protected Overrides Sub ValidateConfigurationIcon(icon As CommonConfigurationIcon)

			Dim schedule = CType(CType(icon, System.Windows.Forms.Control).Tag, SmartSenseSchedule)

			Try

				' Any validation failure is replaced by a generic exception with a fixed message,
				' and the original details are not carried along.
				CType(schedule, Component).ValidateProperties()
			Catch ex As Exception

				Throw New Exception("Invalid configuration")

			End Try
		End Sub

		Private Function EvaluateConfigurationIconEnabledState(icon As CommonConfigurationIcon) As Boolean

			Dim schedule = TryCast(CType(icon, System.Windows.Forms.Control).Tag, SmartSenseSchedule)

			' TryCast yields Nothing for a Tag of another type, so such an icon is disabled
			' instead of throwing; it is enabled only when GetScheduleResource returns a value.
			Return (schedule IsNot Nothing AndAlso schedule.GetScheduleResource IsNot Nothing)

		End Function

#End Region

#Region " EDITOR CUSTOMIZATION INFO "

		''' <summary>
		''' Extends the base info with the two properties whose changes refresh the icon; either may
		''' be Nothing, and then no handler is subscribed for it.
		''' </summary>
		Protected Class EditorCustomizationInfo
			Inherits CommonDynamicUIEditorConfigurationIconCustomizationHandler.CommonEditorCustomizationInfo

			Public Property EnabledProperty As ObjectProperty
			Public Property IndexProperty As ObjectProperty

		End Class

#End Region

	End Class

End Namespace
