' Keeps the simple SmartSense configuration resource's own settings in step with the values it
' points at. Value-created events on the setpoint, setpoint feedback and fan speed holders copy a
' new user-configurable value's properties into the resource. Changes to a setpoint value's
' limits, default or null support, or to a fan value's null support, are pushed back into the
' matching resource settings. The class also builds the choices offered for setpoint increments
' and fan speed modes and refuses device configuration when the device is not configurable. It
' adds group definition and custom action holders to the indirect value holders.
Imports System.Reflection
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Resources = Braretix.Gpl.Resources.Properties.Resources
Imports System.ComponentModel
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Gpl.Model.Configuration.ModuleVariable
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Platforms
Imports System.Windows.Forms

Namespace Model.Configuration.IP.SmartSense.Default

Partial Public Class SmartSenseSimpleConfigurationResource
	Inherits SmartSenseConfigurationResource

	Private Enum ConfigurationAction As Integer
		Reset = 0
		Assign = 1
	End Enum

#Region "Temperature Setpoint events handling"

	 ''' <summary>
	 ''' Only numeric values the user may configure are copied, and nothing happens while a new
	 ''' resource is being initialized.
	 ''' </summary>
	 Protected Overridable Sub OnTemperatureSetpointValueValueCreated(ByVal sender As Object, ByVal e As SmartSenseValueEventArgs)
        Dim temperatureValue = TryCast(e.Value, SmartSenseNumericValue)
        If temperatureValue IsNot Nothing AndAlso temperatureValue.IsConfigurableByUser AndAlso Not InitializingNewResource Then
            UpdateTemperatureSetpointValueProperties(temperatureValue)
        End If
    End Sub

#End Region

