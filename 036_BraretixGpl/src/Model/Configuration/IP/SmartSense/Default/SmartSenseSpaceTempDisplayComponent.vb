' Describes a serializable space-temperature display component: a temperature value reference,
' decimal precision, unit mode, dual Fahrenheit/Celsius units and an increment choice. Properties
' are registered by name in InitializeProperties and each getter fetches its entry by that same
' name. After initialization and after deserialization, the unit sub-properties are hidden and
' Increment's choices and editability are set from Precision. A later change to Precision redoes
' only the Increment part. Increment choices come from a shared step table scaled by the current
' precision.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.SmartSense
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Model.Configuration.IP.SmartSense.Default

	<Serializable()>
	Public Class SmartSenseSpaceTempDisplayComponent
		Inherits SmartSenseDisplayComponent

		''' <summary>
		''' Used by the parameterless constructor and returned as the default display name.
		''' </summary>
		Public Const DefaultComponentName As String = "Space Temperature Display"

#Region "Increment Steps"

		''' <summary>
		''' Maps increment keys to multipliers; only the entries with values 1, 5 and 10 (keys 0, 5
		''' and 7) are offered as increment choices.
		''' </summary>
		<NonSerialized()>
		Private Shared _IncrementSteps As New Dictionary(Of Integer, Double) From {{0, 1}, {1, 1.25}, {2, 2}, {3, 2.5}, {4, 3.33}, {5, 5}, _
				{6, 6.66}, {7, 10}, {8, 12.5}, {9, 20}, {10, 25}, {11, 33.33}, {12, 50}, {13, 66.66}, {14, 100}}

#End Region


#Region "Properties & Members"

		<Category("Display value")>
		<MergeInParent(True)>
		<Braretix.Shared.Properties.XmlElementName("")>
		Public ReadOnly Property DisplayValue() As GenericProperty(Of SmartSenseEntityValueHolder)
			Get
				' Each getter casts the entry registered under the same name in
				' InitializeProperties, so renaming one side alone breaks the cast or lookup.
				Return DirectCast(Properties("DisplayValue"), GenericProperty(Of SmartSenseEntityValueHolder))
			End Get
		End Property

		''' <summary>
		''' Offered choices come from OnQuerySmartSenseComponentPrecision, which limits them to enum
		''' keys 0 and 1.
		''' </summary>
		<Browsable(False)>
		<Category("Format")>
		<DisplayName("Decimals")>
		<CustomEnumProviderAttribute("OnQuerySmartSenseComponentPrecision", False, True)>
		<DefaultValue(1)>
		<ValueRepresentationAttribute(ValueRepresentation.Text)>
		<OperationalAttribute(False, PropertyOperationState.Disabled)>
		Public ReadOnly Property Precision() As GenericProperty(Of Integer)
			Get
				Return DirectCast(Properties("Precision"), GenericProperty(Of Integer))
			End Get
		End Property

		<Category("Format")>
		<DisplayName("Unit mode")>
		<DefaultValue(2)>
		<OperationalAttribute(False, PropertyOperationState.Hidden)>
		Public ReadOnly Property UnitMode() As GenericProperty(Of SmartSenseUnitMode)
			Get
				Return DirectCast(Properties("UnitMode"), GenericProperty(Of SmartSenseUnitMode))
			End Get
		End Property

		<Category("Format")>
		<MergeInParent(True)>
		<Braretix.Shared.Properties.XmlElementName("")>
		Public ReadOnly Property Units() As GenericProperty(Of SmartSenseUnit)
			Get
				Return DirectCast(Properties("Units"), GenericProperty(Of SmartSenseUnit))
			End Get
		End Property

		''' <summary>
		''' The stored value is a key of _IncrementSteps, not the step itself; the choices and
		''' editability are replaced by UpdateIncrementValueAttributes whenever Precision is
		''' applied.
		''' </summary>
		<Category("Format")>
		<DisplayName("Precision")>
		<CustomEnumProviderAttribute("OnQuerySmartSenseComponentIncrement", False, True)>
		<ValueRepresentationAttribute(ValueRepresentation.Text)>
		<DefaultValue(5)>
		Public ReadOnly Property Increment() As GenericProperty(Of Integer)
			Get
				Return DirectCast(Properties("Increment"), GenericProperty(Of Integer))
			End Get
		End Property

#End Region


