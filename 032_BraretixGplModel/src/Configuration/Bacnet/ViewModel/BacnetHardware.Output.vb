' A view model for a BACnet hardware output resource. It wraps the model resource's settings as
' view properties, then makes them operational or not, read-only or not, and gives them units,
' ranges and enum pickers to match the selected signal type. InitializeViewProperties builds the
' properties, sets up the alarm, runs one configuration pass and then subscribes to SignalType
' changes. Each later signal type change, and each BeginUpdate/EndUpdate pair, goes through
' UpdateConfigurationAttributes. That method runs Reset before Assign, so that attributes left
' from the previous signal type are cleared before the new ones are applied.
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet.ViewModel
    <ResourceBlockInfo(GetType(Braretix.Gpl.Model.Shapes.Blocks.Bacnet.BacnetHardwareOutput))>
    Public Class BacnetHardwareOutputResourceViewModel
        Inherits BacnetObjectResourceViewModel
        Implements ICovSubscribableObject
        Implements Common.ViewModel.IEnumerationEditable

        ''' <summary>
        ''' Re-entrancy flag. OnSignalTypeValueChanged sets it while reconfiguring, so any
        ''' SignalType change notification raised during that work is ignored there and by
        ''' ShouldHandleChange.
        ''' </summary>
        Private m_ManualChange As Boolean
        Private m_SuspendedProperties As List(Of ObjectProperty)

        ''' <summary>
        ''' The interface members return Nothing when the key is missing from Properties, whereas
        ''' the public CovMinSendTime and CovPeriod properties index the collection directly.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property

        Protected ReadOnly Property ConfigurableObjectTypes As ObjectType()
            Get
                Return {ObjectType.BinaryOutput, ObjectType.AnalogOutput}
            End Get
        End Property

        ''' <summary>
        ''' The BACnet object type follows from the signal type. Digital, Floating and Pulse map to
        ''' BinaryOutput, and every other value maps to AnalogOutput, including Unassigned, PWM and
        ''' both analog ranges. For example, Analog0To10Volts gives AnalogOutput.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                If SignalType.Value = OutputSignalType.Digital _
                    OrElse SignalType.Value = OutputSignalType.Floating _
                    OrElse SignalType.Value = OutputSignalType.Pulse Then
                    Return ObjectType.BinaryOutput
                Else
                    Return ObjectType.AnalogOutput
                End If
            End Get
        End Property

        ''' <summary>
        ''' The enum provider named here, OnQuerySupportedSignalTypes, builds the drop-down list.
        ''' UpdateSignalTypeCustomEnumProvider removes it on Reset and re-adds it on Assign.
        ''' </summary>
        <Category("Selection"), DisplayName("Signal type"), ValueRepresentation(ValueRepresentation.StringValue), DefaultValue(0), CustomEnumProvider("OnQuerySupportedSignalTypes", False, True), ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property SignalType As GenericProperty(Of OutputSignalType)
            Get
                ' The keyed entries read by these getters are the ones registered under the same
                ' names in InitializeViewProperties.
                Return Properties("SignalType")
            End Get
        End Property

        <Operational(False), Category("Configuration")>
        Public ReadOnly Property Minimum As PropertyWithUnits(Of Single)
            Get
                Return Properties("Minimum")
            End Get
        End Property

        <Operational(False), Category("Configuration")>
        Public ReadOnly Property Maximum As PropertyWithUnits(Of Single)
            Get
                Return Properties("Maximum")
            End Get
        End Property

        <Operational(False), Category("Configuration"), DisplayName("Warm up time"), Range(0, 65535)>
        Public ReadOnly Property WarmUpTime As PropertyWithUnits(Of Single)
            Get
                Return Properties("WarmUpTime")
            End Get
        End Property

        <Operational(False), Category("Configuration"), DisplayName("Cool down time"), Range(0, 65535)>
        Public ReadOnly Property CoolDownTime As PropertyWithUnits(Of Single)
            Get
                Return Properties("CoolDownTime")
            End Get
        End Property

        <Operational(False), Category("Configuration"), DefaultValue(10), DisplayName("Period"), Range(2000, 65000)>
        Public ReadOnly Property PwmPeriod As PropertyWithUnits(Of Single)
            Get
                Return Properties("PwmPeriod")
            End Get
        End Property

        ''' <summary>
        ''' The displayed text comes from GetFormattedDefaultValue rather than from the raw Single
        ''' value.
        ''' </summary>
        <Operational(False), Category("Configuration"), DisplayName("Default value"), Reportable(True, 30, "Default Value"), DisplayValueProvider("GetFormattedDefaultValue")>
        Public ReadOnly Property [Default] As PropertyWithUnits(Of Single)
            Get
                Return Properties("Default")
            End Get
        End Property

        <Category("BACnet Properties"), DisplayName("Object unit"), DefaultValue(EngineeringUnits.NoUnits), ValueRepresentation(ValueRepresentation.StringValue), Operational(False)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return Properties("ObjectUnit")
            End Get
        End Property

        <Category("BACnet Properties"), DisplayName("COV min send time"), DefaultValue(5), Operational(False), Range(0, 65535)>
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovMinSendTime")
            End Get
        End Property

        <Category("BACnet Properties"), DisplayName("COV max send time"), DefaultValue(300), Operational(False), Range(0, 65535)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovPeriod")
            End Get
        End Property

        <Category("BACnet Properties"), DisplayName("COV increment"), DefaultValue(5), Operational(False)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return Properties("CovIncrement")
            End Get
        End Property

        <Category("Options"), DisplayName("Reverse action"), Operational(False)>
        Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
            Get
                Return Properties("ReverseAction")
            End Get
        End Property

        ''' <summary>
        ''' A hidden, reportable property whose text is computed by GetFormattedObjectType from the
        ''' current signal type; it has no model counterpart.
        ''' </summary>
        <Browsable(False), Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableType")
            End Get
        End Property

        Public Sub New(owner As AdvancedConfigurableResource)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' The order here matters. Properties must exist before their units are frozen and before
        ''' the alarm and configuration passes read them. The SignalType handler is attached last,
        ''' so the initial setup does not trigger it.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim resource As BacnetHardwareOutputResource = ModelResource

            ' Each view property is linked to its model property by reference. The COV send times
            ' are expressed in seconds, PwmPeriod in milliseconds, and the warm-up and cool-down
            ' times in seconds.
            Me.AddViewModelPropertyWithReference(resource.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Me.AddViewModelPropertyWithReference(resource.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Me.AddViewModelPropertyWithReference(resource.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            Me.AddViewModelPropertyWithReference(resource.ObjectUnit, New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            Me.AddViewModelPropertyWithReference(resource.SignalType, New GenericProperty(Of OutputSignalType)(Me, "SignalType"))
            Me.AddViewModelPropertyWithReference(resource.Minimum, New PropertyWithUnits(Of Single)(Me, "Minimum"))
            Me.AddViewModelPropertyWithReference(resource.Maximum, New PropertyWithUnits(Of Single)(Me, "Maximum"))
            Me.AddViewModelPropertyWithReference(resource.Default, New PropertyWithUnits(Of Single)(Me, "Default"))
            Me.AddViewModelPropertyWithReference(resource.PwmPeriod, New PropertyWithUnits(Of Single)(Me, "PwmPeriod", EngineeringUnits.Milliseconds))
            Me.AddViewModelPropertyWithReference(resource.CoolDownTime, New PropertyWithUnits(Of Single)(Me, "CoolDownTime", EngineeringUnits.Seconds))
            Me.AddViewModelPropertyWithReference(resource.WarmUpTime, New PropertyWithUnits(Of Single)(Me, "WarmUpTime", EngineeringUnits.Seconds))
            ' Reverse action is bound to the first element of the model's Options collection.
            Me.AddViewModelPropertyWithReference(resource.Options.Value(0), New GenericProperty(Of Boolean)(Me, "ReverseAction"))

            Me.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))

            ' Places the Alarm property directly after ReverseAction in the property order.
            Me.MovePropertyToIndex(Alarm, Me.IndexOfProperty(ReverseAction) + 1)

            ' Units are frozen on every unit-bearing property; their base units are set explicitly
            ' by UpdateUnitsAndRanges, UpdateCovIncrementUnit and UpdateAlarmUnitAndRange instead.
            Me.Minimum.FreezeUnits = True
            Me.Maximum.FreezeUnits = True
            Me.WarmUpTime.FreezeUnits = True
            Me.CoolDownTime.FreezeUnits = True
            Me.PwmPeriod.FreezeUnits = True
            Me.Default.FreezeUnits = True
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True
            Me.CovIncrement.FreezeUnits = True

            ' The alarm is assigned before the configuration pass, because UpdateUnitsAndRanges
            ' ends by adjusting the units of whatever alarm is in Alarm.Value.
            Me.AssignAlarmValue(DirectCast(ModelResource, BacnetHardwareOutputResource).SignalType.Value)

            ' This pass is skipped while deserializing or inside BeginUpdate/EndUpdate; see
            ' ShouldSetupAttributes.
            Me.UpdateConfigurationAfterSignalTypeChanged()

            AddHandler SignalType.ValueChanged, AddressOf OnSignalTypeValueChanged

            Me.ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
        End Sub

        ''' <summary>
        ''' Detaches the SignalType handler added in InitializeViewProperties before the base class
        ''' reinitializes the view properties.
        ''' </summary>
        Protected Overrides Sub OnReinitializeViewProperties()
            RemoveHandler SignalType.ValueChanged, AddressOf OnSignalTypeValueChanged

            MyBase.OnReinitializeViewProperties()
        End Sub

        ''' <summary>
        ''' A ResourceFormat change rebuilds both enum providers, the digital one on Default and the
        ''' one on SignalType, by removing them and then re-adding them. An ObjectUnit change pushes
        ''' the object's unit into the COV increment and the analog alarm limits.
        ''' </summary>
        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)

            If e.PropertyName.Equals("ResourceFormat") Then
                Me.UpdateCustomEnumProviders(ConfigurationAction.Reset)
                Me.UpdateCustomEnumProviders(ConfigurationAction.Assign)
            ElseIf e.PropertyName.Equals("ObjectUnit") Then
                Me.UpdateCovIncrementUnit()
                Me.UpdateAlarmUnitAndRange()
            End If
        End Sub

        ''' <summary>
        ''' Acts only on a real value change that does not come from inside another run of this
        ''' handler. The flag is cleared in Finally, so an exception cannot leave it set, which
        ''' would otherwise block every later signal type change.
        ''' </summary>
        Private Sub OnSignalTypeValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
            If Not m_ManualChange AndAlso e.ValueChanged Then
                m_ManualChange = True

                Try
                    Me.AssignAlarmValue(SignalType.Value)
                    Me.UpdateConfigurationAfterSignalTypeChanged()
                Finally
                    m_ManualChange = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' UnitFromObject is Nothing when ObjectUnit is NoUnits, in which case the base units are
        ''' cleared.
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            'COV increment property have the same unit of ObjectUnit
            CovIncrement.SetBaseUnits(UnitFromObject)
        End Sub

        ''' <summary>
        ''' Only an analog alarm has limits with units. A missing alarm, or any other alarm type, is
        ''' left unchanged.
        ''' </summary>
        Private Sub UpdateAlarmUnitAndRange()
            If Alarm.Value IsNot Nothing Then
                Dim analogAlarm As BacnetAnalogAlarmViewModel = TryCast(Alarm.Value, BacnetAnalogAlarmViewModel)

                If analogAlarm IsNot Nothing Then
                    analogAlarm.HighLimit.SetBaseUnits(UnitFromObject)
                    analogAlarm.LowLimit.SetBaseUnits(UnitFromObject)
                    analogAlarm.DeadBand.SetBaseUnits(UnitFromObject)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing for NoUnits; otherwise it returns the UnitsManager unit for the selected
        ''' engineering unit.
        ''' </summary>
        Public ReadOnly Property UnitFromObject As Unit
            Get
                Dim unit As Unit = Nothing

                If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                    unit = UnitsManager.GetUnit(ObjectUnit.Value)
                End If

                Return unit
            End Get
        End Property

        ''' <summary>
        ''' Uses the enum member name, not its description text.
        ''' </summary>
        Private Function GetFormattedObjectType() As String
            Return SignalType.Value.ToString()
        End Function

        ''' <summary>
        ''' A batch edit starts by clearing the signal-type-driven attributes. While InUpdate is
        ''' set, signal type changes skip reconfiguration, and EndUpdate applies Assign once for the
        ''' final signal type.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()

            Me.UpdateConfigurationAttributes(ConfigurationAction.Reset)
        End Sub

        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()

            Me.UpdateConfigurationAttributes(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' Returns False while a manual change is in progress, or when the root event's old and new
        ''' values are equal (Object.Equals also treats two Nothing values as equal); it returns
        ''' True otherwise.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If m_ManualChange Then
                'ignore
                Return False
            ElseIf Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Attribute setup is suppressed during deserialization and while an update batch is open.
        ''' </summary>
        Protected Function ShouldSetupAttributes() As Boolean
            If InDeserializationProcess Then
                Return False
            ElseIf Me.InUpdate Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Reset and Assign are each gated separately, so neither runs during deserialization or an
        ''' update batch.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalTypeChanged()
            If Me.ShouldSetupAttributes() Then
                Me.UpdateConfigurationAttributes(ConfigurationAction.Reset)
            End If

            If Me.ShouldSetupAttributes() Then
                Me.UpdateConfigurationAttributes(ConfigurationAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Reset neutralizes or removes the attributes set by a previous signal type; Assign
        ''' applies the attributes for the current signal type.
        ''' </summary>
        Private Enum ConfigurationAction
            Reset
            Assign
        End Enum

        Private Sub UpdateReadOnlyStates(action As ConfigurationAction)
            Me.UpdateSignalTypeReadOnlyState(action)
        End Sub

        ''' <summary>
        ''' Reset removes any ReadOnlyAttribute. Assign adds one whose value comes from
        ''' IsSignalTypeReadOnly, so SignalType is locked only for a Floating output claimed by a
        ''' floating resource.
        ''' </summary>
        Private Sub UpdateSignalTypeReadOnlyState(action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Reset
                    SignalType.RemoveAttribute(Of ReadOnlyAttribute)()

                Case ConfigurationAction.Assign
                    SignalType.AddAttribute(New ReadOnlyAttribute(IsSignalTypeReadOnly()))

            End Select
        End Sub

        ''' <summary>
        ''' On Reset, every listed property gets OperationalAttribute(False), because action =
        ''' Assign is false. On Assign, the flags follow the signal type. Instance, object type and
        ''' the COV times are operational for any assigned type. COV increment and ObjectUnit are
        ''' operational for PWM and both analog ranges. Minimum and Maximum are operational for
        ''' those three, and also for Digital or Floating when the platform supports HOA. Warm-up,
        ''' cool-down and period are operational for PWM only. Default is operational for all types
        ''' except Unassigned and Floating, and reverse action for all except Unassigned and
        ''' Floating.
        ''' </summary>
        Private Sub UpdateOperationalStates(action As ConfigurationAction)
            Me.BacnetObjectInstanceProperty.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> OutputSignalType.Unassigned))
            Me.BacnetObjectTypeProperty.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> OutputSignalType.Unassigned))

            CovMinSendTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> OutputSignalType.Unassigned))
            CovPeriod.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> OutputSignalType.Unassigned))
            CovIncrement.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.PulseWidthModulation, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value)))
            ObjectUnit.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.PulseWidthModulation, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value)))
            ' Example: a Digital output on an HOA-capable platform makes Minimum and Maximum
            ' operational, while CovIncrement stays non-operational. Pulse is not in either list,
            ' so it never enables these two.
            Minimum.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso ({OutputSignalType.PulseWidthModulation, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value) OrElse ({OutputSignalType.Digital, OutputSignalType.Floating}.Contains(SignalType.Value) AndAlso ModelResource.DevicePlatform IsNot Nothing AndAlso ModelResource.DevicePlatform.SupportsRequirement("HOA")))))
            Maximum.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso ({OutputSignalType.PulseWidthModulation, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value) OrElse ({OutputSignalType.Digital, OutputSignalType.Floating}.Contains(SignalType.Value) AndAlso ModelResource.DevicePlatform IsNot Nothing AndAlso ModelResource.DevicePlatform.SupportsRequirement("HOA")))))
            WarmUpTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.PulseWidthModulation}.Contains(SignalType.Value)))
            CoolDownTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.PulseWidthModulation}.Contains(SignalType.Value)))
            PwmPeriod.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.PulseWidthModulation}.Contains(SignalType.Value)))

            [Default].AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso Not {OutputSignalType.Unassigned, OutputSignalType.Floating}.Contains(SignalType.Value)))

            ReverseAction.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.Pulse, OutputSignalType.PulseWidthModulation, OutputSignalType.Digital, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value)))
        End Sub

        ''' <summary>
        ''' When SignalType is locked, only Floating is offered. Otherwise every value the model
        ''' resource supports is listed except Floating, so Floating can only be reached through a
        ''' floating resource.
        ''' </summary>
        Private Function OnQuerySupportedSignalTypes() As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)

            If IsSignalTypeReadOnly() Then
                result.Add(New PropertyEnumMember(OutputSignalType.Floating, EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), OutputSignalType.Floating)))
            Else
                For Each value As OutputSignalType In [Enum].GetValues(GetType(OutputSignalType))
                    If value <> OutputSignalType.Floating AndAlso DirectCast(ModelResource, BacnetHardwareOutputResource).SupportsSignalType(value) Then
                        result.Add(New PropertyEnumMember(value, EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), value)))
                    End If
                Next

                ' Here the value is still Floating but no longer locked, for example when no
                ' floating resource references this output any more. The read-only flag is lifted
                ' so the user can pick another type.
                If SignalType.Value = OutputSignalType.Floating AndAlso SignalTypeSetReadOnly() Then
                    SignalType.AddAttribute(New ReadOnlyAttribute(False))
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' True only when a ReadOnlyAttribute is present and set to read-only.
        ''' </summary>
        Private Function SignalTypeSetReadOnly() As Boolean
            Dim attribute = DirectCast(SignalType.GetAttribute(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)

            Return attribute IsNot Nothing AndAlso attribute.IsReadOnly
        End Function

        ''' <summary>
        ''' All three conditions must hold: the model supports Floating, the current value is
        ''' Floating, and some floating output resource references this output.
        ''' </summary>
        Private Function IsSignalTypeReadOnly() As Boolean
            Return DirectCast(ModelResource, BacnetHardwareOutputResource).SupportsSignalType(OutputSignalType.Floating) AndAlso SignalType.Value = OutputSignalType.Floating AndAlso GetFloatingResource() IsNot Nothing
        End Function

        ''' <summary>
        ''' Every call first clears the base units and Range on Minimum, Maximum and Default, and
        ''' clears the CovIncrement units; Reset stops at that point. On Assign, Floating with HOA
        ''' gets a 0-12 range with no units, and Digital or Pulse with HOA get volts and 0-12. PWM
        ''' gets percent and 0-100. The analog ranges give Minimum and Maximum volts 0-10 or
        ''' milliamps 0-20, with Default in percent 0-100. Unassigned, and the digital types without
        ''' HOA, stay cleared.
        ''' </summary>
        Private Sub UpdateUnitsAndRanges(action As ConfigurationAction)
            Dim props As New List(Of PropertyWithUnits(Of Single)) From {Me.Minimum, Me.Maximum, Me.Default}

            'reset
            props.ForEach(Sub(prop)
                              prop.SetBaseUnits(Nothing)
                          End Sub)
            props.ForEach(Sub(prop)
                              prop.RemoveAttribute(Of RangeAttribute)()
                          End Sub)

            CovIncrement.SetBaseUnits(Nothing)

            If action = ConfigurationAction.Assign Then
                Select Case SignalType.Value
                    Case OutputSignalType.Floating
                        If ModelResource.DevicePlatform IsNot Nothing _
                            AndAlso ModelResource.DevicePlatform.SupportsRequirement("HOA") Then

                            props.ForEach(Sub(prop)
                                              prop.AddAttribute(New RangeAttribute(0, 12))
                                          End Sub)
                        End If

                    Case OutputSignalType.Digital, OutputSignalType.Pulse
                        If ModelResource.DevicePlatform IsNot Nothing _
                            AndAlso ModelResource.DevicePlatform.SupportsRequirement("HOA") Then

                            CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Volts))

                            props.ForEach(Sub(prop)
                                              prop.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Volts))
                                          End Sub)
                            props.ForEach(Sub(prop)
                                              prop.AddAttribute(New RangeAttribute(0, 12))
                                          End Sub)
                        End If

                    Case OutputSignalType.PulseWidthModulation
                        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))

                        props.ForEach(Sub(prop)
                                          prop.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                                      End Sub)
                        props.ForEach(Sub(prop)
                                          prop.AddAttribute(New RangeAttribute(0, 100))
                                      End Sub)

                    Case OutputSignalType.Analog0To10Volts
                        ' Removing Default from this local list keeps the shared loops to Minimum
                        ' and Maximum only; Default is configured separately below.
                        props.Remove(Me.Default)

                        props.ForEach(Sub(prop)
                                          prop.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Volts))
                                      End Sub)
                        props.ForEach(Sub(prop)
                                          prop.AddAttribute(New RangeAttribute(0, 10))
                                      End Sub)

                        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))

                        Me.Default.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                        Me.Default.AddAttribute(New RangeAttribute(0, 100))

                    Case OutputSignalType.Analog0To20Milliamps
                        props.Remove(Me.Default)

                        props.ForEach(Sub(prop)
                                          prop.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Milliamperes))
                                      End Sub)
                        props.ForEach(Sub(prop)
                                          prop.AddAttribute(New RangeAttribute(0, 20))
                                      End Sub)

                        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))

                        Me.Default.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                        Me.Default.AddAttribute(New RangeAttribute(0, 100))
                End Select

                ' The alarm limits are re-unitised only on Assign, after the signal-type units are
                ' in place.
                Me.UpdateAlarmUnitAndRange()
            End If
        End Sub

        Private Sub UpdateCustomEnumProviders(action As ConfigurationAction)
            Me.UpdateDefaultCustomEnumProvider(action)
            Me.UpdateSignalTypeCustomEnumProvider(action)
        End Sub

        ''' <summary>
        ''' Only the provider named OnQueryDefaultValueMembersForDigital is removed, and other enum
        ''' providers on Default are left in place. On Assign it is re-added only for Digital and
        ''' Pulse, whose defaults are chosen from enumeration members.
        ''' </summary>
        Private Sub UpdateDefaultCustomEnumProvider(action As ConfigurationAction)
            Dim attributes = [Default].GetAttributes(Of CustomEnumProviderAttribute)(False)

            For Each attribute In attributes
                If attribute.MethodName.Equals("OnQueryDefaultValueMembersForDigital") Then
                    [Default].RemoveAttribute(attribute)
                End If
            Next

            If action = ConfigurationAction.Assign Then
                Select Case SignalType.Value
                    Case OutputSignalType.Digital, OutputSignalType.Pulse
                        [Default].AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForDigital", False, True))

                    Case Else
                        'nothing
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Removes any existing SignalType provider of this name before re-adding it, so that after
        ''' Assign exactly one instance remains.
        ''' </summary>
        Private Sub UpdateSignalTypeCustomEnumProvider(action As ConfigurationAction)
            Dim attributes = SignalType.GetAttributes(Of CustomEnumProviderAttribute)(False)

            For Each attribute In attributes
                If attribute.MethodName.Equals("OnQuerySupportedSignalTypes") Then
                    SignalType.RemoveAttribute(attribute)
                End If
            Next

            If action = ConfigurationAction.Assign Then
                SignalType.AddAttribute(New CustomEnumProviderAttribute("OnQuerySupportedSignalTypes", False, True))
            End If
        End Sub

        ''' <summary>
        ''' Applies the four groups in a fixed order: read-only, operational, units and ranges, then
        ''' enum providers.
        ''' </summary>
        Private Sub UpdateConfigurationAttributes(action As ConfigurationAction)
            Me.UpdateReadOnlyStates(action)
            Me.UpdateOperationalStates(action)
            Me.UpdateUnitsAndRanges(action)
            Me.UpdateCustomEnumProviders(action)
        End Sub

        ''' <summary>
        ''' Searches the project's floating output resources and returns the first whose open or
        ''' close output index equals this resource's Index. It returns Nothing when none matches.
        ''' </summary>
        Public Function GetFloatingResource() As BacnetFloatingOutputResource
            Dim floatingResourceUsageInfos = ModelResource.Project.ResourceManager.GetResources(GetType(BacnetFloatingOutputResource), True)

            For Each info As ResourceUsageInfo In floatingResourceUsageInfos
                Dim floatingRes = DirectCast(info, BacnetFloatingOutputResource)

                If floatingRes.OpenOutput.Value = ModelResource.Index OrElse floatingRes.CloseOutput.Value = ModelResource.Index Then
                    Return floatingRes
                End If
            Next

            Return Nothing
        End Function

        Private Function GetFormattedSignalType() As String
            Return EnumTools.GetEnumMemberDescription(SignalType.ValueType, SignalType.Value)
        End Function

        ''' <summary>
        ''' Runs only when alarms are supported. The old alarm view model is unregistered, and the
        ''' replacement is the view model of the model's AlarmParameters, or Nothing. The old
        ''' settings are copied into the new alarm before the old one is disposed; when there is no
        ''' new alarm, the old one is simply disposed.
        ''' </summary>
        Private Sub AssignAlarmValue(value As OutputSignalType)
            If IsAlarmSupported() Then
                Dim oldAlarm As BacnetAlarmViewModel = Alarm.Value

                If oldAlarm IsNot Nothing Then
                    oldAlarm.Unregister(True)
                End If

                If ModelResource.Properties.Contains("AlarmParameters") Then
                    Alarm.Value = DirectCast(ViewModelManager.GetViewModelObject(ModelResource.Properties("AlarmParameters")), BacnetAlarmViewModel)
                Else
                    Alarm.Value = Nothing
                End If

                If oldAlarm IsNot Nothing Then
                    If Alarm.Value IsNot Nothing Then
                        oldAlarm.CopyTo(Alarm.Value)
                    End If

                    oldAlarm.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Uses the resource format's text when one is set; otherwise the Single default value is
        ''' converted implicitly to a string.
        ''' </summary>
        Private Function GetFormattedDefaultValue() As String
            If ModelResource.ResourceFormat IsNot Nothing Then
                Return ModelResource.ResourceFormat.GetFormattedText(Me.Default.Value, ViewModelManager.Project)
            End If

            Return Me.Default.Value
        End Function

        ''' <summary>
        ''' Supplies the enumeration members offered for Default while the digital provider is
        ''' attached.
        ''' </summary>
        Private Function OnQueryDefaultValueMembersForDigital(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Return BacnetEnumerationResourceHelper.GetEnumerationResourcePropertyEnumMembers(Me.ModelResource, True)
        End Function

        ''' <summary>
        ''' Detaches the SignalType handler only on explicit disposal, after the base class has
        ''' disposed.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            If disposing Then
                RemoveHandler SignalType.ValueChanged, AddressOf OnSignalTypeValueChanged
            End If
        End Sub

        ''' <summary>
        ''' Attaches the digital enum provider to Default whatever the current signal type.
        ''' </summary>
        Public Sub UpdateEnumeration() Implements Common.ViewModel.IEnumerationEditable.UpdateEnumeration
            [Default].AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForDigital", False, True))
        End Sub

        ''' <summary>
        ''' Digital and Pulse outputs use a binary enumeration, and every other signal type uses a
        ''' free enumeration.
        ''' </summary>
        Public Function EnumerationMode() As Common.ViewModel.EnumerationMode Implements Common.ViewModel.IEnumerationEditable.EnumerationMode
            Select Case SignalType.Value
                Case OutputSignalType.Digital, OutputSignalType.Pulse
                    Return Common.ViewModel.EnumerationMode.Binary
                Case Else
                    Return Common.ViewModel.EnumerationMode.Free
            End Select
        End Function

        ''' <summary>
        ''' A reference comparison, so only the Default property instance itself counts.
        ''' </summary>
        Public Function IsEnumerationOnProperty(prop As ObjectProperty) As Boolean Implements Common.ViewModel.IEnumerationEditable.IsEnumerationOnProperty
            Return prop Is Me.Default
        End Function

        ''' <summary>
        ''' Reads the format through the IPresentValueHolder implementation and returns an empty
        ''' string when there is none.
        ''' </summary>
        Private Function GetFormat() As String
            Dim portFormat = DirectCast(Me, Common.IPresentValueHolder).GetFormat()

            If portFormat IsNot Nothing Then
                Return portFormat.ToString(ViewModelManager.Project)
            Else
                Return String.Empty
            End If
        End Function
    End Class
End Namespace
