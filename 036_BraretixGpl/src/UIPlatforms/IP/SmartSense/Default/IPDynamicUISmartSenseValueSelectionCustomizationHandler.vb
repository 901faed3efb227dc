' Adds a clickable configuration icon to certain property editors in a dynamic property UI;
' clicking it opens a dialog for choosing the value properties tied to that editor.
' CanCustomizePropertyEditor and CustomizePropertyEditor sort each property by its owner (a simple
' configuration resource or a schedule) or by its value (a light or sunblind group). A per-kind
' method then collects the value properties to reference, builds an icon from them and registers
' an EditorCustomizationInfo with the base class. For Show… and …Enabled toggles, the toggle is
' kept as EnabledProperty. Its ValueChanged event is subscribed when the base reports the
' customization added and unsubscribed when it is removed, so the icon's Enabled state follows the
' toggle's Boolean value.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win


Namespace UIPlatforms.IP.SmartSense.Default
Public Class IPDynamicUISmartSenseValueSelectionCustomizationHandler : Inherits CommonDynamicUIEditorConfigurationIconCustomizationHandler

#Region "Constructors"

	Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
		MyBase.New(dynamicUIControl)
	End Sub

#End Region

#Region "Protected Methods"

	''' <summary>
	''' Determines whether this instance can customize the specified property editor.
	''' </summary>
	''' <param name="prop">The property.</param>
	''' <param name="editor">The editor.</param>
	''' <returns>
	'''    <c>true</c> if this instance can customize the specified property editor; otherwise, <c>false</c>.
	''' </returns>
	Public Overrides Function CanCustomizePropertyEditor(
		ByVal prop As Braretix.Shared.Properties.ObjectProperty,
		ByVal editor As Braretix.Network.Win.PropertyEditor) As Boolean

		' Select Case True takes the first case that holds, so owner checks win over value checks.
		' CustomizePropertyEditor uses the same order; keep the two in step, or a property could
		' be accepted here but sent down a different path there.
		Select Case True

			Case TypeOf prop.Owner Is SmartSenseSimpleConfigurationResource
				Return Me.CanCustomizeSimpleConfigurationPropertyEditor(prop, editor, DirectCast(prop.Owner, SmartSenseSimpleConfigurationResource))

			Case TypeOf prop.Owner Is SmartSenseSchedule
				Return Me.CanCustomizeSchedulePropertyEditor(prop, editor, DirectCast(prop.Owner, SmartSenseSchedule))

			' Light and sunblind group values are accepted whatever their owner, provided the
			' owner matched neither earlier case.
			Case TypeOf prop.Value Is SmartSenseLightGroup
				Return True

			Case TypeOf prop.Value Is SmartSenseSunblindGroup
				Return True

			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Customizes the property editor.
	''' </summary>
	''' <param name="prop">The property.</param>
	''' <param name="editor">The editor.</param>
	Public Overrides Sub CustomizePropertyEditor(
		ByVal prop As Braretix.Shared.Properties.ObjectProperty,
		ByVal editor As Braretix.Network.Win.PropertyEditor)

		' Check plugin's customization support
		If Not Me.NotifyPropertyEditorCustomizing(prop, editor) Then Return

		' There is no Case Else, so a property matching none of these cases leaves the editor
		' unchanged.
		Select Case True

			Case TypeOf prop.Owner Is SmartSenseSimpleConfigurationResource
				Me.CustomizeSimpleConfigurationPropertyEditor(prop, editor, DirectCast(prop.Owner, SmartSenseSimpleConfigurationResource))

			Case TypeOf prop.Owner Is SmartSenseSchedule
				Me.CustomizeSchedulePropertyEditor(prop, editor, DirectCast(prop.Owner, SmartSenseSchedule))

			Case TypeOf prop.Value Is SmartSenseLightGroup
				Me.CustomizeLightGroupPropertyEditor(prop, editor, DirectCast(prop.Value, SmartSenseLightGroup))

			Case TypeOf prop.Value Is SmartSenseSunblindGroup
				Me.CustomizeSunblindGroupPropertyEditor(prop, editor, DirectCast(prop.Value, SmartSenseSunblindGroup))
		End Select

	End Sub

#End Region

#Region "Private Methods"

	''' <summary>
	''' Properties are matched by reference identity (Is), not by value; only these eight Show…
	''' toggles take an icon.
	''' </summary>
	Private Function CanCustomizeSimpleConfigurationPropertyEditor(
		ByVal prop As Braretix.Shared.Properties.ObjectProperty,
		ByVal editor As Braretix.Network.Win.PropertyEditor,
		ByVal simpleConfig As SmartSenseSimpleConfigurationResource) As Boolean

		Select Case True

			Case prop Is simpleConfig.ShowHvacMode
				Return True

			Case prop Is simpleConfig.ShowTemperature
				Return True

			Case prop Is simpleConfig.ShowTemperatureSetpoint
				Return True

			Case prop Is simpleConfig.ShowFanSpeed
				Return True

			Case prop Is simpleConfig.ShowCo2
				Return True

			Case prop Is simpleConfig.ShowOccupancy
				Return True

			Case prop Is simpleConfig.ShowHumidity
				Return True

			Case prop Is simpleConfig.ShowEcoVue
				Return True

			Case Else
				Return False

		End Select
	End Function

	''' <summary>
	''' Only the schedule's four occupancy-setpoint Enabled toggles take an icon.
	''' </summary>
	Private Function CanCustomizeSchedulePropertyEditor(
		ByVal prop As Braretix.Shared.Properties.ObjectProperty,
		ByVal editor As Braretix.Network.Win.PropertyEditor,
		ByVal schedule As SmartSenseSchedule) As Boolean

		Select Case True

			Case prop Is schedule.OccupancySetpointsOccupiedEnabled
				Return True

			Case prop Is schedule.OccupancySetpointsUnoccupiedEnabled
				Return True

			Case prop Is schedule.OccupancySetpointsBypassEnabled
				Return True

			Case prop Is schedule.OccupancySetpointsStandbyEnabled
				Return True

			Case Else
				Return False

		End Select
	End Function

	''' <summary>
	''' Maps the given Show… toggle to the value properties it governs. For example, ShowFanSpeed
	''' yields six entries: the analog, level and on/off values, each with its feedback value.
	''' </summary>
	Private Sub CustomizeSimpleConfigurationPropertyEditor(
		ByVal prop As Braretix.Shared.Properties.ObjectProperty,
		ByVal editor As Braretix.Network.Win.PropertyEditor,
		ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

		Dim propertiesToReference As New List(Of Braretix.Shared.Properties.ObjectProperty)
		Dim icon As CommonConfigurationIcon
		Dim mapping As EditorCustomizationInfo

		If prop Is simpleConfig.ShowHvacMode Then
			propertiesToReference.Add(simpleConfig.HvacModeValue)

		ElseIf prop Is simpleConfig.ShowTemperature Then
			propertiesToReference.Add(simpleConfig.TemperatureValue)

		ElseIf prop Is simpleConfig.ShowTemperatureSetpoint Then
			propertiesToReference.Add(simpleConfig.TemperatureSetpointValue)

			' With auto mode available, the list is setpoint, setpoint feedback, heating/cooling
			' (3 entries); otherwise it is setpoint, heating/cooling (2 entries).
			If simpleConfig.IsTemperatureSetpointSupportAutoModeAvailable() Then
				propertiesToReference.Add(simpleConfig.TemperatureSetpointFeedbackValue)
			End If

			propertiesToReference.Add(simpleConfig.HeatingCoolingValue)

		ElseIf prop Is simpleConfig.ShowFanSpeed Then
			propertiesToReference.Add(simpleConfig.FanSpeedAnalogValue)
			propertiesToReference.Add(simpleConfig.FanSpeedAnalogFeedbackValue)
			propertiesToReference.Add(simpleConfig.FanSpeedLevelValue)
			propertiesToReference.Add(simpleConfig.FanSpeedLevelFeedbackValue)
			propertiesToReference.Add(simpleConfig.FanSpeedOnOffValue)
			propertiesToReference.Add(simpleConfig.FanSpeedOnOffFeedbackValue)

		ElseIf prop Is simpleConfig.ShowCo2 Then
			propertiesToReference.Add(simpleConfig.Co2Value)

		ElseIf prop Is simpleConfig.ShowOccupancy Then
			propertiesToReference.Add(simpleConfig.OccupancyValue)

		ElseIf prop Is simpleConfig.ShowHumidity Then
			propertiesToReference.Add(simpleConfig.HumidityValue)

		ElseIf prop Is simpleConfig.ShowEcoVue Then
			propertiesToReference.Add(simpleConfig.EcoVueValue)
		End If

		' If the toggle matched none of the branches, no icon is created and the editor is left as
		' it is.
		If propertiesToReference.Count = 0 Then Exit Sub

		icon = Me.CreateConfigurationIcon(propertiesToReference)

		' The initial enabled state comes from the toggle's current value; later changes go
		' through OnValueEnabledPropertyChanged.
		icon.Enabled = EvaluateConfigurationIconEnabledStateFromProperty(icon, prop)
		icon.TooltipMessage = "Select value(s)..."

		' Setting EnabledProperty is what makes RegisterEditorCustomizationHandlers subscribe to
		' the toggle's changes.
		mapping = New EditorCustomizationInfo With {
			.Icon = icon,
			.EnabledProperty = prop
		}

		MyBase.AddEditorCustomization(editor, mapping)

	End Sub

	''' <summary>
	''' For each occupancy mode, the heating and cooling setpoints are added only when
	''' IsOccupancySetpointAvailable accepts them. The list can therefore hold 0, 1 or 2 entries,
	''' and with 0 no icon is added.
	''' </summary>
	Private Sub CustomizeSchedulePropertyEditor(
		ByVal prop As Braretix.Shared.Properties.ObjectProperty,
		ByVal editor As Braretix.Network.Win.PropertyEditor,
		ByVal schedule As SmartSenseSchedule)

		Dim propertiesToReference As New List(Of Braretix.Shared.Properties.ObjectProperty)
		Dim icon As CommonConfigurationIcon
		Dim mapping As EditorCustomizationInfo

		If prop Is schedule.OccupancySetpointsOccupiedEnabled Then
			If schedule.IsOccupancySetpointAvailable(
				schedule.OccupancySetpointsOccupiedHeatingSetpointValue) Then

				propertiesToReference.Add(schedule.OccupancySetpointsOccupiedHeatingSetpointValue)
			End If

			If schedule.IsOccupancySetpointAvailable(
				schedule.OccupancySetpointsOccupiedCoolingSetpointValue) Then

				propertiesToReference.Add(schedule.OccupancySetpointsOccupiedCoolingSetpointValue)
			End If

		ElseIf prop Is schedule.OccupancySetpointsUnoccupiedEnabled Then
			If schedule.IsOccupancySetpointAvailable(
				schedule.OccupancySetpointsUnoccupiedHeatingSetpointValue) Then

				propertiesToReference.Add(schedule.OccupancySetpointsUnoccupiedHeatingSetpointValue)
			End If

			If schedule.IsOccupancySetpointAvailable(
				schedule.OccupancySetpointsUnoccupiedCoolingSetpointValue) Then

				propertiesToReference.Add(schedule.OccupancySetpointsUnoccupiedCoolingSetpointValue)
			End If

		ElseIf prop Is schedule.OccupancySetpointsBypassEnabled Then
			If schedule.IsOccupancySetpointAvailable(
				schedule.OccupancySetpointsBypassHeatingSetpointValue) Then
				propertiesToReference.Add(schedule.OccupancySetpointsBypassHeatingSetpointValue)
			End If

			If schedule.IsOccupancySetpointAvailable(
				schedule.OccupancySetpointsBypassCoolingSetpointValue) Then

				propertiesToReference.Add(schedule.OccupancySetpointsBypassCoolingSetpointValue)
			End If

		ElseIf prop Is schedule.OccupancySetpointsStandbyEnabled Then
			If schedule.IsOccupancySetpointAvailable(
				schedule.OccupancySetpointsStandbyHeatingSetpointValue) Then

				propertiesToReference.Add(schedule.OccupancySetpointsStandbyHeatingSetpointValue)
			End If

			If schedule.IsOccupancySetpointAvailable(
				schedule.OccupancySetpointsStandbyCoolingSetpointValue) Then

				propertiesToReference.Add(schedule.OccupancySetpointsStandbyCoolingSetpointValue)
			End If

		Else
			Exit Sub
		End If

		If propertiesToReference.Count = 0 Then Exit Sub

		icon = Me.CreateConfigurationIcon(propertiesToReference)

		icon.Enabled = EvaluateConfigurationIconEnabledStateFromProperty(icon, prop)
		icon.TooltipMessage = "Select value(s)..."

		mapping = New EditorCustomizationInfo With {
			.Icon = icon,
			.EnabledProperty = prop
		}

		MyBase.AddEditorCustomization(editor, mapping)
	End Sub

	''' <summary>
	''' References the light value and its feedback. EnabledProperty is left unset, so no change
	''' handler is registered and the icon is not tied to any toggle.
	''' </summary>
	Private Sub CustomizeLightGroupPropertyEditor(
		ByVal prop As Braretix.Shared.Properties.ObjectProperty,
		ByVal editor As Braretix.Network.Win.PropertyEditor,
		ByVal lightGroup As SmartSenseLightGroup)

		Dim propertiesToReference As New List(Of Braretix.Shared.Properties.ObjectProperty)
		Dim icon As CommonConfigurationIcon
		Dim mapping As EditorCustomizationInfo

		propertiesToReference.Add(lightGroup.LightValue)
		propertiesToReference.Add(lightGroup.LightFeedbackValue)

		icon = Me.CreateConfigurationIcon(propertiesToReference)
		icon.TooltipMessage = "Select value(s)..."

		mapping = New EditorCustomizationInfo With {.Icon = icon}

		MyBase.AddEditorCustomization(editor, mapping)
	End Sub

	''' <summary>
	''' References the translation and rotation values with their feedbacks (four entries). Like the
	''' light group, it has no EnabledProperty.
	''' </summary>
	Private Sub CustomizeSunblindGroupPropertyEditor(
		ByVal prop As Braretix.Shared.Properties.ObjectProperty,
		ByVal editor As Braretix.Network.Win.PropertyEditor,
		ByVal sunblindGroup As SmartSenseSunblindGroup)

		Dim propertiesToReference As New List(Of Braretix.Shared.Properties.ObjectProperty)
		Dim icon As CommonConfigurationIcon
		Dim mapping As EditorCustomizationInfo

		propertiesToReference.Add(sunblindGroup.SunblindTranslationValue)
		propertiesToReference.Add(sunblindGroup.SunblindTranslationFeedbackValue)
		propertiesToReference.Add(sunblindGroup.SunblindRotationValue)
		propertiesToReference.Add(sunblindGroup.SunblindRotationFeedbackValue)

		icon = Me.CreateConfigurationIcon(propertiesToReference)
		icon.TooltipMessage = "Select value(s)..."

		mapping = New EditorCustomizationInfo With {.Icon = icon}

		MyBase.AddEditorCustomization(editor, mapping)
	End Sub

	''' <summary>
	''' The base runs first; after that the toggle's change handler is attached.
	''' </summary>
	Protected Overrides Sub OnEditorCustomizationAdded(
		ByVal editor As PropertyEditor,
		ByVal customizationInfo As DynamicUIEditorCustomizationInfo)

		MyBase.OnEditorCustomizationAdded(editor, customizationInfo)

		Me.RegisterEditorCustomizationHandlers(editor, DirectCast(customizationInfo, EditorCustomizationInfo))
	End Sub

	''' <summary>
	''' Detaches the handler attached in OnEditorCustomizationAdded. The DirectCast expects every
	''' customization here to be this class's EditorCustomizationInfo.
	''' </summary>
	Protected Overrides Sub OnEditorCustomizationRemoved(
		ByVal editor As PropertyEditor,
		ByVal customizationInfo As DynamicUIEditorCustomizationInfo)

		Me.UnregisterEditorCustomizationHandlers(editor, DirectCast(customizationInfo, EditorCustomizationInfo))
	End Sub

	Private Sub RegisterEditorCustomizationHandlers(p_Editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
		With customizationInfo
			' Only toggle-driven customizations (simple configuration and schedule) carry an
			' EnabledProperty; group customizations skip subscription.
			If .EnabledProperty IsNot Nothing Then
				AddHandler .EnabledProperty.ValueChanged, AddressOf Me.OnValueEnabledPropertyChanged
			End If
		End With
	End Sub

	Private Sub UnregisterEditorCustomizationHandlers(p_Editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
		With customizationInfo
			If .EnabledProperty IsNot Nothing Then
				RemoveHandler .EnabledProperty.ValueChanged, AddressOf Me.OnValueEnabledPropertyChanged
			End If
		End With
	End Sub

	''' <summary>
	''' Recomputes the enabled state of the icon whose toggle changed. The event may arrive on a
	''' thread other than the UI thread.
	''' </summary>
	Private Sub OnValueEnabledPropertyChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
		' Once the control is gone or disposed, there is no icon left to update, so the event is
		' ignored.
		If Me.DynamicUIControl Is Nothing OrElse Me.DynamicUIControl.IsDisposed Then
			Return
		End If

		' BeginInvoke queues a second call with the same arguments on the UI thread and returns
		' without waiting; that second call finds InvokeRequired False and does the work.
		If Me.DynamicUIControl.InvokeRequired Then
			Me.DynamicUIControl.BeginInvoke(Sub(s2 As Object, e2 As Object) Me.OnValueEnabledPropertyChanged(s2, DirectCast(e2, Braretix.Shared.Properties.PropertyValueChangedEventArgs)), sender, e)
		Else
			' Events whose root does not report an actual value change are ignored.
			If Not e.RootEvent.ValueChanged Then
				Return
			End If
			' Scans the registered customizations for the one whose EnabledProperty is the changed
			' property and stops at the first match.
			For Each customizationInfoValuePair In Me.EditorCustomizationInfos
				Dim customizationInfo = DirectCast(customizationInfoValuePair.Value, EditorCustomizationInfo)
				If customizationInfo.EnabledProperty Is e.RootEvent.Property Then
					customizationInfo.Icon.Enabled = Me.EvaluateConfigurationIconEnabledStateFromProperty(customizationInfo.Icon, customizationInfo.EnabledProperty)
					Return
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Called when configuration icon was clicked.
	''' </summary>
	''' <param name="icon">The configuration icon.</param>
	Protected Overrides Sub OnConfigurationIconClick(ByVal icon As CommonConfigurationIcon)

		' Retrieve associated property to icon
		Dim propertiesToReference = DirectCast(icon.Tag, List(Of Braretix.Shared.Properties.ObjectProperty))

		' The Using block disposes the dialog once ShowDialog returns.
		Using dialog As New SmartSenseReferenceSelectionForm
			dialog.Text = "Value Selector"
			dialog.Application = Me.Application
			dialog.TreeManager = Me.DynamicUIControl.TreeManager

			dialog.ConfigureHelp("2203")

			' Registers the value-holder add-and-configure handler on whatever
			' PropertyContainerDynamicUI the dialog passes to this callback.
			dialog.UICustomizationHandlersRegistrationCallback =
				Sub(dynamicUIControl As PropertyContainerDynamicUI)
					dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseValueHolderAddAndConfigureCustomizationHandler(dynamicUIControl))
				End Sub

			dialog.ReferenceHolderProperties.AddRange(propertiesToReference)
			' ShowDialog blocks until the dialog closes; the icon's error message is then
			' recomputed so it reflects the selections made.
			dialog.ShowDialog()
		End Using

		' Update configuration icon error status
		icon.ErrorMessage = Me.GetConfigurationIconErrorMessage(icon)

	End Sub

	''' <summary>
	''' Validates the configuration icon.
	''' </summary>
	''' <param name="icon">The configuration icon.</param>
	Protected Overrides Sub ValidateConfigurationIcon(ByVal icon As CommonConfigurationIcon)

		' Expects icon.Tag to hold the List(Of ObjectProperty) of referenced properties;
		' DirectCast throws if it holds anything else.
		Dim propertiesToReference = DirectCast(icon.Tag, List(Of Braretix.Shared.Properties.ObjectProperty))

		For Each prop In propertiesToReference
			Try
				' Perform specific validations
				prop.Validate()

			Catch ex As Exception
				' The first failing property stops the loop and is reported by DisplayName. The
				' original exception is not attached, and later properties are not checked.
				Throw New Exception(
					String.Format(
						"Invalid configuration of {0} property",
						DirectCast(prop, Braretix.Shared.Properties.ObjectMember).DisplayName))
			End Try
		Next
	End Sub

	''' <summary>
	''' The icon's Enabled state is the toggle's value converted with CBool: True enables it, and
	''' Nothing converts to False. The icon argument does not affect the result.
	''' </summary>
	Private Function EvaluateConfigurationIconEnabledStateFromProperty(ByVal icon As CommonConfigurationIcon, prop As Braretix.Shared.Properties.ObjectProperty) As Boolean
		Return CBool(prop.Value)
	End Function

#End Region

#Region "Protected Types"

	''' <summary>
	''' Extends the base customization info with the toggle whose value drives icon enablement.
	''' </summary>
	Protected Class EditorCustomizationInfo : Inherits CommonEditorCustomizationInfo

		''' <summary>
		''' Shadows hides any base member of the same name, so code holding the base type does not
		''' see this property. It stays Nothing for light and sunblind groups.
		''' </summary>
		Public Shadows Property EnabledProperty As Braretix.Shared.Properties.ObjectProperty

	End Class

#End Region

End Class
End Namespace