#Region "Temperature Setpoint Feedback events handling"

    ''' <summary>
    ''' Removing before adding keeps repeated refreshes from attaching the handler twice to the same
    ''' holder.
    ''' </summary>
    Private Sub RefreshTemperatureSetpointFeedbackValueEventHandlers()
        UnregisterTemperatureSetpointFeedbackValueEventHandlers(TemperatureSetpointFeedbackValue.Value)
        RegisterTemperatureSetpointFeedbackValueEventHandlers(TemperatureSetpointFeedbackValue.Value)
    End Sub

    Private Sub RegisterTemperatureSetpointFeedbackValueEventHandlers(ByVal valueHolder As SmartSenseValueHolder)
        AddHandler valueHolder.ValueCreated, AddressOf OnTemperatureSetpointFeedbackValueValueCreated
    End Sub

    Private Sub UnregisterTemperatureSetpointFeedbackValueEventHandlers(ByVal valueHolder As SmartSenseValueHolder)
        RemoveHandler valueHolder.ValueCreated, AddressOf OnTemperatureSetpointFeedbackValueValueCreated
    End Sub

    ''' <summary>
    ''' Same filter as the setpoint handler, feeding the setpoint feedback properties instead.
    ''' </summary>
    Protected Overridable Sub OnTemperatureSetpointFeedbackValueValueCreated(ByVal sender As Object, ByVal e As SmartSenseValueEventArgs)
        Dim temperatureFeedbackValue = TryCast(e.Value, SmartSenseNumericValue)
        If temperatureFeedbackValue IsNot Nothing AndAlso temperatureFeedbackValue.IsConfigurableByUser AndAlso Not InitializingNewResource Then
            UpdateTemperatureSetpointFeedbackValueProperties(temperatureFeedbackValue)
        End If
    End Sub

#End Region

#Region "FanSpeedAnalogValue events handling"

    ''' <summary>
    ''' Same remove-then-add pattern, applied to the fan speed holder.
    ''' </summary>
    Private Sub RefreshFanSpeedAnalogValueEventHandlers()
        UnregisterFanSpeedAnalogValueEventHandlers(FanSpeedAnalogValue.Value)
        RegisterFanSpeedAnalogValueEventHandlers(FanSpeedAnalogValue.Value)
    End Sub

    Private Sub RegisterFanSpeedAnalogValueEventHandlers(ByVal valueHolder As SmartSenseValueHolder)
        AddHandler valueHolder.ValueCreated, AddressOf OnFanSpeedAnalogValueValueCreated
    End Sub

    Private Sub UnregisterFanSpeedAnalogValueEventHandlers(ByVal valueHolder As SmartSenseValueHolder)
        RemoveHandler valueHolder.ValueCreated, AddressOf OnFanSpeedAnalogValueValueCreated
    End Sub

    ''' <summary>
    ''' Copies only user-configurable numeric values; no InitializingNewResource check is made here.
    ''' </summary>
    Protected Overridable Sub OnFanSpeedAnalogValueValueCreated(ByVal sender As Object, ByVal e As SmartSenseValueEventArgs)
        Dim fanSpeedFeedbackValue = TryCast(e.Value, SmartSenseNumericValue)
        If fanSpeedFeedbackValue IsNot Nothing AndAlso fanSpeedFeedbackValue.IsConfigurableByUser Then
            UpdateFanSpeedAnalogValueProperties(fanSpeedFeedbackValue)
        End If
    End Sub

#End Region

#Region "Methods"


#Region "IConfiguredDevice methods"

    Public Overrides Function ConfigureDeviceAsync(ByVal platform As Platform) As ConfigureDeviceTask
        ' Returns Nothing instead of a task when the device is not configurable, so callers must
        ' handle a missing task.
        If Not Me.IsDeviceConfigurable Then
            Return Nothing
        End If

        Return MyBase.ConfigureDeviceAsync(platform)
    End Function

#End Region

    Protected Function OnQueryTemperatureSetpoinIncrements() As List(Of PropertyEnumMember)
        Dim members As New List(Of PropertyEnumMember)
        ' Only steps of 1, 5 or 10 are offered, each scaled by the temperature precision: with
        ' precision 1 the factor is 1/10^1 = 0.1, so the choices read 0.1, 0.5 and 1, while each
        ' keeps its dictionary key.
        For Each kvp As KeyValuePair(Of Integer, Double) In _IncrementSteps
            If kvp.Value = 1 OrElse kvp.Value = 5 OrElse kvp.Value = 10 Then
                Dim value As Double = (1 / Math.Pow(10, Me.TemperaturePrecision.Value)) * kvp.Value
                members.Add(New PropertyEnumMember(kvp.Key, Convert.ToString(value)))
            End If
        Next
        Return members
    End Function

    Public Function GetTemperatureSetpointIncrementValue() As Single
        Dim incrementStep As Double = 0
        ' Looks up the selected increment key: with precision 2 and a step of 5 the result is 0.01
        ' * 5 = 0.05, and an unknown key gives 0.
        If _IncrementSteps.TryGetValue(Me.TemperatureSetpointIncrement.Value, incrementStep) Then
            Return (1 / Math.Pow(10, Me.TemperaturePrecision.Value)) * incrementStep
        Else
            Return 0
        End If
    End Function

    Protected Function OnQueryFanSpeedModes() As List(Of PropertyEnumMember)
        Dim members As New List(Of PropertyEnumMember)
        ' Manual on/off comes first and only when supported; Auto and Manual are always offered,
        ' in that order.
        If Me.IsFanSpeedModeSupportOnOff() Then
            members.Add(New PropertyEnumMember(SmartSenseFanSpeedMode.ManualOnOff, EnumTools.GetEnumMemberDescription(GetType(SmartSenseFanSpeedMode), SmartSenseFanSpeedMode.ManualOnOff)))
        End If
        members.Add(New PropertyEnumMember(SmartSenseFanSpeedMode.Auto, EnumTools.GetEnumMemberDescription(GetType(SmartSenseFanSpeedMode), SmartSenseFanSpeedMode.Auto)))
        members.Add(New PropertyEnumMember(SmartSenseFanSpeedMode.Manual, EnumTools.GetEnumMemberDescription(GetType(SmartSenseFanSpeedMode), SmartSenseFanSpeedMode.Manual)))
        Return members
    End Function

#Region "Value behavior methods"

    Protected Overrides Sub OnValuePropertyChanged(ByVal sender As Object, ByVal e As SmartSenseValuePropertyChangedEventArgs)
        MyBase.OnValuePropertyChanged(sender, e)

        If ShouldHandleChange(e) Then

            ' The flag stays set while the updates below run and is cleared in Finally, which also
            ' runs on each early Return.
            m_ManualChange = True
            Try
                Select Case True

                    ' Cases are tested in order and values are matched by reference, so a value
                    ' that is both the setpoint value and the fan value is handled only as the
                    ' setpoint.
                    Case TemperatureSetpointValue IsNot Nothing AndAlso TemperatureSetpointValue.Value.GetValue Is e.Value
                        Dim temperatureValue = TryCast(e.Value, SmartSenseNumericValue)
                        ' Changes are passed on only when the setpoint holder is the value's sole
                        ' user; a value shared with other users leaves the resource settings
                        ' alone.
                        If temperatureValue IsNot Nothing _
                            AndAlso temperatureValue.ValueUsers.Count = 1 _
                            AndAlso temperatureValue.ValueUsers(0) Is TemperatureSetpointValue.Value Then

                            Select Case True

                                Case e.Property Is temperatureValue.SupportNullValue
                                    UpdateTemperatureSetpointSupportAutoModeValue(temperatureValue.SupportNullValue.Value)
                                    Return

                                Case e.Property Is temperatureValue.Minimum
                                    ' In Absolute mode the minimum becomes the range minimum; in
                                    ' any other mode both the minimum and the maximum feed the
                                    ' same relative limit value.
                                    If TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                                        UpdateTemperatureSetpointLimitRangeMinValue(temperatureValue.Minimum.Value)
                                    Else
                                        UpdateTemperatureSetpointLimitRelativeValue(temperatureValue.Minimum.Value)
                                    End If
                                    Return

                                Case e.Property Is temperatureValue.Maximum
                                    If TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                                        UpdateTemperatureSetpointLimitRangeMaxValue(temperatureValue.Maximum.Value)
                                    Else
                                        UpdateTemperatureSetpointLimitRelativeValue(temperatureValue.Maximum.Value)
                                    End If
                                    Return

                                Case e.Property Is temperatureValue.DefaultValue
                                    ' The default value is copied only in Absolute mode.
                                    If TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                                        UpdateTemperatureSetpointDefaultValue(temperatureValue.DefaultValue.Value)
                                    End If
                                    Return
                            End Select
                        End If


                    Case FanSpeedAnalogValue IsNot Nothing AndAlso FanSpeedAnalogValue.Value.GetValue Is e.Value
                        Dim fanSpeedAnalogValue = TryCast(e.Value, SmartSenseNumericValue)
                        ' For the fan value only a change of null support is passed on, and again
                        ' only when the fan holder is its sole user.
                        If fanSpeedAnalogValue IsNot Nothing _
                            AndAlso fanSpeedAnalogValue.ValueUsers.Count = 1 _
                            AndAlso fanSpeedAnalogValue.ValueUsers(0) Is Me.FanSpeedAnalogValue.Value _
                            AndAlso e.Property Is fanSpeedAnalogValue.SupportNullValue Then
                            UpdateFanSpeedSupportAutoModeValue(fanSpeedAnalogValue.SupportNullValue.Value)
                        End If
                End Select
            Finally
                m_ManualChange = False
            End Try
        End If
    End Sub

    ''' <summary>
	''' Removes and unregisters the auto value of a value holder that no longer uses the value
    ''' </summary>
	Protected Overrides Sub OnValueUserRemoved(ByVal sender As Object, ByVal e As SmartSenseValueUserRemovedEventArgs)
        MyBase.OnValueUserRemoved(sender, e)

		Dim valueHolder = TryCast(e.User, SmartSenseEntityValueHolder)
		If valueHolder IsNot Nothing Then
			' The auto value is removed only when the index recorded for this holder matches the
			' value being dropped, so a holder that registered a different auto value keeps it.
			If GetValueHolderAutoValueRegistrationInfosIndex(valueHolder) = e.Value.Index Then
				TryRemoveAndUnregisterAutoValue(e.Value.Index, valueHolder)
			End If
		End If
	End Sub

