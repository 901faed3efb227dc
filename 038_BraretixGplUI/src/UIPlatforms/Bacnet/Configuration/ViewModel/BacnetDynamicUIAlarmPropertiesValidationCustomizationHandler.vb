' Checks the high and low limits of analog alarm view models shown in a dynamic property UI and
' writes error text into the two limit editors. An alarm is registered the first time its
' "HighLimit" property passes through CanCustomizePropertyEditor. Registering it subscribes
' OnValueChanged to five value-change events: both limits, both LimitEnable flags and Enabled.
' Dispose removes the same five subscriptions. Both the control's EvaluateChildErrors event and
' those value changes lead to CheckErrors, which sets or clears CustomError. The handler only
' clears messages equal to its two constant texts, so errors set elsewhere stay in place.
Imports System.Linq

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
	''' <summary>
	''' The custom dynamic UI for BACnet alarm validation
	''' </summary>
	Public Class BacnetDynamicUIAlarmPropertiesValidationCustomizationHandler
		Inherits DynamicUICustomizationHandler

		#Region "Fields"

		''' <summary>
		''' Set on a limit whose value is NaN. IsInExternalError and ClearOwnError recognise this
		''' handler's own errors by comparing against this exact text.
		''' </summary>
		Private Const NanErrorDescription As String = "Limit must be number."
		''' <summary>
		''' Set on both limit editors when HighLimit is below LowLimit. Like the NaN message, it is
		''' recognised by its text.
		''' </summary>
		Private Const LogicaErrorDescription As String = "Low limit must not be greater than high limit."
		''' <summary>
		''' Alarms whose value-change events this handler has subscribed to. The Contains check in
		''' CanCustomizePropertyEditor keeps each alarm in the list at most once, and Dispose walks
		''' the list to unsubscribe.
		''' </summary>
		Private m_RegisteredAnalogAlarms As List(Of BacnetAnalogAlarmViewModel)

		#End Region

		#Region "Properties"

		''' <summary>
		''' Indicates whether the custom dynamic UI handler also customizes property editors
		''' </summary>
		Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Gets the resource manager
		''' </summary>
		Private ReadOnly Property ResourceManager() As Braretix.Gpl.Model.Configuration.ResourceManager
			Get
				' DirectCast throws InvalidCastException if TreeManager is not a
				' DisplayableResourceManager.
				Return DirectCast(DynamicUIControl.TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.ResourceManager
			End Get
		End Property

		#End Region

		#Region "Constructors"

		''' <summary>
		''' Creates a new <see cref="BacnetDynamicUIAlarmPropertiesValidationCustomizationHandler" />.
		''' </summary>
		''' <param name="dynamicUIControl"></param>
		Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
			MyBase.New(dynamicUIControl)

			m_RegisteredAnalogAlarms = New List(Of BacnetAnalogAlarmViewModel)
			' This subscription lets every error-evaluation pass of the control revalidate all
			' registered alarms. Dispose removes it.
			AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
		End Sub

		#End Region

		#Region "Methods"

		''' <summary>
		''' Releases any resource used by this object.
		''' </summary>
		Public Overrides Sub Dispose()
			If Not IsDisposed Then
				RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

				' These are the same five subscriptions added at registration, including the
				' nested LimitEnable flags, so the alarm view models stop calling back into this
				' handler.
				For Each alarm As BacnetAnalogAlarmViewModel In m_RegisteredAnalogAlarms
					RemoveHandler alarm.LowLimit.ValueChanged, AddressOf OnValueChanged
					RemoveHandler alarm.HighLimit.ValueChanged, AddressOf OnValueChanged
					RemoveHandler alarm.LimitEnable.Value.HighLimit.ValueChanged, AddressOf OnValueChanged
					RemoveHandler alarm.LimitEnable.Value.LowLimit.ValueChanged, AddressOf OnValueChanged
					RemoveHandler alarm.Enabled.ValueChanged, AddressOf OnValueChanged
				Next alarm

				' The IsDisposed guard means base disposal runs at most once through this
				' override.
				MyBase.Dispose()
			End If
		End Sub

		''' <summary>
		''' Called when the child errors are beeing evaluated
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
			' Revalidates every registered alarm in the order it was registered.
			For Each registeredAlarm As BacnetAnalogAlarmViewModel In m_RegisteredAnalogAlarms
				CheckErrors(registeredAlarm)
			Next registeredAlarm
		End Sub

		''' <summary>
		''' Determines whether or not the provided property editor may be customized given the provided property
		''' </summary>
		''' <param name="prop">The property</param>
		''' <param name="editor">The editor</param>
		''' <returns></returns>
        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
            ' This query is used only as a hook to register an alarm the first time its
            ' "HighLimit" property comes through. The Contains check stops the five handlers from
            ' being added twice, which would make each change run CheckErrors twice.
            If prop.Name.Equals("HighLimit") AndAlso TypeOf prop.Owner Is BacnetAnalogAlarmViewModel AndAlso Not m_RegisteredAnalogAlarms.Contains(DirectCast(prop.Owner, BacnetAnalogAlarmViewModel)) Then
                m_RegisteredAnalogAlarms.Add(DirectCast(prop.Owner, BacnetAnalogAlarmViewModel))
                Dim analogAlarmViewModel As BacnetAnalogAlarmViewModel = DirectCast(prop.Owner, BacnetAnalogAlarmViewModel)
                AddHandler analogAlarmViewModel.LowLimit.ValueChanged, AddressOf OnValueChanged
                AddHandler analogAlarmViewModel.HighLimit.ValueChanged, AddressOf OnValueChanged
                ' The nested LimitEnable flags are subscribed too, so switching a limit on or off
                ' revalidates at once.
                AddHandler analogAlarmViewModel.LimitEnable.Value.LowLimit.ValueChanged, AddressOf OnValueChanged
                AddHandler analogAlarmViewModel.LimitEnable.Value.HighLimit.ValueChanged, AddressOf OnValueChanged
                AddHandler analogAlarmViewModel.Enabled.ValueChanged, AddressOf OnValueChanged
            End If
            ' Always returns False, so CustomizePropertyEditor is never asked to change an editor.
            Return False
        End Function

		''' <summary>
		''' Customizes the provided editor given the provided property
		''' </summary>
		''' <param name="prop">The property</param>
		''' <param name="editor">The editor</param>
		Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
		End Sub

		''' <summary>
		''' Check the errors for the specific alarm
		''' </summary>
		''' <param name="alarm"></param>
		Private Sub CheckErrors(alarm As BacnetAnalogAlarmViewModel)
			' The editors are looked up on every check. If either one is Nothing, the enabled
			' branch changes nothing, while ClearOwnError tolerates Nothing.
			Dim highLimitPropertyEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, alarm.HighLimit)
			Dim lowLimitPropertyEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, alarm.LowLimit)

			' When the alarm is disabled, only this handler's own errors are cleared.
			If alarm.Enabled.Value Then
				If highLimitPropertyEditor IsNot Nothing AndAlso lowLimitPropertyEditor IsNot Nothing Then
					Dim highLimitError As String = highLimitPropertyEditor.EffectiveError
					Dim lowLimitError As String = lowLimitPropertyEditor.EffectiveError

					' Select Case True runs the first case whose expression is True. When both
					' limit flags are on, the first case wins, so the two single-limit cases only
					' run when exactly one flag is set.
					Select Case True
						Case alarm.LimitEnable.Value.HighLimit.Value AndAlso alarm.LimitEnable.Value.LowLimit.Value
							' If both editors already show external errors, nothing is changed. If
							' only one does, only the other limit's NaN check is applied. The
							' ordering check runs only when neither editor shows an external
							' error.
							If Not IsInExternalError(highLimitError) OrElse Not IsInExternalError(lowLimitError) Then
								If IsInExternalError(highLimitError) Then
									lowLimitPropertyEditor.CustomError = If(Single.IsNaN(alarm.LowLimit.Value), NanErrorDescription, String.Empty)
								ElseIf IsInExternalError(lowLimitError) Then
									highLimitPropertyEditor.CustomError = If(Single.IsNaN(alarm.HighLimit.Value), NanErrorDescription, String.Empty)
								Else
									' NaN is checked before ordering because any comparison with
									' NaN is False. Example: High NaN and Low 5 gives the high
									' editor NanErrorDescription and clears the low one.
									If Single.IsNaN(alarm.HighLimit.Value) OrElse Single.IsNaN(alarm.LowLimit.Value) Then
										highLimitPropertyEditor.CustomError = If(Single.IsNaN(alarm.HighLimit.Value), NanErrorDescription, String.Empty)
										lowLimitPropertyEditor.CustomError = If(Single.IsNaN(alarm.LowLimit.Value), NanErrorDescription, String.Empty)
									Else
										' Only a strictly smaller high limit is an error. High 10
										' with Low 20 flags both editors, while High 20 with Low
										' 20 clears both.
										If alarm.HighLimit.Value < alarm.LowLimit.Value Then
											highLimitPropertyEditor.CustomError = LogicaErrorDescription
											lowLimitPropertyEditor.CustomError = LogicaErrorDescription
										Else
											highLimitPropertyEditor.CustomError = String.Empty
											lowLimitPropertyEditor.CustomError = String.Empty
										End If
									End If
								End If
							End If
						Case alarm.LimitEnable.Value.HighLimit.Value
							' An external error is kept by assigning the editor's current
							' CustomError back to it; otherwise the NaN message or empty is set.
							' The low limit is disabled, so only this handler's own message is
							' removed from it.
							highLimitPropertyEditor.CustomError = If(IsInExternalError(highLimitError), highLimitPropertyEditor.CustomError, If(Single.IsNaN(alarm.HighLimit.Value), NanErrorDescription, String.Empty))
							ClearOwnError(lowLimitPropertyEditor)
						Case alarm.LimitEnable.Value.LowLimit.Value
							' This mirrors the high-limit-only case with the roles swapped.
							lowLimitPropertyEditor.CustomError = If(IsInExternalError(lowLimitError), lowLimitPropertyEditor.CustomError, If(Single.IsNaN(alarm.LowLimit.Value), NanErrorDescription, String.Empty))
							ClearOwnError(highLimitPropertyEditor)
						' With no limit enabled there is nothing to validate, so only this
						' handler's own messages are dropped.
						Case Else
							ClearOwnError(highLimitPropertyEditor)
							ClearOwnError(lowLimitPropertyEditor)
					End Select
				End If
			Else
				ClearOwnError(highLimitPropertyEditor)
				ClearOwnError(lowLimitPropertyEditor)
			End If
		End Sub

		''' <summary>
		''' Clears the custom error of the editor if it holds one of this handler's messages
		''' </summary>
		''' <param name="editor"></param>
		Private Sub ClearOwnError(editor As PropertyEditor)
			' Ownership is judged by text alone: an editor is cleared only when its CustomError
			' equals one of the two constants, and Nothing editors are skipped.
			If editor IsNot Nothing AndAlso (editor.CustomError = NanErrorDescription OrElse editor.CustomError = LogicaErrorDescription) Then
				editor.CustomError = String.Empty
			End If
		End Sub

		''' <summary>
		''' Verifies if the error is already prepared
		''' </summary>
		''' <param name="errorDescription"></param>
		''' <returns></returns>
		Private Function IsInExternalError(errorDescription As String) As Boolean
			' Nothing or empty means no error, and any other text that is not one of the two
			' constants counts as external. For example, "Out of range" gives True, while
			' NanErrorDescription gives False.
			Return Not String.IsNullOrEmpty(errorDescription) AndAlso errorDescription <> NanErrorDescription AndAlso errorDescription <> LogicaErrorDescription
		End Function

		''' <summary>
		''' Called when a value is changed - forces the re-validation
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub OnValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
			' The changed property may sit deeper than the alarm, as the LimitEnable flags do, so
			' the owner chain is walked up to the alarm.
			Dim analogAlarmViewModel As BacnetAnalogAlarmViewModel = GetAlarmViewModel(e.Property)

			' Changes are ignored when no alarm is found (Nothing) or when the alarm is not
			' registered.
			If m_RegisteredAnalogAlarms.Contains(analogAlarmViewModel) Then
				CheckErrors(analogAlarmViewModel)
			End If
		End Sub

		''' <summary>
		''' Climbs the Owner chain while each owner is an IOwnedObject and returns the first
		''' BacnetAnalogAlarmViewModel found. It returns Nothing when the chain ends or the owner is
		''' Nothing.
		''' </summary>
		Protected Function GetAlarmViewModel(value As IOwnedObject) As BacnetAnalogAlarmViewModel
			If TypeOf value.Owner Is BacnetAnalogAlarmViewModel Then
				Return DirectCast(value.Owner, BacnetAnalogAlarmViewModel)
			ElseIf TypeOf value.Owner Is IOwnedObject Then
				Return GetAlarmViewModel(DirectCast(value.Owner, IOwnedObject))
			End If
			Return Nothing
		End Function

		#End Region
	End Class
End Namespace
