Imports System.ComponentModel
Imports Braretix.Gpl.General.Enums
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Network.DataExtension
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack.ViewModel


    ''' <summary>
    ''' Contains additional information about the ShortStackHardwareOutput block.
    ''' </summary>
    <ResourceBlockInfo(GetType(ShortStackHardwareOutput))>
    Public Class ShortStackHardwareOutputResourceViewModel
        Inherits ShortStackCommonResourceUserViewModel
        Implements ICovSubscribableObject 'Provides access to shared properties used for COV'ing

        ''' <summary>
        ''' Reset removes the attributes this class manages, and Assign recomputes them from the
        ''' current signal type and device platform. Every update helper takes one of these values
        ''' so the same code clears and reapplies.
        ''' </summary>
        Private Enum ConfigurationAction
            ''' <summary>
            ''' Indicate that the attributes should be removed from the members.
            ''' </summary>
            [Reset]
            ''' <summary>
            ''' Indicate that the attributes should be assigned to the members.
            ''' </summary>
            Assign
        End Enum


        ''' <summary>
        ''' Use to have a flag to know if the operational states change automatically from the GUI.
        ''' </summary>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' A list of the properties that need to be suspended because they cannot be modified.
        ''' </summary>
        Private m_SuspendedProperties As List(Of ObjectProperty)


#Region " Properties - COV handling "

        ''' <summary>
        ''' Property holding the COV minimum send time.
        ''' </summary>
        Private ReadOnly Property CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Returns Nothing when this optional COV property was not added, so users of
                ' ICovSubscribableObject must handle a missing property.
                If Properties.Contains("CovMinSendTime") Then Return Properties("CovMinSendTime")
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Property holding the COV period.
        ''' </summary>
        Private ReadOnly Property CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then Return Properties("CovPeriod")
                Return Nothing
            End Get
        End Property

#End Region

#Region " Properties - Common "

        ''' <summary>
        ''' The common resource linked to this resource (if any).
        ''' </summary>
        Public Overrides ReadOnly Property CommonResource As ShortStackResource
            Get
                Return CType(ModelResource, ShortStackHardwareOutputResource).GetCommonResource()
            End Get
        End Property

#End Region

#Region " Properties - Configuration selection - Actual "

        ''' <summary>
        ''' The selected signal type.
        ''' </summary>
        ''' <remarks>Provide custom enum information so that some signal types can be disabled from this property.</remarks>
        <CustomEnumProvider("OnQuerySupportedSignalTypes", False, True)>
        <ResourceDrivenUserTriggerAttribute(True, True)>
        <Category("Selection")>
        <DisplayName("Signal type")>
        <ValueRepresentation(ValueRepresentation.StringRepresentation)>
        <DefaultValue(OutputSignalType.Unassigned)>
        Public ReadOnly Property SignalType As GenericProperty(Of OutputSignalType)
            Get
                Return Properties("SignalType")
            End Get
        End Property

#End Region

#Region " Properties - Actual Operational - Configuration "

        ''' <summary>
        ''' The minimum value.
        ''' </summary>
        <OperationalAttribute(False)>
        <Category("Configuration")>
        Public ReadOnly Property Minimum As PropertyWithUnits(Of Single)
            Get
                Return Properties("Minimum")
            End Get
        End Property

        ''' <summary>
        ''' The maximum value.
        ''' </summary>
        <OperationalAttribute(False)>
        <Category("Configuration")>
        Public ReadOnly Property Maximum As PropertyWithUnits(Of Single)
            Get
                Return Properties("Maximum")
            End Get
        End Property

        ''' <summary>
        ''' The warm up time when the PWM signal type is selected.
        ''' </summary>
        <OperationalAttribute(False)>
        <Category("Configuration")>
        <DisplayName("Warm up time")>
        <RangeAttribute(0, 65535)>
        Public ReadOnly Property WarmUpTime As PropertyWithUnits(Of Single)
            Get
                Return Properties("WarmUpTime")
            End Get
        End Property

        ''' <summary>
        ''' The cool down time when the PWM signal type is selected.
        ''' </summary>
        <OperationalAttribute(False)>
        <Category("Configuration")>
        <DisplayName("Cool down time")>
        <RangeAttribute(0, 65535)>
        Public ReadOnly Property CoolDownTime As PropertyWithUnits(Of Single)
            Get
                Return Properties("CoolDownTime")
            End Get
        End Property

        ''' <summary>
        ''' The PWM period value when the PWM signal type is selected.
        ''' </summary>
        <OperationalAttribute(False)>
        <Category("Configuration")>
        <DisplayName("Period")>
        <DefaultValue(10)>
        <RangeAttribute(2000, 65000)>
        Public ReadOnly Property PwmPeriod As PropertyWithUnits(Of Single)
            Get
                Return Properties("PwmPeriod")
            End Get
        End Property

        ''' <summary>
        ''' The value at which the resource startup.
        ''' </summary>
        ''' <remarks>This default value can be a single decimal value for analog, or a member of an enumeration for digital.</remarks>
        <OperationalAttribute(False)>
        <DisplayName("Default value")>
        <Category("Configuration")>
        <DisplayValueProviderAttribute("GetFormattedDefaultValue")>
        Public ReadOnly Property [Default] As PropertyWithUnits(Of Single)
            Get
                Return Properties("Default")
            End Get
        End Property

