' Describes a numeric SmartSense value with six settings: range use, low and high limits, null
' support, unit and default value. Each setting is stored as a named GenericProperty in the
' inherited Properties collection and read back through a typed accessor. Edits arrive in
' OnPropertyChanged, which sends each relevant change to a handler that rebuilds the Operational
' and Range attributes of the settings that depend on it. UpdateConfigurationAttributes rebuilds
' those attributes for all six settings at once.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
	''' <summary>
	''' Numeric value section to handle range
	''' </summary>
	<Serializable(), XmlElementName("Value"), Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(SmartSenseNumericValueXmlWriter))>
	Public Class SmartSenseNumericValue
		Inherits SmartSenseValue

#Region "UseRange Property"

		<Category("Range Management"), DisplayName("Use range")>
		<DefaultValue(False)>
		<XmlVisibleAttribute(False)>
		<BindableProperty(False)>
		Public ReadOnly Property UseRange As GenericProperty(Of [Boolean])
			Get
				' The cast works only because InitializeProperties registers a GenericProperty(Of
				' Boolean) under this same NameOf key; changing either the type or the key on one
				' side alone makes this cast throw.
				Return CType(Me.Properties(NameOf(UseRange)), GenericProperty(Of [Boolean]))
			End Get
		End Property

#End Region

#Region "Minimum Property"

		''' <summary>
		''' Starts Disabled to match what UpdateMinimumAttributes gives a user-configurable value
		''' while UseRange keeps its default of False.
		''' </summary>
		<Category("Range Management")>
		<DefaultValue(0), Range(Double.NegativeInfinity, Double.PositiveInfinity)>
		<Operational(False, PropertyOperationState.Disabled), XmlRepresentation(XmlRepresentation.Element), XmlElementName("LowLimit")>
		<BindableProperty(False)>
		Public ReadOnly Property Minimum As GenericProperty(Of System.Double)
			Get
				Return CType(Me.Properties(NameOf(Minimum)), GenericProperty(Of System.Double))
			End Get
		End Property

#End Region

#Region "Maximum Property"

		<Category("Range Management")>
		<DefaultValue(2147483647), Range(Double.NegativeInfinity, Double.PositiveInfinity)>
		<Operational(False, PropertyOperationState.Disabled), XmlRepresentation(XmlRepresentation.Element), XmlElementName("HighLimit")>
		<BindableProperty(False)>
		Public ReadOnly Property Maximum As GenericProperty(Of System.Double)
			Get
				Return CType(Me.Properties(NameOf(Maximum)), GenericProperty(Of System.Double))
			End Get
		End Property

#End Region

#Region "SupportNullValue Property"

		<Category("Configuration"), DisplayName("Support null value")>
		<DefaultValue(True)>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementName("AllowNull")>
		<BindableProperty(False)>
		Public ReadOnly Property SupportNullValue As GenericProperty(Of [Boolean])
			Get
				Return CType(Me.Properties(NameOf(SupportNullValue)), GenericProperty(Of [Boolean]))
			End Get
		End Property

#End Region

#Region "Unit Property"

		<Category("Configuration"), DisplayName("Value unit")>
		<DefaultValue(95)>
		<XmlRepresentation(XmlRepresentation.Element), ValueRepresentation(ValueRepresentation.Element)>
		<BindableProperty(False)>
		Public ReadOnly Property Unit As GenericProperty(Of Network.Data.Units.EngineeringUnits)
			Get
				Return CType(Me.Properties(NameOf(Unit)), GenericProperty(Of Network.Data.Units.EngineeringUnits))
			End Get
		End Property

#End Region

#Region "DefaultValue Property"

		''' <summary>
		''' NaN is the declared default, so a fresh value carries no usable number until one is set.
		''' </summary>
		<Category("Configuration"), DisplayName("Default value")>
		<DefaultValue(Double.NaN)>
		<XmlRepresentation(XmlRepresentation.Element)>
		<BindableProperty(False)>
		Public ReadOnly Property DefaultValue As GenericProperty(Of System.Double)
			Get
				Return CType(Me.Properties(NameOf(DefaultValue)), GenericProperty(Of System.Double))
			End Get
		End Property