#End Region

#Region "Indirect value holders"

	''' <summary>
	''' Override to get all the indirect value holders this module config holds
	''' </summary>
	Protected Overrides Function GetIndirectValueHolders() As System.Collections.Generic.List(Of SmartSenseValueHolder)
		Dim baseHolders As _
		   List(Of SmartSenseValueHolder) = MyBase.GetIndirectValueHolders()

		' Base holders come first, then group definition holders, then custom action holders; the
		' list returned by the base is extended in place.
		baseHolders.AddRange(Me.GetGroupDefinitionValueHolders())
		baseHolders.AddRange(Me.GetCustomActionValueHolders())

		Return baseHolders
	End Function

	''' <summary>
	''' Returns all the dynamic holders in the GroupDefinitionList Collections
	''' </summary>
	Protected Function GetGroupDefinitionValueHolders() As List(Of SmartSenseValueHolder)
		Dim holders As New List(Of SmartSenseValueHolder)

		For Each container In MyBase.GetGroupDefinitionHolders()
			Dim groupDefinition = _
			   container.GetGroupDefinition()

			' Containers without a group definition are skipped.
			If groupDefinition IsNot Nothing Then
				holders.AddRange( _
				   groupDefinition.GetValueHolders(True))
			End If

		Next

		Return holders
	End Function

	''' <summary>
	''' Returns all the dynamic holders in the CustomAction List
	''' </summary>
	Protected Function GetCustomActionValueHolders() As List(Of SmartSenseValueHolder)
		Dim holders As New List(Of SmartSenseValueHolder)

		For Each container In MyBase.GetCustomActionHolders()
			Dim customAction = _
			   container.GetCustomAction()

			' Containers without a custom action add nothing.
			If customAction IsNot Nothing Then
				holders.AddRange( _
				   customAction.GetValueHolders(True))
			End If
		Next

		Return holders
	End Function

#End Region

#End Region

End Class
End Namespace