#End Region

#Region " Properties - HOA Configuration - Actual Operational - Options "

        ''' <summary>
        ''' The reverse action option for the resource.
        ''' </summary>
        <OperationalAttribute(False)>
        <Category("Options")>
        <DisplayName("Reverse action")>
        Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
            Get
                Return Properties("ReverseAction")
            End Get
        End Property

#End Region

#Region " Properties - General "

        ''' <summary>
        ''' Indicate if the network name is manually set or not.
        ''' </summary>
        <Category("General")>
        <DisplayName("Manual network name")>
        <DefaultValue(True)>
        Public ReadOnly Property ManualNetworkName As GenericProperty(Of Boolean)
            Get
                Return Properties("ManualNetworkName")
            End Get
        End Property

        ''' <summary>
        ''' The network name used for the status.
        ''' </summary>
        <Category("General")>
        <DisplayName("Status network name")>
        Public ReadOnly Property StatusNetworkName As GenericProperty(Of String)
            Get
                Return Properties("StatusNetworkName")
            End Get
        End Property

        ''' <summary>
        ''' The network name used for the control.
        ''' </summary>
        <Category("General")>
        <DisplayName("Control network name")>
        Public ReadOnly Property ControlNetworkName As GenericProperty(Of String)
            Get
                Return Properties("ControlNetworkName")
            End Get
        End Property

        ''' <summary>
        ''' The network name of the linked peer resource.
        ''' </summary>
        <Category("General")>
        <DisplayName("Common network name")>
        <[ReadOnly](True)>
        <BindableProperty(False)>
        Public Overrides ReadOnly Property CommonNetworkName As GenericProperty(Of String)
            Get
                Return Properties("CommonNetworkName")
            End Get
        End Property

#End Region

#Region " Properties - Shortstack Properties "

        ''' <summary>
        ''' The name of the signal type.
        ''' </summary>
        ''' <remarks>This property is used to be able to display its value in a tooltip in gateway and
        ''' for reporting purposes.</remarks>
        <Browsable(False)>
        <Reportable(True, 30, "Signal Type")>
        Public ReadOnly Property ReportableSignalType As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableSignalType")
            End Get
        End Property

        ''' <summary>
        ''' The name of the network variable type.
        ''' </summary>
        ''' <remarks>This property is used to be able to display its value in a tooltip in gateway and
        ''' for reporting purposes.</remarks>
        <Browsable(False)>
        <Reportable(True, 25, "Network Variable Type")>
        Public ReadOnly Property ReportableNetworkVariableType As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableNetworkVariableType")
            End Get
        End Property

        ''' <summary>
        ''' The network variable type of the resource.
        ''' </summary>
        <Category("LonWorks Properties")>
        <DisplayName("Network variable type")>
        <[ReadOnly](True)>
        <BindableProperty(False)>
        Public ReadOnly Property NetworkVariableTypeName As CustomGenericProperty(Of String)
            Get
                Return Properties("NetworkVariableTypeName")
            End Get
        End Property

#End Region

        Public Sub New(ByVal owner As AdvancedConfigurableResource)
            MyBase.New(owner)
        End Sub