#End Region

#Region "Type"

		Public Overrides ReadOnly Property Type As SmartSenseValueType
			Get
				Return SmartSenseValueType.Numeric
			End Get
		End Property

#End Region

#Region "Ctors"

		Public Sub New(index As Integer)
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Deserialization constructor; changes raised while InDeserializationProcess is set are
		''' ignored by ShouldHandleChange.
		''' </summary>
		Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			Me.AddProperty(New GenericProperty(Of System.Boolean)(Me, NameOf(UseRange)))
			Me.AddProperty(New GenericProperty(Of System.Double)(Me, NameOf(Minimum)))
			Me.AddProperty(New GenericProperty(Of System.Double)(Me, NameOf(Maximum)))
			Me.AddProperty(New GenericProperty(Of System.Boolean)(Me, NameOf(SupportNullValue)))
			Me.AddProperty(New GenericProperty(Of Network.Data.Units.EngineeringUnits)(Me, NameOf(Unit)))
			Me.AddProperty(New GenericProperty(Of System.Double)(Me, NameOf(DefaultValue)))
			' Runs only after all six entries have been added, so they are all present when Save
			' is called.
			Me.Save()
		End Sub

		''' <summary>
		''' Skips three cases: a handler is already running, the value did not change, or the object
		''' is being deserialized. Equals compares the boxed values, so setting a NaN default to NaN
		''' again counts as unchanged.
		''' </summary>
		Private Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
			If Me.ManualChange Then Return False
			If Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then Return False
			If Me.InDeserializationProcess Then Return False
			Return True
		End Function

		Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
			If Me.ShouldHandleChange(e) Then
				Try
					' Any property change raised by a handler comes back here and fails
					' ShouldHandleChange, so it is not handled a second time. Finally clears the
					' flag even if a handler throws, so later edits are not silently ignored.
					Me.ManualChange = True
					' Matches on object identity with the registered properties; changes to Unit
					' or DefaultValue match no case and only reach the base class.
					Select Case True
						Case e.RootEvent.Property Is UseRange : Me.HandleUseRangeChange()
						Case e.RootEvent.Property Is Minimum : Me.HandleMinimumChange()
						Case e.RootEvent.Property Is Maximum : Me.HandleMaximumChange()
						Case e.RootEvent.Property Is SupportNullValue : Me.HandleSupportNullValueChange()
					End Select
				Finally
					Me.ManualChange = False
				End Try
			End If
			' Called whether or not the change was handled here, so the base class sees every
			' change.
			MyBase.OnPropertyChanged(e)
		End Sub

		''' <summary>
		''' Turning the range on or off decides whether Minimum and Maximum can be edited and which
		''' bounds DefaultValue must respect.
		''' </summary>
		Private Sub HandleUseRangeChange()
			Me.UpdateMinimumAttributes()
			Me.UpdateMaximumAttributes()
			Me.UpdateDefaultValueAttributes()
		End Sub

		''' <summary>
		''' A new low limit only moves the lower bound of DefaultValue's RangeAttribute.
		''' </summary>
		Private Sub HandleMinimumChange()
			Me.UpdateDefaultValueAttributes()
		End Sub

		Private Sub HandleMaximumChange()
			Me.UpdateDefaultValueAttributes()
		End Sub

		''' <summary>
		''' The null flag is passed into DefaultValue's RangeAttribute, so that attribute is
		''' rebuilt.
		''' </summary>
		Private Sub HandleSupportNullValueChange()
			Me.UpdateDefaultValueAttributes()
		End Sub

		Protected Overrides Sub UpdateConfigurationAttributes()
			MyBase.UpdateConfigurationAttributes()
			Me.UpdateUseRangeAttributes()
			Me.UpdateMinimumAttributes()
			Me.UpdateMaximumAttributes()
			Me.UpdateSupportNullValueAttributes()
			Me.UpdateUnitAttributes()
			Me.UpdateDefaultValueAttributes()
		End Sub

		Protected Overridable Sub UpdateUseRangeAttributes()
			If Me.UseRange IsNot Nothing Then
				' Each Update method removes the old OperationalAttribute before adding a new one,
				' so a property never ends up with two.
				Me.UseRange.RemoveAttribute(Of OperationalAttribute)()
				If Me.IsConfigurableByUser Then
					Me.UseRange.AddAttribute(New OperationalAttribute(True))
				Else
					Me.UseRange.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
				End If
			End If
		End Sub

		''' <summary>
		''' Three outcomes: ReadOnly if the value is not user-configurable, Disabled if it is
		''' configurable but UseRange is off, otherwise editable. UseRange.Value is read without a
		''' Nothing check.
		''' </summary>
		Protected Overridable Sub UpdateMinimumAttributes()
			If Me.Minimum IsNot Nothing Then
				Me.Minimum.RemoveAttribute(Of OperationalAttribute)()
				If Me.IsConfigurableByUser Then
					If Me.UseRange.Value Then
						Me.Minimum.AddAttribute(New OperationalAttribute(True))
					Else
						Me.Minimum.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
					End If
				Else
					Me.Minimum.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
				End If
			End If
		End Sub

		Protected Overridable Sub UpdateMaximumAttributes()
			If Me.Maximum IsNot Nothing Then
				Me.Maximum.RemoveAttribute(Of OperationalAttribute)()
				If Me.IsConfigurableByUser Then
					If Me.UseRange.Value Then
						Me.Maximum.AddAttribute(New OperationalAttribute(True))
					Else
						Me.Maximum.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
					End If
				Else
					Me.Maximum.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
				End If
			End If
		End Sub

		Protected Overridable Sub UpdateSupportNullValueAttributes()
			If Me.SupportNullValue IsNot Nothing Then
				Me.SupportNullValue.RemoveAttribute(Of OperationalAttribute)()
				If Me.IsConfigurableByUser Then
					Me.SupportNullValue.AddAttribute(New OperationalAttribute(True))
				Else
					Me.SupportNullValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
				End If
			End If
		End Sub

		''' <summary>
		''' Unlike the other settings, Unit gets no explicit ReadOnly state; it only gets
		''' OperationalAttribute(False) when the value is not configurable.
		''' </summary>
		Protected Overridable Sub UpdateUnitAttributes()
			If Me.Unit IsNot Nothing Then
				Me.Unit.RemoveAttribute(Of OperationalAttribute)()
				Me.Unit.AddAttribute(New OperationalAttribute(Me.IsConfigurableByUser))
			End If
		End Sub

		''' <summary>
		''' Rebuilds the allowed range of the default value. Example: with UseRange on, Minimum 0,
		''' Maximum 100 and nulls allowed, the result is Range(0, 100, True); with UseRange off, the
		''' bounds widen to Double.MinValue..Double.MaxValue.
		''' </summary>
		Protected Overridable Sub UpdateDefaultValueAttributes()
			If Me.DefaultValue IsNot Nothing Then
				Me.DefaultValue.RemoveAttribute(Of OperationalAttribute)()
				Me.DefaultValue.AddAttribute(New OperationalAttribute(Me.IsConfigurableByUser))
				Dim rangeAttr = Me.DefaultValue.GetAttribute(Of RangeAttribute)()
				' The old RangeAttribute is removed first so the new bounds replace it rather than
				' sit beside it.
				If rangeAttr IsNot Nothing Then Me.DefaultValue.RemoveAttribute(rangeAttr)
				If Me.UseRange.Value Then
					rangeAttr = New RangeAttribute(Me.Minimum.Value, Me.Maximum.Value, Me.SupportNullValue.Value)
				Else
					rangeAttr = New RangeAttribute(Double.MinValue, Double.MaxValue, Me.SupportNullValue.Value)
				End If
				Me.DefaultValue.AddAttribute(rangeAttr)
			End If
		End Sub

	End Class
End Namespace
