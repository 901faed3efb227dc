' Validates each COV-capable object's CovMinSendTime and CovPeriod as a pair. Objects are
' registered the first time an editor is requested for their CovMinSendTime property, and both
' properties' ValueChanged events are then hooked. The pair is checked again whenever either value
' changes and whenever the control raises EvaluateChildErrors. Dispose detaches every handler that
' registration and the constructor added.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree

Namespace UIPlatforms.Common.Configuration
	''' <summary>
	''' Customization handler that will handle validation of pair of numeric properties related to cov (CovMinSendTime/PeriodCov property pairs)
	''' This handler will validate CovMinSendTime/PeriodCov if property containing the <see cref="ICovSubscribableObject.CovMinSendTime"/> is customized
	''' </summary>
	Public Class CommonDynamicUICovPropertiesValidationCustomizationHandler
		Inherits DynamicUICustomizationHandler

		''' <summary>
		''' Holds each registered owner at most once, because the Contains check in
		''' CanCustomizePropertyEditor guards the Add; entries stay until the handler is disposed.
		''' </summary>
		Private m_RegisteredCovSubscribableObjects As List(Of ICovSubscribableObject)

		Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
			Get
				Return True
			End Get
		End Property

		Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
			MyBase.New(dynamicUIControl)

			m_RegisteredCovSubscribableObjects = New List(Of ICovSubscribableObject)

			' Re-checks every registered pair when the control asks for error evaluation, not only
			' after an edit; Dispose removes this subscription.
			AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
		End Sub

		Public Overrides Sub Dispose()
			' A second Dispose call does nothing, so handlers are not removed twice and the base
			' Dispose runs only once.
			If Not IsDisposed Then
				RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

				For Each covSubscribableObject As ICovSubscribableObject In m_RegisteredCovSubscribableObjects
					' Null checks match those made at registration, where a missing property got
					' no handler.
					If covSubscribableObject.CovMinSendTime IsNot Nothing Then
						RemoveHandler covSubscribableObject.CovMinSendTime.ValueChanged, AddressOf OnValueChanged
					End If

					If covSubscribableObject.CovPeriod IsNot Nothing Then
						RemoveHandler covSubscribableObject.CovPeriod.ValueChanged, AddressOf OnValueChanged
					End If
				Next

				MyBase.Dispose()
			End If
		End Sub

		''' <summary>
		''' Serves only as a hook to find owners of CovMinSendTime; it never asks to change the
		''' editor.
		''' </summary>
		Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
			'Will trigger cov values re-validation only if property owner can handle cov
			If prop.Name.Equals("CovMinSendTime") AndAlso TypeOf prop.Owner Is ICovSubscribableObject Then
                ' Without this guard, a repeated call for the same owner would attach
                ' OnValueChanged again and run validation twice per change.
                If Not m_RegisteredCovSubscribableObjects.Contains(prop.Owner) Then
                    m_RegisteredCovSubscribableObjects.Add(prop.Owner)

                    Dim covSubscribableObject As ICovSubscribableObject = prop.Owner

                    'Attach cov min/max re-evaluation to value changed events
                    If covSubscribableObject.CovMinSendTime IsNot Nothing Then AddHandler covSubscribableObject.CovMinSendTime.ValueChanged, AddressOf OnValueChanged
                    ' Both properties share one handler, so editing either side of the pair
                    ' re-checks the pair as a whole.
                    If covSubscribableObject.CovPeriod IsNot Nothing Then AddHandler covSubscribableObject.CovPeriod.ValueChanged, AddressOf OnValueChanged
                End If
            End If

			' Returns False even after registering, so the editor is left unchanged.
			Return False
		End Function

		Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
			'Nothing to do
		End Sub

		Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
			For Each covSubscribableObject As ICovSubscribableObject In m_RegisteredCovSubscribableObjects
				CheckErrors(covSubscribableObject)
			Next
		End Sub

		Private Sub OnValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
			' Validation runs only for owners in the registered list.
			If m_RegisteredCovSubscribableObjects.Contains(e.Property.Owner) Then
				CheckErrors(e.Property.Owner)
			End If
		End Sub

		Private Sub CheckErrors(ByVal covSubscribableObject As ICovSubscribableObject)
			' CovMinSendTime is passed first and CovPeriod second, together with the dynamic UI
			' control.
			PairNumericPropertiesValidationHelper.CheckPropertiesErrors(covSubscribableObject.CovMinSendTime, covSubscribableObject.CovPeriod, DynamicUIControl)
		End Sub
	End Class
End Namespace