#Region " ViewModel "

        ''' <summary>
        ''' Create all view properties
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            ' This view model requires a ShortStackHardwareOutputResource. DirectCast throws
            ' InvalidCastException for any other type.
            Dim resource = DirectCast (Me.ModelResource, ShortStackHardwareOutputResource)

            Me.AddViewModelPropertyWithReference(resource.SignalType, New GenericProperty(Of OutputSignalType)(Me, "SignalType"))
            Me.AddViewModelPropertyWithReference(resource.Minimum, New PropertyWithUnits(Of Single)(Me, "Minimum"))
            Me.AddViewModelPropertyWithReference(resource.Maximum, New PropertyWithUnits(Of Single)(Me, "Maximum"))
            Me.AddViewModelPropertyWithReference(resource.Default, New PropertyWithUnits(Of Single)(Me, "Default"))
            Me.AddViewModelPropertyWithReference(resource.PwmPeriod, New PropertyWithUnits(Of Single)(Me, "PwmPeriod", Braretix.Network.Data.Units.EngineeringUnits.milliSeconds))
            Me.AddViewModelPropertyWithReference(resource.CoolDownTime, New PropertyWithUnits(Of Single)(Me, "CoolDownTime", Braretix.Network.Data.Units.EngineeringUnits.timeSeconds))
            Me.AddViewModelPropertyWithReference(resource.WarmUpTime, New PropertyWithUnits(Of Single)(Me, "WarmUpTime", Braretix.Network.Data.Units.EngineeringUnits.timeSeconds))
            ' ReverseAction is bound to the first resource option, so that option must stay at
            ' index 0.
            Me.AddViewModelPropertyWithReference(resource.Options.Value(0), New GenericProperty(Of Boolean)(Me, "ReverseAction"))
            Me.AddViewModelPropertyWithReference(resource.ManualNetworkName, New GenericProperty(Of Boolean)(Me, "ManualNetworkName"))
            Me.AddViewModelPropertyWithReference(resource.ControlNetworkName, New GenericProperty(Of String)(Me, "ControlNetworkName"))
            Me.AddViewModelPropertyWithReference(resource.StatusNetworkName, New GenericProperty(Of String)(Me, "StatusNetworkName"))
            ' CommonNetworkName has no model reference. Its value is the linked common resource's
            ' variable name, read when the view properties are built.
            Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "CommonNetworkName", Me.GetNetworkObjectName()))

            'Add the properties related to the LonWorks network variable.
            MyBase.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableSignalType", AddressOf Me.GetSignalTypeName))
            Me.AddViewModelPropertyWithReference(Nothing, New CustomGenericProperty(Of String)(Me, "ReportableNetworkVariableType", AddressOf Me.GetNetworkVariableTypeName))
            ' Both properties use the same getter. One is hidden and used for tooltips and
            ' reports, and the other is shown read-only in the grid.
            Me.AddViewModelPropertyWithReference(Nothing, New CustomGenericProperty(Of String)(Me, "NetworkVariableTypeName", AddressOf Me.GetNetworkVariableTypeName))

            ' Freeze units change for property depending on measurement system.
            Me.Minimum.FreezeUnits = True
            Me.Maximum.FreezeUnits = True
            Me.WarmUpTime.FreezeUnits = True
            Me.CoolDownTime.FreezeUnits = True
            Me.PwmPeriod.FreezeUnits = True
            Me.Default.FreezeUnits = True

            AddHandler Me.SignalType.ValueChanged, AddressOf Me.OnSignalTypeValueChanged

            'Add the LonWorks related variables.
            Me.AddLonWorksProperties()
            ' This must run after AddLonWorksProperties and before the configuration update below.
            ' UpdateLonWorkProperties only tags COV properties that already exist in Properties.
            Me.ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)

            'Update configuration assignation.
            Me.UpdateConfigurationAfterSignalTypeChanged()
            ' Runs last so the read-only state of the network names matches the model's
            ' ManualNetworkName when the view is first shown.
            Me.UpdateNetworkNameStatus()

        End Sub

        ''' <summary>
        ''' Called when the view model properties must be reinitialized
        ''' </summary>
        Protected Overrides Sub OnReinitializeViewProperties()
            Dim resource = DirectCast (Me.ModelResource, ShortStackHardwareOutputResource)

            ' InitializeViewProperties adds this handler, so removing it here keeps a single
            ' subscription when the views are built again.
            RemoveHandler Me.SignalType.ValueChanged, AddressOf Me.OnSignalTypeValueChanged

            MyBase.OnReinitializeViewProperties()
        End Sub

        ''' <summary>
        ''' Handle property changes inside the ModelResource.
        ''' </summary>
        ''' <param name="sender">The modified model resource sending the message.</param>
        ''' <param name="e">The event that occurred.</param>
        Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            '   Add handling of resource format change.
            '   [Begin]
            MyBase.OnModelResourcePropertyChanged(sender, e)

            Select Case True

                ' The old providers are removed before the new ones are added, so the Default
                ' members are rebuilt from the new resource format without leaving duplicate
                ' attributes.
                Case e.PropertyName.Equals("ResourceFormat")

                    'The resource format has been modified, immediate reflection is required.
                    Me.UpdateCustomEnumProviders(ConfigurationAction.Reset)
                    Me.UpdateCustomEnumProviders(ConfigurationAction.Assign)

                Case e.PropertyName.Equals("ManualNetworkName")

                    'The manual naming has been changed, we must update the property.
                    Me.UpdateNetworkNameStatus()

                ' A format change rebuilds every view property, which ends by applying the
                ' attributes again.
                Case e.PropertyName.Equals("Format")

                    'The display and edit format has been changed, we must reinitialize the properties.
                    Me.ReinitializeViewProperties()

            End Select
        End Sub
        '   [End]

        Private Sub UpdateNetworkNameStatus()
            ' The names are editable only when naming is manual. The value is read from the model
            ' resource, not from the view property.
            Me.StatusNetworkName.AddAttribute(New ReadOnlyAttribute(Not DirectCast (Me.ModelResource, ShortStackHardwareOutputResource).ManualNetworkName.Value))
            Me.ControlNetworkName.AddAttribute(New ReadOnlyAttribute(Not DirectCast (Me.ModelResource, ShortStackHardwareOutputResource).ManualNetworkName.Value))
        End Sub
        ''' <summary>
        ''' Called when the signal type is being modified.
        ''' </summary>
        ''' <param name="sender">The modified property.</param>
        ''' <param name="e">The event arguments.</param>
        ''' <remarks>This method modify the model resource as soon as the value change so that needs to be called before the user input is refused.</remarks>
        Private Sub OnSignalTypeValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            ' m_ManualChange blocks re-entry, so a SignalType change made while the attributes are
            ' being rebuilt does not start a second rebuild. Finally clears the flag even if the
            ' update throws, so later changes still get handled. Events where the value did not
            ' actually change are ignored.
            If Not Me.m_ManualChange AndAlso e.ValueChanged Then
                Me.m_ManualChange = True
                Try
                    Me.UpdateConfigurationAfterSignalTypeChanged()
                Finally
                    Me.m_ManualChange = False
                End Try
            End If
        End Sub

