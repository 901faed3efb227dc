' Models an analog alarm that adds a pair of limit-enable flags, high and low limit values and a
' deadband to the base alarm, and keeps whether each can be edited in step with the alarm's
' Enabled value. InitializeProperties inserts the new properties after the inhibit property. Every
' property change passes through OnPropertyChanged, which calls
' UpdateConfigurationAfterLimitEnableChanged or UpdateLimitValueLimitEnableChanged before the base
' class sees the event. The limit value attributes depend on both Enabled and the matching flag,
' so they are recomputed whenever either side changes. They are recomputed once more when
' deserialization completes, because the update is skipped while it is in progress.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Network.Data

Namespace Configuration.IP
	<Serializable, ObjectXmlReader(GetType(BacnetIPAnalogAlarmXmlReader)), ObjectXmlWriter(GetType(BacnetIPAnalogAlarmXmlWriter))> Public Class BacnetIPAnalogAlarm
		Inherits BacnetIPAlarm
#Region " Properties "

		<DisplayName("Limits enabled")> _
		<[Shared].Properties.XmlElementName("LimitEnable")> _
		<GroupProperties(True)> _
		<OperationalAttribute(False, PropertyOperationState.ReadOnly)> _
		Public ReadOnly Property LimitEnable() As GenericProperty(Of BacnetIPLimitsProperty)
			Get
				Return DirectCast(Properties("LimitEnable"), GenericProperty(Of BacnetIPLimitsProperty))
			End Get
		End Property

		<DisplayName("High limit")> _
		<DefaultValue(0)> _
		<OperationalAttribute(False, PropertyOperationState.ReadOnly)> _
		Public ReadOnly Property HighLimit() As PropertyWithUnits(Of Single)
			Get
				Return DirectCast(Properties("HighLimit"), PropertyWithUnits(Of Single))
			End Get
		End Property

		<DisplayName("Low limit")> _
		<DefaultValue(0)> _
		<OperationalAttribute(False, PropertyOperationState.ReadOnly)> _
		Public ReadOnly Property LowLimit() As PropertyWithUnits(Of Single)
			Get
				Return DirectCast(Properties("LowLimit"), PropertyWithUnits(Of Single))
			End Get
		End Property

		<DisplayName("Deadband")> _
		<DefaultValue(0)> _
		<OperationalAttribute(False, PropertyOperationState.ReadOnly)> _
		Public ReadOnly Property DeadBand() As PropertyWithUnits(Of Single)
			Get
				Return DirectCast(Properties("DeadBand"), PropertyWithUnits(Of Single))
			End Get
		End Property
#End Region
#Region " Construction "
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal name As String)
			MyBase.New(name)
		End Sub
		Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
			MyBase.OnDeserializationProcessCompleted(context)
			' Needed because UpdateLimitValueLimitEnableChanged does nothing while
			' InDeserializationProcess is set, so without this call the limit values would not be
			' reconciled with the loaded flags.
			UpdateLimitValueLimitEnableChanged()
		End Sub
#End Region
#Region " Base class override - Construction "
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			' The four new properties go directly after AlarmInhibitBinaryValue; for example, if
			' it sits at index 5 they take indexes 6 to 9 and any later properties move down by
			' four.
			Dim i As Int32 = MyBase.IndexOfProperty(AlarmInhibitBinaryValue) + 1

			MyBase.InsertProperty(i + 0, New GenericProperty(Of BacnetIPLimitsProperty)(Me, "LimitEnable", New BacnetIPLimitsProperty()))
			MyBase.InsertProperty(i + 1, New PropertyWithUnits(Of Single)(Me, "HighLimit"))
			MyBase.InsertProperty(i + 2, New PropertyWithUnits(Of Single)(Me, "LowLimit"))
            MyBase.InsertProperty(i + 3, New PropertyWithUnits(Of Single)(Me, "DeadBand"))

			LimitEnable.Value.HighLimit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
			LimitEnable.Value.LowLimit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))

			HighLimit.FreezeUnits = True
			LowLimit.FreezeUnits = True
            DeadBand.FreezeUnits = True
        End Sub
#End Region
#Region " Base class override - On property changed "
		Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
			If ShouldHandleChange(e) Then
				Try
					Select Case True
						' A change to the whole LimitEnable container refreshes both the flag
						' attributes and the limit value attributes, while a change to just one
						' nested flag only needs the value attributes refreshed.
						Case e.RootEvent.Property Is LimitEnable
							ManualChange = True
							UpdateConfigurationAfterLimitEnableChanged()

						Case Not LimitEnable Is Nothing AndAlso (e.RootEvent.Property Is LimitEnable.Value.HighLimit OrElse e.RootEvent.Property Is LimitEnable.Value.LowLimit)
							UpdateLimitValueLimitEnableChanged()
					End Select
				Finally
					' Reset in Finally so that an exception during an update cannot leave
					' ManualChange at True; it is also cleared on the flag-only path, where it was
					' never set.
					ManualChange = False
				End Try
			End If
			' The base handler runs after this class has updated its attributes, and it also runs
			' when ShouldHandleChange returns False.
			MyBase.OnPropertyChanged(e)
		End Sub
#End Region
#Region " Specific methods "
		Protected Sub UpdateLimitValueLimitEnableChanged()
			If Not MyBase.InDeserializationProcess AndAlso Not LimitEnable Is Nothing AndAlso Not LimitEnable.Value Is Nothing Then
				UpdateHighLimitAttributes()
				UpdateLowLimitAttributes()
			End If
		End Sub

		Protected Overridable Sub UpdateConfigurationAfterLimitEnableChanged()
			UpdateLimitEnableAttributes()
			UpdateLimitValueLimitEnableChanged()
		End Sub
		''' <summary>
		''' Base work runs first, then the flag and deadband attributes, and the limit values last,
		''' because their result reads both Enabled and the flags.
		''' </summary>
		Protected Overrides Sub UpdateConfigurationAfterEnabledChanged()
			MyBase.UpdateConfigurationAfterEnabledChanged()
			UpdateLimitEnableAttributes()
			UpdateDeadBandAttributes()
			UpdateLimitValueLimitEnableChanged()
		End Sub
		Protected Overridable Sub UpdateLimitEnableAttributes()
			If Not LimitEnable Is Nothing Then
				LimitEnable.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.ReadOnly)))
				LimitEnable.Value.HighLimit.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.ReadOnly)))
				LimitEnable.Value.LowLimit.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.ReadOnly)))
			End If
		End Sub
		Protected Overridable Sub UpdateDeadBandAttributes()
			DeadBand.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.ReadOnly)))
		End Sub
		Protected Overridable Sub UpdateHighLimitAttributes()
			' HighLimit is editable only when both the alarm and its high-limit flag are on; for
			' example, Enabled True with the flag False leaves it read-only.
			HighLimit.AddAttribute(If(Enabled.Value AndAlso LimitEnable.Value.HighLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.ReadOnly)))
		End Sub
		Protected Overridable Sub UpdateLowLimitAttributes()
			LowLimit.AddAttribute(If(Enabled.Value AndAlso LimitEnable.Value.LowLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.ReadOnly)))
		End Sub
#End Region
	End Class
End Namespace