#Region " Constructor "

		Public Sub New()
			MyClass.New(DefaultComponentName)
		End Sub

		Public Sub New(ByVal name As String)
			MyBase.New(name)
		End Sub

		''' <summary>
		''' Attributes that are not serialized are reapplied in OnDeserializationProcessCompleted.
		''' </summary>
		Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region


#Region " Properties & Members Initialization "

		Protected Overrides Sub InitializeProperties()

			MyBase.InitializeProperties()

			Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "DisplayValue", New SmartSenseEntityValueHolder("Temperature", _
					SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "TemperatureMetricValueTemplate", _
					"TemperatureUSValueTemplate")))


			Me.AddProperty(New GenericProperty(Of Integer)(Me, "Precision"))
			Me.AddProperty(New GenericProperty(Of SmartSenseUnitMode)(Me, "UnitMode"))
			' Units default to a dual unit built from degrees Fahrenheit and degrees Celsius.
			Me.AddProperty(New GenericProperty(Of SmartSenseUnit)(Me, "Units", New SmartSenseDualUnit(EngineeringUnits.DegreeFahrenheit, _
					EngineeringUnits.DegreeCelsius)))
			Me.AddProperty(New GenericProperty(Of Integer)(Me, "Increment"))

			' Runs after every property is added because the helpers read Units, Precision and
			' Increment.
			UpdateConfigurationAttributes()
			Me.Save()

		End Sub

		Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)

			Try

				' Disable any processing that may occur during property changing events during the component initialization after object
				' deserialization.
				ManualChange = True
				UpdateConfigurationAttributes()
				Me.Save()

			Finally

				' Reset in Finally so that a failure in the update still clears the flag and still
				' runs the base completion.
				ManualChange = False
				MyBase.OnDeserializationProcessCompleted(context)

			End Try

		End Sub

		''' <summary>
		''' Properties are matched by reference through Select Case True, and ManualChange stays
		''' True only while a handled change is processed; the base handler runs for every change.
		''' </summary>
		Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)

			If ShouldHandleChange(e) Then

				ManualChange = True

				Try

					Select Case True

						Case e.Property Is Precision
							OnPrecisionChanged(e)
					End Select


				Finally

					ManualChange = False

				End Try
			End If

			MyBase.OnPropertyChanged(e)

		End Sub

		Protected Overridable Sub OnPrecisionChanged(e As PropertyValueChangedEventArgs)

			UpdateIncrementValueAttributes()

		End Sub

#End Region


#Region " Initialization Helpers "

		Private Sub UpdateConfigurationAttributes()

			UpdateUnitsAttributes()
			UpdateIncrementValueAttributes()

		End Sub

		Private Sub UpdateUnitsAttributes()

			If Not Units Is Nothing AndAlso TypeOf Units.Value Is SmartSenseDualUnit Then
				DirectCast(Units.Value, SmartSenseDualUnit).UsUnit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Hidden))
				DirectCast(Units.Value, SmartSenseDualUnit).SiUnit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Hidden))
			End If

		End Sub

		Private Sub UpdateIncrementValueAttributes()

			If Not Increment Is Nothing Then

				' With Auto precision the increment list is empty and the property is read-only;
				' any fixed precision offers the scaled steps and makes the property editable.
				If Precision.Value = SmartSensePrecision.Auto Then

					Increment.AddAttribute(New CustomEnumProviderAttribute(Function() OnQuerySmartSenseComponentIncrement(), False))
					Increment.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))

				Else

					Increment.AddAttribute(New CustomEnumProviderAttribute(Function() OnQuerySmartSenseComponentIncrement(), True))
					Increment.AddAttribute(New OperationalAttribute(True))

				End If

			End If

		End Sub

#End Region


#Region " SmartSenseComponent Implementation "

		Protected Overrides Function GetDefaultNameToDisplay() As String
			Return DefaultComponentName
		End Function

		''' <summary>
		''' The list is built once and cached in m_ComponentPrecisions, keeping only enum members
		''' with keys 0 and 1; each call returns a new list so callers cannot change the cache.
		''' </summary>
		Protected Overrides Function OnQuerySmartSenseComponentPrecision() As List(Of PropertyEnumMember)

			If Not m_ComponentPrecisions Is Nothing Then
				Return New List(Of PropertyEnumMember)(m_ComponentPrecisions)
			Else

				Dim precisions As New List(Of PropertyEnumMember)()

				For Each a As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(GetType(SmartSensePrecision))
					Select Case a.Key
						Case 0, 1
							precisions.Add(New PropertyEnumMember(a.Key, a.Value))
					End Select
				Next

				m_ComponentPrecisions = New List(Of PropertyEnumMember)(precisions)

				Return precisions

			End If

		End Function

		''' <summary>
		''' Each kept step is scaled by 10^-Precision and formatted with CStr: precision 1 gives
		''' "0.1" (key 0), "0.5" (key 5) and "1" (key 7), while precision 2 gives "0.01", "0.05" and
		''' "0.1". Auto returns an empty list.
		''' </summary>
		Protected Function OnQuerySmartSenseComponentIncrement() As List(Of PropertyEnumMember)

			Dim thisIncrValues As New List(Of PropertyEnumMember)()

			If Precision.Value <> SmartSensePrecision.Auto Then

				For Each m As KeyValuePair(Of Integer, Double) In _IncrementSteps
					If m.Value = 1 OrElse m.Value = 5 OrElse m.Value = 10 Then
						Dim Increment = CStr(1 / Math.Pow(10, Precision.Value) * m.Value)
						thisIncrValues.Add(New PropertyEnumMember(m.Key, Increment))
					End If
				Next

			End If

			Return thisIncrValues

		End Function

#End Region

	End Class

End Namespace