#End Region

#Region " Modification of the configuration "

        ''' <summary>
        ''' BeginUpdate strips the attributes and EndUpdate applies them once from the final values.
        ''' While InUpdate is set, ShouldSetupAttributes returns False, so signal-type changes in
        ''' between do not recompute them.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()

            'Remove the attributes associated with each configuration properties.
            Me.UpdateConfigurationAttributes(ConfigurationAction.Reset)

        End Sub
        ''' <summary>
        ''' Assign runs after the base EndUpdate, once the batch of changes is in place.
        ''' </summary>
        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()

            ' 1 - Review the current configuration.
            '   Add the attributes associated with each configuration properties depending on the values.
            '   [Begin]
            Me.UpdateConfigurationAttributes(ConfigurationAction.Assign)
            '   [End]
            '- 1

        End Sub

        ''' <summary>
        ''' No attribute work is done during deserialization or inside a BeginUpdate and EndUpdate
        ''' pair. EndUpdate applies the attributes once at the end.
        ''' </summary>
        Protected Function ShouldSetupAttributes() As Boolean
            If MyBase.InDeserializationProcess Then Return False
            If Me.InUpdate Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Reset comes before Assign, so attributes from the previous signal type are gone before
        ''' the ones for the new type are added.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalTypeChanged()
            'Update the attributes when the value change (and not as a cascade modification).
            ' 1 - Review the current configuration.
            '   Remove the attributes associated with each configuration properties.
            '   [Begin]
            If Me.ShouldSetupAttributes Then
                Me.UpdateConfigurationAttributes(ConfigurationAction.Reset)
            End If
            '   [End]
            '- 1

            ' 2 - Review the current configuration.
            '   Add the attributes associated with each configuration properties depending on the values.
            '   [Begin]
            If Me.ShouldSetupAttributes Then
                Me.UpdateConfigurationAttributes(ConfigurationAction.Assign)
            End If
            '   [End]
            '- 2
        End Sub

        Private Sub UpdateReadOnlyStates(ByVal action As ConfigurationAction)
            Me.UpdateSignalTypeReadOnlyState(action)
        End Sub

        Private Sub UpdateSignalTypeReadOnlyState(ByVal action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Reset
                    Me.SignalType.RemoveAttribute(Of ReadOnlyAttribute)()
                Case ConfigurationAction.Assign
                    ' Assign sets the read-only flag from IsSignalTypeReadOnly, and Reset removes
                    ' the attribute entirely.
                    Me.SignalType.AddAttribute(New ReadOnlyAttribute(Me.IsSignalTypeReadOnly))
            End Select
        End Sub

        Private Sub UpdateOperationalStates(ByVal action As ConfigurationAction)
            ' The LonWorks objects are operational for any assigned signal type, and only on
            ' Assign.
            Me.SetAttributeToLonWorksObjects(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso Me.SignalType.Value <> OutputSignalType.Unassigned))
            ' Minimum and Maximum apply to PWM and both analog types. For Digital and Floating
            ' they apply only when the device platform supports "HOA". A missing platform counts
            ' as no support.
            Me.Minimum.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso ({OutputSignalType.PulseWidthModulation, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps}.Contains(Me.SignalType.Value) OrElse ({OutputSignalType.Digital, OutputSignalType.Floating}.Contains(Me.SignalType.Value) AndAlso Me.ModelResource.DevicePlatform IsNot Nothing AndAlso Me.ModelResource.DevicePlatform.SupportsRequirement("HOA")))))
            Me.Maximum.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso ({OutputSignalType.PulseWidthModulation, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps}.Contains(Me.SignalType.Value) OrElse ({OutputSignalType.Digital, OutputSignalType.Floating}.Contains(Me.SignalType.Value) AndAlso Me.ModelResource.DevicePlatform IsNot Nothing AndAlso Me.ModelResource.DevicePlatform.SupportsRequirement("HOA")))))
            ' Default applies to every assigned type except Floating.
            Me.Default.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso Not {OutputSignalType.Unassigned, OutputSignalType.Floating}.Contains(Me.SignalType.Value)))
            ' Reverse action applies to Pulse, PWM, Digital and both analog types. It does not
            ' apply to Floating or Unassigned.
            Me.ReverseAction.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.Pulse, OutputSignalType.PulseWidthModulation, OutputSignalType.Digital, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps}.Contains(Me.SignalType.Value)))
            ' Floating makes the manual-name flag read-only and non-operational. Any other type
            ' makes it operational. The action is not consulted, so a Reset leaves it operational
            ' as well.
            Me.ManualNetworkName.AddAttribute(If(Me.SignalType.Value = OutputSignalType.Floating, New OperationalAttribute(False, PropertyOperationState.ReadOnly), New OperationalAttribute(True)))
            ' Warm-up time, cool-down time and period apply only to PWM.
            Me.WarmUpTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.PulseWidthModulation}.Contains(Me.SignalType.Value)))
            Me.CoolDownTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.PulseWidthModulation}.Contains(Me.SignalType.Value)))
            Me.PwmPeriod.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {OutputSignalType.PulseWidthModulation}.Contains(Me.SignalType.Value)))
            Me.UpdateLonWorkProperties(action)
        End Sub

        Private Sub UpdateLonWorkProperties(ByVal action As ConfigurationAction)
            ' A property is operational only when the action is Assign and a signal type is
            ' chosen. A Reset therefore marks every LonWorks property non-operational.
            Dim operational As Boolean = Me.SignalType.Value <> OutputSignalType.Unassigned AndAlso action = ConfigurationAction.Assign

            'As the objects are optional, check if they exist before accessing them.
            With Me.Properties
                If .Contains("CovIncrement") Then
                    ' This property is optional, so it is checked for before use; its operational
                    ' state also depends on the signal type and on the action.
                    Dim digitalDisabled As Boolean = Me.SignalType.Value = OutputSignalType.Digital OrElse Me.SignalType.Value = OutputSignalType.Pulse
                    .Item("CovIncrement").AddAttribute(New OperationalAttribute(operational AndAlso Not digitalDisabled))
                End If

                If .Contains("CovPeriod") Then .Item("CovPeriod").AddAttribute(New OperationalAttribute(operational))

                If .Contains("CovPeriodNetworkControl") Then .Item("CovPeriodNetworkControl").AddAttribute(New OperationalAttribute(operational))

                If .Contains("CovMinSendTime") Then .Item("CovMinSendTime").AddAttribute(New OperationalAttribute(operational))

            End With

            'Bind the attribute of the resource.
            Me.NetworkVariableTypeName.AddAttribute(New OperationalAttribute(operational))

        End Sub

        ''' <summary>
        ''' The framework finds this method by name through the CustomEnumProvider attribute on
        ''' SignalType and the one added at run time. Renaming it without changing both strings
        ''' breaks the list of choices.
        ''' </summary>
        Private Function OnQuerySupportedSignalTypes() As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)

            'Check if the property should be read only.
            If IsSignalTypeReadOnly() Then 'The value is read only.
                'Present only the floating value.
                members.Add(New PropertyEnumMember(OutputSignalType.Floating, EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), OutputSignalType.Floating)))
            Else 'The value can be changed.
                ' Every enum member the resource supports is offered except Floating. Floating can
                ' only appear through the read-only branch above.
                For Each releaseLevel As OutputSignalType In [Enum].GetValues(GetType(OutputSignalType))
                    If DirectCast(Me.ModelResource, ShortStackHardwareOutputResource).SupportsSignalType(releaseLevel) AndAlso releaseLevel <> OutputSignalType.Floating Then
                        members.Add(New PropertyEnumMember(releaseLevel, EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), releaseLevel)))
                    End If
                Next

                ' The Floating value is locked only while a floating resource uses this output. If
                ' the value is still Floating but no such resource exists, the stale read-only
                ' flag is cleared here so the user can pick a type from the list. Floating is not
                ' in that list.
                If Me.SignalType.Value = OutputSignalType.Floating AndAlso Me.SignalTypeSetReadOnly Then 'BugId 991
                    'Remove the read only attribute if the floating is part of the supported function.
                    Me.SignalType.AddAttribute(New ReadOnlyAttribute(False))
                End If
            End If

            Return members
        End Function

        Private Function SignalTypeSetReadOnly() As Boolean
            Dim attr = CType(Me.SignalType.GetAttribute(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)
            ' A missing attribute counts as editable.
            If attr Is Nothing OrElse Not attr.IsReadOnly Then Return False

            Return True
        End Function

        Private Function IsSignalTypeReadOnly() As Boolean
            ' The signal type is read-only only when all three hold: the resource supports
            ' Floating, the current value is Floating, and a floating output resource references
            ' this output.
            If Not DirectCast(Me.ModelResource, ShortStackHardwareOutputResource).SupportsSignalType(OutputSignalType.Floating) Then Return False
            If Me.SignalType.Value <> OutputSignalType.Floating Then Return False
            If Me.GetFloatingResource() Is Nothing Then Return False
            Return True
        End Function

        Private Sub UpdateUnitsAndRanges(ByVal action As ConfigurationAction)
            ' Minimum, Maximum and Default start with the same units and range. The analog cases
            ' take Default out of the list and give it percent instead.
            Dim properties = New List(Of PropertyWithUnits(Of Single))({Me.Minimum, Me.Maximum, Me.Default})

            'clear settings first
            properties.ForEach(Sub(prop) prop.SetBaseUnits(Nothing))
            properties.ForEach(Sub(prop) prop.RemoveAttribute(Of RangeAttribute)())

            ' After a Reset the three properties are left with no base units and no range.
            If action = ConfigurationAction.Assign Then
                Select Case Me.SignalType.Value
                    Case OutputSignalType.Floating
                        ' Floating with "HOA" gets a 0 to 12 range and no units. Without "HOA" it
                        ' returns with units and ranges left cleared.
                        If Me.ModelResource.DevicePlatform IsNot Nothing AndAlso Me.ModelResource.DevicePlatform.SupportsRequirement("HOA") Then
                            properties.ForEach(Sub(prop) prop.AddAttribute(New RangeAttribute(0, 12)))
                        Else
                            Return 'nothing to be set
                        End If

                    Case OutputSignalType.Digital
                        ' Digital gets volts RALNEZO with a 0 to 12 range only on "HOA"
                        ' platforms. Otherwise it stays cleared.
                        If Me.ModelResource.DevicePlatform IsNot Nothing AndAlso Me.ModelResource.DevicePlatform.SupportsRequirement("HOA") Then
                            properties.ForEach(Sub(prop) prop.SetBaseUnits(Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.Volts)))
                            properties.ForEach(Sub(prop) prop.AddAttribute(New RangeAttribute(0, 12)))
                        End If
                    Case OutputSignalType.PulseWidthModulation
                        properties.ForEach(Sub(prop) prop.SetBaseUnits(Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.percent)))
                        properties.ForEach(Sub(prop) prop.AddAttribute(New RangeAttribute(0, 100)))

                    ' For 0 to 10 V, Minimum and Maximum are in volts RALNEZO from 0 to 10, while
                    ' Default is in percent from 0 to 100. Default is removed from the list before
                    ' the ForEach so it never gets the voltage settings.
                    Case OutputSignalType.Analog0To10Volts
                        'Update release to add the appropriate range and units.
                        properties.Remove(Me.Default)
                        properties.ForEach(Sub(prop) prop.SetBaseUnits(Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.Volts)))
                        properties.ForEach(Sub(prop) prop.AddAttribute(New RangeAttribute(0, 10)))

                        'Add percentage for default.
                        Me.Default.SetBaseUnits(Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.percent))
                        Me.Default.AddAttribute(New RangeAttribute(0, 100))

                    ' This is the same split as the voltage case, with milliamps from 0 to 20 for
                    ' Minimum and Maximum and percent for Default.
                    Case OutputSignalType.Analog0To20Milliamps
                        'Update release to add the appropriate range and units.
                        properties.Remove(Me.Default)
                        properties.ForEach(Sub(prop) prop.SetBaseUnits(Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.Milliamperes)))
                        properties.ForEach(Sub(prop) prop.AddAttribute(New RangeAttribute(0, 20)))

                        'Add percentage for default.
                        Me.Default.SetBaseUnits(Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.percent))
                        Me.Default.AddAttribute(New RangeAttribute(0, 100))

                End Select
            End If
        End Sub

#Region " Modification of the enum custom provider "

        ''' <summary>
        ''' Update the custom enum provider attributes depending on the given actions.
        ''' </summary>
        Private Sub UpdateCustomEnumProviders(ByVal action As ConfigurationAction)
            Me.UpdateDefaultCustomEnumProvider(action)
            Me.UpdateSignalTypeCustomEnumProvider(action)
        End Sub

        ''' <summary>
        ''' Update the custom enum provider attributes of the Default property depending on the given actions.
        ''' </summary>
        Private Sub UpdateDefaultCustomEnumProvider(ByVal action As ConfigurationAction)
            For Each customEnumAttribute In Me.Default.GetAttributes(Of CustomEnumProviderAttribute)(False)
                ' Only the provider this class adds is removed, matched by name, so any other
                ' CustomEnumProviderAttribute on Default is kept. The string must match the name
                ' of the OnQueryDefaultValueMembersForDigital function.
                If customEnumAttribute.MethodName.Equals("OnQueryDefaultValueMembersForDigital") Then
                    'Only the attribute match the sut attribute name should be removed
                    Me.Default.RemoveAttribute(customEnumAttribute) 'remove the enum binding
                End If
            Next

            If action = ConfigurationAction.Assign Then
                Select Case Me.SignalType.Value
                    ' Digital and Pulse defaults are picked from the resource format's enum
                    ' members rather than typed as a number.
                    Case OutputSignalType.Digital, OutputSignalType.Pulse
                        Me.Default.AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForDigital", False, True)) 'apply custom enum provider for the digital 
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Update the custom enum provider attributes of the SignalType property depending on the given actions.
        ''' </summary>
        Private Sub UpdateSignalTypeCustomEnumProvider(ByVal action As ConfigurationAction)
            For Each customEnumAttribute In Me.SignalType.GetAttributes(Of CustomEnumProviderAttribute)(False)
                ' Removing the provider by name before any Assign keeps SignalType from carrying
                ' two copies of it after repeated Reset and Assign cycles.
                If customEnumAttribute.MethodName.Equals("OnQuerySupportedSignalTypes") Then
                    'Only the attribute match the sut attribute name should be removed
                    Me.SignalType.RemoveAttribute(customEnumAttribute) 'remove the enum binding
                End If
            Next

            If action = ConfigurationAction.Assign Then
                'Always update the SignalType list of properties based on the value of the resource.
                Me.SignalType.AddAttribute(New CustomEnumProviderAttribute("OnQuerySupportedSignalTypes", False, True))
            End If
        End Sub

#End Region
        ''' <summary>
        ''' This is the single entry point for both actions. Reset removes what each helper adds, so
        ''' the Assign that follows starts from nothing.
        ''' </summary>
        Private Sub UpdateConfigurationAttributes(ByVal action As ConfigurationAction)

            'Update the read only states.
            Me.UpdateReadOnlyStates(action)

            'Update the operational states.
            Me.UpdateOperationalStates(action)

            'Update the units and range.
            Me.UpdateUnitsAndRanges(action)

            'Update the custom enum providers.
            Me.UpdateCustomEnumProviders(action)

        End Sub

#End Region

#Region " Helper functions - actual "

        ''' <summary>
        ''' This returns the first floating output whose open or close output index equals this
        ''' output's Index, or Nothing when none does. A match is what locks the signal type to
        ''' Floating.
        ''' </summary>
        Public Function GetFloatingResource() As ShortStackFloatingOutputResource
            Dim intf = Me.ModelResource.Project.ResourceManager.GetResources(GetType(ShortStackFloatingOutputResource), True)
            For Each resource As ShortStackFloatingOutputResource In intf
                If resource.OpenOutput.Value = Me.ModelResource.Index OrElse resource.CloseOutput.Value = Me.ModelResource.Index Then Return resource
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Get the text of the signal type member.
        ''' </summary>
        ''' <remarks>If the custom enum provider is used for the generic property, use this method as the display value provider 
        ''' as using a custom enum provider doesn't affect display values.</remarks>
        Private Function GetFormattedSignalType() As String
            Return EnumTools.GetEnumMemberDescription(Me.SignalType.ValueType, Me.SignalType.Value)
        End Function

        ''' <summary>
        ''' Without a resource format the raw number is shown through CStr, which follows the
        ''' current culture, so 1.5 may appear as "1,5".
        ''' </summary>
        Private Function GetFormattedDefaultValue() As String
            If Me.ModelResource.ResourceFormat IsNot Nothing Then
                Return Me.ModelResource.ResourceFormat.GetFormattedText(Me.Default.Value, ViewModelManager.Project)
            End If
            Return CStr(Me.Default.Value)
        End Function

        ''' <summary>
        ''' Return the enum members corresponding to the resource format.
        ''' </summary>
        Private Function OnQueryDefaultValueMembersForDigital(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Return ShortStackEnumHelper.GetResourceFormatPropertyEnumMembers(Me.ModelResource.ResourceFormat, ViewModelManager.Project, True)
        End Function


#End Region

#Region " Dispose "

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' Detaching the handler keeps SignalType from holding a reference to this disposed
                ' view model.
                RemoveHandler Me.SignalType.ValueChanged, AddressOf Me.OnSignalTypeValueChanged
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region " Implementation of abstract methods "

        ''' <summary>
        ''' Return the network name of the linked peer object.
        ''' </summary>
        Public Overrides Function GetNetworkObjectName() As String
            Return DirectCast(Me.ModelResource, ShortStackHardwareOutputResource).GetCommonResource().GetCommonVariableName()
        End Function

        Private Function GetSignalTypeName() As String
            ' This returns the enum member name, such as "Analog0To10Volts", not the description
            ' shown in the grid.
            Return DirectCast(Me.ModelResource, ShortStackHardwareOutputResource).SignalType.Value.ToString()
        End Function

        Private Function GetNetworkVariableTypeName() As String
            ' ModelResource must implement INetworkVariableChangeableType. An empty string is
            ' returned when no type is set.
            Dim networkVariable As INetworkVariableChangeableType = DirectCast(Me.ModelResource, INetworkVariableChangeableType)
            If networkVariable.Type IsNot Nothing Then Return networkVariable.Type.TypeName
            Return ""
        End Function

#End Region

    End Class

End Namespace
