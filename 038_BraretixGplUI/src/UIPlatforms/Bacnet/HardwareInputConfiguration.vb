' Drives a BACnet hardware input configuration form, showing only the editors that fit the input's
' signal interpretation and signal type. On load it reads the device's hardware input features for
' this input index, and these features filter which interpretation and signal type members the two
' enum editors accept. Changes to the resource's SignalInterpretation, SignalType, Options and
' ObjectUnit properties arrive through OnResourcePropertyChanged. Each one either rebuilds the
' layout through one DisplayInterfaceFor method per interpretation, or reapplies ranges, units and
' enabled states. Each layout branch also removes the Alarms tab, and all but the disconnected one
' may add it again with an alarm configurator suited to the object kind.
Imports System.Collections.ObjectModel
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Win
Imports Braretix.Win.Controls
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.Bacnet
Public Class HardwareInputConfiguration
    Inherits BacnetResourceConfiguration

#Region "Private members"
    ''' <summary>
    ''' Feature flags the target device reports for this input. Until Load fills them, every
    ''' flag-gated enum member is cancelled.
    ''' </summary>
    Private m_Features As HardwareInputFeatures = HardwareInputFeatures.None
    ''' <summary>
    ''' True only while Load runs. DisplayInterfaceForSignalInterpretation reads it to choose
    ''' between suspending layout on the configuration tab and on the whole form.
    ''' </summary>
    Private m_Loading As Boolean
    ''' <summary>
    ''' Enumeration editor helper made by the Digital and MultiLevel layouts. Each layout rebuild
    ''' disposes it before any new one is made.
    ''' </summary>
    Private m_EnumHelper As BacnetEnumerationEditorHelper
#End Region

#Region "Constructors & destructors"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Methods"

#Region "Initialization"
    ''' <summary>
    ''' Reads m_Features before attaching the enum filters and before building the layout, because
    ''' the filters and the FastPulse visibility both test those flags.
    ''' </summary>
    Private Sub HardwareInputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Set the Help File.

        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' Fixes the form height and moves it down, both through the scaling helper so the sizes
        ' follow display scaling.
        Me.Height = Me.ScalingHelper.ScaleHeight(620)
        Me.Top += ScalingHelper.ScaleY(75)

        ' Set for the length of the initial layout, so the layout pass suspends only
        ' tabConfiguration and not the form itself.
        m_Loading = True

        ' Get the features on the targeted device, for this input.
        m_Features = CType(CType(Resource.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputComponent)), HardwareInputComponent).GetHardwareInputFeatures(Resource.Index)

        ' Observe adding members to the InputSignalInterpretation.
        AddHandler peSignalInterpretation.AddingEnumMember, AddressOf OnAddingSignalInterpretation

        ' Observe adding members to the InputSignalType.
        AddHandler peSignalType.AddingEnumMember, AddressOf OnAddingSignalType

        ' Configure the ranges and other from the current SignalType.
        ConfigureRangesFromSignalType()
        ' Load the thermistor types.
        LoadThermistorTypes()

        ' Display the interface depending on the current SignalInterpretation type.
        DisplayInterfaceForSignalInterpretation()

        ' Cleared here, so any later interpretation change suspends layout on the whole form.
        m_Loading = False

    End Sub
    ''' <summary>
    ''' Detaches the two enum filters attached in Load, so the editors stop calling back into this
    ''' closed form.
    ''' </summary>
    Private Sub HardwareInputConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler peSignalType.AddingEnumMember, AddressOf OnAddingSignalType
        RemoveHandler peSignalInterpretation.AddingEnumMember, AddressOf OnAddingSignalInterpretation
    End Sub
#End Region

#Region "Programmer UI handlers"
    ''' <summary>
    ''' Opens the lookup table dialog with an input range and unit set by the current signal type.
    ''' Resistance gives 0 to 350000 ohms, the two voltage types give 0 to 5 or 0 to 10 volts, and
    ''' current gives 0 to 20 milliamperes. Any other signal type leaves the dialog's own defaults
    ''' in place.
    ''' </summary>
    Private Sub btnLookupTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookupTable.Click

        Using dialog As New LookupTableConfiguration()
            dialog.Application = Me.Application
            dialog.Resource = Me.Resource
            dialog.ErrorProvider = Me.ErrorProvider

            Select Case Me.Resource.SignalType.Value
                Case InputSignalType.Resistance
                    dialog.InputMinValue = 0
                    dialog.InputMaxValue = 350000
                    dialog.InputUnits = Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.ohms)

                Case InputSignalType.Voltage0To5Volts
                    dialog.InputMinValue = 0
                    dialog.InputMaxValue = 5
                    dialog.InputUnits = Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.volts)

                Case InputSignalType.Voltage0To10Volts
                    dialog.InputMinValue = 0
                    dialog.InputMaxValue = 10
                    dialog.InputUnits = Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.volts)

                Case InputSignalType.Current0To20Milliamps
                    dialog.InputMinValue = 0
                    dialog.InputMaxValue = 20
                    dialog.InputUnits = Braretix.Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.milliamperes)

            End Select

            ' A multi-level input maps signal values to state texts. Every other interpretation
            ' maps them to numbers.
            If Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
                dialog.LookupTableMode = LookupTableMode.StateTextMode
            Else
                dialog.LookupTableMode = LookupTableMode.NumericMode
            End If

            ' Modal. The Using block disposes the dialog once it closes.
            dialog.ShowDialog()
        End Using

    End Sub

    ''' <summary>
    ''' Disposes whichever enum helper the last layout left behind, then lets the base class finish
    ''' its own disposal.
    ''' </summary>
    Protected Overrides Sub OnDisposed(sender As Object, e As System.EventArgs)
        If Me.m_EnumHelper IsNot Nothing Then
            Me.m_EnumHelper.Dispose()
        End If

        MyBase.OnDisposed(sender, e)
    End Sub

    ''' <summary>
    ''' Once binding completes, reapplies the signal-type ranges and the unit suffixes, because they
    ''' depend on bound values that were not available earlier.
    ''' </summary>
    Protected Overrides Sub OnObjectBindingDone()
        MyBase.OnObjectBindingDone()
        OnSignalTypeChanged()
        OnObjectUnitChanged()
    End Sub

#End Region

#Region "Resource handlers"

    ''' <summary>
    ''' Select Case True runs the first case whose property reference is the changed one. Each
    ''' resource property goes to its own handler.
    ''' </summary>
    Protected Overrides Sub OnResourcePropertyChanged(sender As Object, e As Braretix.Gpl.Model.Configuration.ResourcePropertyChangedEventArgs)
        Select Case True
            Case e.Property Is Me.Resource.SignalInterpretation
                OnSignalInterpretationChanged()

            Case e.Property Is Me.Resource.SignalType
                OnSignalTypeChanged()

            Case e.Property Is Me.Resource.Options
                ' NewValue holds the updated Options collection, which OnOptionsChanged reads by
                ' position.
                OnOptionsChanged(e.NewValue)

            Case e.Property Is Me.Resource.ObjectUnit
                OnObjectUnitChanged()

        End Select
    End Sub
    Private Sub OnSignalInterpretationChanged()
        DisplayInterfaceForSignalInterpretation()
    End Sub

    ''' <summary>
    ''' Element 4 of the Options collection enables the signal low and high limit editors, and
    ''' element 3 enables the minimum and maximum editors. The collection must hold at least five
    ''' items.
    ''' </summary>
    Private Sub OnOptionsChanged(prop As ReadOnlyCollection(Of BooleanProperty))
        ' Update the enable status of the SignalLowLimit and SignalHighLimit
        If prop(4).Value = True Then
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        Else
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        End If

        If prop(3).Value = True Then
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        Else
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' A new signal type changes the allowed signal ranges, units and number formats, so all of
    ''' them are recomputed.
    ''' </summary>
    Private Sub OnSignalTypeChanged()
        ConfigureRangesFromSignalType()
    End Sub

    ''' <summary>
    ''' Sends the selected object unit's short name to the unit label and to the minimum, maximum,
    ''' offset and default editors. When no unit is selected, or the unit is no_units, a single
    ''' space is used instead, so the label keeps its text.
    ''' </summary>
    Private Sub OnObjectUnitChanged()
        Dim Unit As String
        If Object.ReferenceEquals(Me.peObjectUnit.SelectedUnit, Nothing) _
          OrElse Me.peObjectUnit.SelectedUnit.Id = EngineeringUnits.no_units Then
            Unit = " "
        Else
            Unit = Me.peObjectUnit.SelectedUnit.ShortName
        End If

        ' Update the label.
        Me.lblUnits.Text = Unit

        ' Update the edited fields.
        Me.peMinimum.CustomUnits = Unit
        Me.peMaximum.CustomUnits = Unit
        Me.peOffset.CustomUnits = Unit
        Me.peDefault.CustomUnits = Unit

        ' Only analog objects use an AnalogValueAlarmConfigurator, so only their alarm low and
        ' high limits get the suffix. The control is found by the name AddAlarmsTab gives it.
        If Me.tabHwInput.TabPages("tabpAlarms") IsNot Nothing _
          AndAlso Me.Resource.GetObjectType = BacnetObjectType.Analog Then
            ' Find the alarm configuration control, if any.
            Dim foundControls As Control() = Me.tabHwInput.TabPages("tabpAlarms").Controls.Find("AlarmConfigurationControl", True)
            If foundControls.Length <> 0 AndAlso TypeOf foundControls(0) Is AnalogValueAlarmConfigurator Then
                ' There is an analog value alarm configurator inside add the UOM.
                Dim alarmConfigurator = CType(foundControls(0), AnalogValueAlarmConfigurator)
                alarmConfigurator.npeLowLimit.CustomUnits = Unit
                alarmConfigurator.npeHighLimit.CustomUnits = Unit
            End If
        End If

    End Sub

    ''' <summary>
    ''' Filters the members offered by the signal interpretation editor. Each listed interpretation
    ''' is cancelled unless its matching feature flag is set in m_Features. Members not listed here,
    ''' such as Disconnected, are always kept.
    ''' </summary>
    Private Sub OnAddingSignalInterpretation(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs)
        Select Case e.Item.NumericValue

            Case InputSignalInterpretation.Digital
                ' Do we add a digital interpretation?
                If ((m_Features And HardwareInputFeatures.Digital) <> HardwareInputFeatures.Digital) Then
                    e.Cancel = True
                End If

            Case InputSignalInterpretation.MultiLevel
                ' Do we add a multi state?
                If ((m_Features And HardwareInputFeatures.MultiLevel) <> HardwareInputFeatures.MultiLevel) Then
                    e.Cancel = True
                End If

            Case InputSignalInterpretation.Pulse
                ' Do we add a pulse interpretation?
                If ((m_Features And HardwareInputFeatures.Pulse) <> HardwareInputFeatures.Pulse) Then
                    e.Cancel = True
                End If

            Case InputSignalInterpretation.TransTable
                ' Do we add a transtable interpretation?
                If ((m_Features And HardwareInputFeatures.TransTable) <> HardwareInputFeatures.TransTable) Then
                    e.Cancel = True
                End If

            Case InputSignalInterpretation.SetpointOffset
                ' Do we add a setpoint offset interpretation?
                If ((m_Features And HardwareInputFeatures.SetpointOffset) <> HardwareInputFeatures.SetpointOffset) Then
                    e.Cancel = True
                End If

            Case InputSignalInterpretation.Thermistor
                ' Do we add thermistor signal type?
                If ((m_Features And HardwareInputFeatures.Thermistor) <> HardwareInputFeatures.Thermistor) Then
                    e.Cancel = True
                End If

            Case InputSignalInterpretation.Linear
                ' Do we add a linear interpretation
                If ((m_Features And HardwareInputFeatures.Linear) <> HardwareInputFeatures.Linear) Then
                    e.Cancel = True
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Filters the members offered by the signal type editor. Resistance passes the feature check
    ''' unconditionally, and each other listed type needs its own feature flag.
    ''' </summary>
    Private Sub OnAddingSignalType(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs)
        Select Case e.Item.NumericValue
            Case InputSignalType.Resistance
                ' The resistance signal type is always available.

            Case InputSignalType.Voltage0To5Volts
                ' Do we add the milliamps type?
                If ((m_Features And HardwareInputFeatures.Voltage0To5Volts) <> HardwareInputFeatures.Voltage0To5Volts) Then
                    e.Cancel = True
                End If

            Case InputSignalType.Voltage0To10Volts
                ' Do we add the voltage type?
                If ((m_Features And HardwareInputFeatures.Voltage0To10Volts) <> HardwareInputFeatures.Voltage0To10Volts) Then
                    e.Cancel = True
                End If

            Case InputSignalType.Current0To20Milliamps
                ' Do we add the amps type?
                If ((m_Features And HardwareInputFeatures.Current0To20Milliamps) <> HardwareInputFeatures.Current0To20Milliamps) Then
                    e.Cancel = True
                End If

        End Select

        ' For these interpretations only the first signal type is kept.
        If (Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.Digital OrElse
            Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.Pulse OrElse
            Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.Thermistor OrElse
            Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset) AndAlso e.Item.NumericValue <> 0 Then
            e.Cancel = True
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the settings area for the current signal interpretation. Layout is suspended, the
    ''' previous enum helper is disposed, one layout branch runs, the group boxes are resized and
    ''' the signal type is refreshed. Visibility flags are then synced before layout resumes.
    ''' </summary>
    Private Sub DisplayInterfaceForSignalInterpretation()
        If m_Loading Then
            LayoutLogic.SuspendLayout(Me.tabConfiguration)
        Else
            LayoutLogic.SuspendLayout(Me)
        End If

        Dim SignalInterpretation As InputSignalInterpretation = Me.Resource.SignalInterpretation.Value

        ' If the signal interpretation is "disconnected", hide the settings else show them.
        Me.flpSettings.ProgrammerVisible = (SignalInterpretation <> InputSignalInterpretation.Disconnected)

        ' Disposed before the branch runs, because the Digital and MultiLevel branches replace
        ' this field with a new helper bound to the same editors.
        Me.m_EnumHelper?.Dispose()

        ' Select the algorithm depending on the new signal interpretation selected.
        Select Case SignalInterpretation
            Case InputSignalInterpretation.Digital
                Me.DisplayInterfaceForDigital()

            Case InputSignalInterpretation.Pulse
                Me.DisplayInterfaceForPulse()

            Case InputSignalInterpretation.TransTable
                Me.DisplayInterfaceForTransTable()

            Case InputSignalInterpretation.MultiLevel
                Me.DisplayInterfaceForMultiLeVel()

            Case InputSignalInterpretation.SetpointOffset
                Me.DisplayInterfaceForSetpointOffset()

            Case InputSignalInterpretation.Thermistor
                Me.DisplayInterfaceForThermistor()

            Case InputSignalInterpretation.Linear
                Me.DisplayInterfaceForLinear()

            Case Else
                Me.DisplayInterfaceForDisconnected()
        End Select

        ' Each GroupBox is auto-sized once so it measures its currently visible contents, and then
        ' fixed 8 pixels shorter. For example, an auto-sized height of 120 becomes 112.
        For Each ctl As Control In Me.flpSettings.Controls
            If TypeOf ctl Is GroupBox Then
                With CType(ctl, GroupBox)
                    ' Reset the height to be compliant with the documentation.
                    .AutoSize = True
                    Dim newSize = ctl.Size
                    .AutoSize = False
                    ctl.Size = New Size(newSize.Width, newSize.Height - 8)
                End With
            End If
        Next
        ' Refresh the signal type.
        Me.peSignalType.RefreshValue()
        ' Set the ProgrammerVisible flag based on the controls visibility (this is particularly for enums when with a unique member)
        ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(Me.flpSettings)

        ' Resumes the same container that was suspended above, because m_Loading cannot change in
        ' between.
        If m_Loading Then
            LayoutLogic.ResumeLayout(Me.tabConfiguration)
        Else
            LayoutLogic.ResumeLayout(Me)
        End If
    End Sub

#Region "SignalInterpretation sub-algorithms"
    ''' <summary>
    ''' Recomputes everything that depends on the signal type: validation focus on the limit
    ''' editors, unit suffixes, ranges for the limits, lookup X values and signal offset, the range
    ''' label, and the number format.
    ''' </summary>
    Private Sub ConfigureRangesFromSignalType()

        ' Set the causes validation on the PEs so focus is set on them when an error is displayed.
        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.CausesValidation = False
            Me.peSignalHighLimit.CausesValidation = False
        Else
            Me.peSignalLowLimit.CausesValidation = True
            Me.peSignalHighLimit.CausesValidation = True
        End If

        ' See which value can we set, relatively to the maximum value of the signal type.
        ' Initialize at default values
        OnObjectUnitChanged()

        ' The limits and the lookup X values run from 0 to the signal type's maximum. Only editors
        ' with a bound property also get the signal-type unit.
        SetUnitAndRange(Me.peSignalHighLimit, 0, Me.Resource.MaximumValueForSignalType, Me.Resource.UnitForSignalType)
        SetUnitAndRange(Me.peSignalLowLimit, 0, Me.Resource.MaximumValueForSignalType, Me.Resource.UnitForSignalType)

        SetRange(Me.peTransTableX1, 0, Me.Resource.MaximumValueForSignalType)
        SetRange(Me.peTransTableX2, 0, Me.Resource.MaximumValueForSignalType)
        ' For example, a maximum of 10000 displays as "[0 - 10,000]" followed by the unit name.
        ' The group separator comes from the current culture.
        lblSignalRange.Text = String.Format("[{0:#,0} - {1:#,0}] {2}", 0, Me.Resource.MaximumValueForSignalType, Me.Resource.UnitForSignalType.Name)

        ' The offset range is symmetric around zero. With a maximum of 10, the offset accepts -10
        ' to 10.
        SetUnitAndRange(Me.peSignalOffset, -Me.Resource.MaximumValueForSignalType, Me.Resource.MaximumValueForSignalType, Me.Resource.UnitForSignalType)

        ' Set the rounding precision depending on the signal type.
        Select Case Me.Resource.SignalType.Value
            Case InputSignalType.Resistance
                Me.SetRoundingPrecisionOfSignal("#,0")
            Case InputSignalType.Voltage0To5Volts
                Me.SetRoundingPrecisionOfSignal("#,0.####")
            Case InputSignalType.Voltage0To10Volts
                Me.SetRoundingPrecisionOfSignal("#,0.####")
            Case InputSignalType.Current0To20Milliamps
                Me.SetRoundingPrecisionOfSignal("#,0.####")
        End Select

    End Sub

#Region "Display methods for each signal interpretation"
    ''' <summary>
    ''' In pulse mode the minimum and maximum editors become the falling and rising increments. They
    ''' have the full Single range and stay enabled whatever Options says. Most other editors and
    ''' groups are hidden, and the out-of-range group is retitled to hold the fast pulse option
    ''' instead.
    ''' </summary>
    Private Sub DisplayInterfaceForPulse()
        ' Show the good fields.
        Me.peSignalType.ProgrammerVisible = False
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Falling Increment:"

        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = Single.MaxValue
        Me.peMinimum.Enabled = True

        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Rising Increment:"

        Me.peMaximum.MinimumValue = Single.MinValue
        Me.peMaximum.MaximumValue = Single.MaxValue
        Me.peMaximum.Enabled = True

        Me.peDefault.ProgrammerVisible = False
        Me.peOffset.ProgrammerVisible = False
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = False
        Me.peSignalHighLimit.ProgrammerVisible = False
        Me.peDefaultState.ProgrammerVisible = False
        Me.btnLookupTable.Visible = False
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False
        Me.peOutOfRange.ProgrammerVisible = False
        Me.peSignalFault.ProgrammerVisible = False
        Me.peThermistorType.ProgrammerVisible = False
        Me.peEnumeration.ProgrammerVisible = False
        Me.lnkConfigure.Visible = False
        Me.opOutputConditionning.ProgrammerVisible = False

        'Reset LowLimit and HighLimit before leaving function (can be set by Interface for Thermistor)
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' Configuration
        Me.gbSelection.ProgrammerVisible = False
        Me.gbOptions.ProgrammerVisible = False
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.Text = "Configuration"
        ' The fast pulse option is shown only when the device reports the FastPulse feature for
        ' this input.
        Me.bpeFastPulse.ProgrammerVisible = (((m_Features And HardwareInputFeatures.FastPulse) = HardwareInputFeatures.FastPulse))
        Me.gbOutputConditionning.ProgrammerVisible = False

        ' The existing tab is removed first, because AddAlarmsTab does nothing while an Alarms tab
        ' exists. That would otherwise leave a configurator of the wrong kind in place.
        RemoveAlarmsTab()
        If Me.Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(AnalogValueAlarmConfigurator))
        End If
    End Sub
    ''' <summary>
    ''' The lookup table layout shows the full analog set: range, default, offsets, limits, filter,
    ''' override, smoothing, options and fault handling, plus the lookup table button.
    ''' </summary>
    Private Sub DisplayInterfaceForTransTable()
        ' Show the good fields.
        Me.peSignalType.ProgrammerVisible = True
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"

        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = Single.MaxValue
        Me.peMaximum.ProgrammerVisible = True

        Me.peMaximum.PropertyName = "Maximum:"

        Me.peMaximum.MinimumValue = Single.MinValue
        Me.peMaximum.MaximumValue = Single.MaxValue

        ' Option 3 enables the minimum and maximum editors here, the same rule OnOptionsChanged
        ' applies.
        If (Me.Resource.Properties("Options").Value(3).value = False) Then
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        Else
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        End If

        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = True
        Me.peSignalOffset.ProgrammerVisible = True

        Me.peSignalLowLimit.ProgrammerVisible = True
        Me.peSignalHighLimit.ProgrammerVisible = True

        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        Else
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        End If

        Me.peDefaultState.ProgrammerVisible = False
        Me.btnLookupTable.Visible = True
        Me.peUseFilter.ProgrammerVisible = True
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = True
        Me.peSmoothCurve.ProgrammerVisible = True
        Me.opOptions.ProgrammerVisible = True
        Me.peOutOfRange.ProgrammerVisible = True
        Me.peSignalFault.ProgrammerVisible = True
        Me.peThermistorType.ProgrammerVisible = False
        Me.peEnumeration.ProgrammerVisible = False
        Me.lnkConfigure.Visible = False
        Me.opOutputConditionning.ProgrammerVisible = False

        'Reset LowLimit and HighLimit before leaving function (can be set by Interface for Thermistor)
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' Configuration
        Me.gbSelection.ProgrammerVisible = True
        Me.gbOptions.ProgrammerVisible = True
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        ' Restores the title that the pulse layout replaces.
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.bpeFastPulse.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = True

        RemoveAlarmsTab()
        If Me.Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(AnalogValueAlarmConfigurator))
        End If
    End Sub
    ''' <summary>
    ''' Binary input layout. It shows the default state, reverse action and a true/false text
    ''' enumeration, and attaches a binary alarm configurator when the platform supports alarms.
    ''' </summary>
    Private Sub DisplayInterfaceForDigital()
        ' Show the good fields.
        Me.peSignalType.ProgrammerVisible = False
        Me.peMinimum.ProgrammerVisible = False
        Me.peMaximum.ProgrammerVisible = False
        Me.peDefault.ProgrammerVisible = False
        Me.peOffset.ProgrammerVisible = False
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = False
        Me.peSignalHighLimit.ProgrammerVisible = False
        Me.peDefaultState.ProgrammerVisible = True
        Me.btnLookupTable.Visible = False
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = True
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False
        Me.peOutOfRange.ProgrammerVisible = False
        Me.peSignalFault.ProgrammerVisible = False
        Me.peThermistorType.ProgrammerVisible = False
        Me.peEnumeration.ProgrammerVisible = True
        Me.peEnumeration.PropertyName = "True text / false text:"
        Me.lnkConfigure.Visible = True
        Me.opOutputConditionning.ProgrammerVisible = True

        ' The helper is given the enumeration editor, the default state editor and the configure
        ' link. It must be created after the disposal in DisplayInterfaceForSignalInterpretation,
        ' and Run is called after its mode is set.
        Me.m_EnumHelper = New BacnetEnumerationEditorHelper(Application, Resource, peEnumeration, peDefaultState, lnkConfigure)
        m_EnumHelper.BinaryMode = True
        m_EnumHelper.Run()

        'Reset LowLimit and HighLimit before leaving function (can be set by Interface for Thermistor)
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' Configuration
        Me.gbSelection.ProgrammerVisible = False
        Me.gbOptions.ProgrammerVisible = True
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = True

        RemoveAlarmsTab()
        If Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(BinaryValueAlarmConfigurator))
        End If
    End Sub

    ''' <summary>
    ''' Multi-level layout. It shows the signal type, the signal limits, a state enumeration of up
    ''' to 32 members and the lookup table button, and uses a multi-state alarm configurator.
    ''' </summary>
    Private Sub DisplayInterfaceForMultiLeVel()
        ' Show the good fields.
        Me.peSignalType.ProgrammerVisible = True
        Me.peMinimum.ProgrammerVisible = False
        Me.peMaximum.ProgrammerVisible = False
        Me.peDefault.ProgrammerVisible = False
        Me.peOffset.ProgrammerVisible = False
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = True
        Me.peSignalHighLimit.ProgrammerVisible = True

        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        Else
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        End If

        Me.peDefaultState.ProgrammerVisible = True
        Me.btnLookupTable.Visible = True
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False
        Me.peOutOfRange.ProgrammerVisible = False
        Me.peSignalFault.ProgrammerVisible = True
        Me.peThermistorType.ProgrammerVisible = False

        Me.peEnumeration.ProgrammerVisible = True
        Me.peEnumeration.PropertyName = "Enumeration:"

        Me.lnkConfigure.Visible = True
        Me.opOutputConditionning.ProgrammerVisible = True

        Me.m_EnumHelper = New BacnetEnumerationEditorHelper(Application, Resource, peEnumeration, peDefaultState, lnkConfigure)
        ' Set before Run, so the helper limits the enumeration to 32 members.
        m_EnumHelper.MaximumMembers = 32
        m_EnumHelper.Run()

        'Reset LowLimit and HighLimit before leaving function (can be set by Interface for Thermistor)
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' Configuration
        Me.gbSelection.ProgrammerVisible = True
        Me.gbOptions.ProgrammerVisible = False
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.gbOutputConditionning.ProgrammerVisible = True

        RemoveAlarmsTab()
        If Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(MultiStateValueAlarmConfigurator))
        End If
    End Sub
    ''' <summary>
    ''' Setpoint offset layout. The minimum cannot go above 0 and the maximum cannot go below 0, so
    ''' the range always spans zero. The Y values of the lookup points follow the same split.
    ''' </summary>
    Private Sub DisplayInterfaceForSetpointOffset()

        ' Show the good fields.
        Me.peSignalType.ProgrammerVisible = False
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"

        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = 0
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"

        Me.peMaximum.MinimumValue = 0
        Me.peMaximum.MaximumValue = Single.MaxValue

        If (Me.Resource.Options.Value(3).Value = False) Then
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        Else
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        End If

        Me.peDefaultState.ProgrammerVisible = False

        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = False
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = True
        Me.peSignalHighLimit.ProgrammerVisible = True

        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        Else
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        End If

        Me.btnLookupTable.Visible = False
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False
        Me.peOutOfRange.ProgrammerVisible = True
        Me.peSignalFault.ProgrammerVisible = True
        Me.peThermistorType.ProgrammerVisible = False
        Me.peEnumeration.ProgrammerVisible = False
        Me.lnkConfigure.Visible = False
        Me.opOutputConditionning.ProgrammerVisible = False

        'set LowLimit and HighLimit before leaving function (can be set by Interface for Thermistor)
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = 0
        Me.peTransTableY2.MinimumValue = 0
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' The second X editor is rebound to lookup entry 3 and limited to 0 to 350000. It is
        ' refreshed so it shows that entry's values. ValidateOrder compares entry 3 in this mode
        ' for the same reason.
        Me.peTransTableX2.MinimumValue = 0
        Me.peTransTableX2.MaximumValue = 350000

        Me.peTransTableX2.ObjectQuery = "LookupTable/Value/Entries(3)/XValue"
        Me.peTransTableY2.ObjectQuery = "LookupTable/Value/Entries(3)/YValue"
        Me.peTransTableX2.RefreshValue()
        Me.peTransTableY2.RefreshValue()

        ' Configuration
        Me.gbSelection.ProgrammerVisible = False
        Me.gbOptions.ProgrammerVisible = False
        Me.gbSignalConfiguration.ProgrammerVisible = True
        Me.gbFaultManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.bpeFastPulse.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = True

        RemoveAlarmsTab()
        If Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(AnalogValueAlarmConfigurator))
        End If
    End Sub

    ''' <summary>
    ''' Thermistor layout. It shows the thermistor type selector, range, default and offsets,
    ''' filter, override and options, but not the signal limits or fault handling.
    ''' </summary>
    Private Sub DisplayInterfaceForThermistor()
        ' Show the good fields.
        Me.peSignalType.ProgrammerVisible = False
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"

        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = Single.MaxValue
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"

        Me.peMaximum.MinimumValue = Single.MinValue
        Me.peMaximum.MaximumValue = Single.MaxValue

        If (Me.Resource.Options.Value(3).Value = False) Then
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        Else
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        End If

        Me.peDefaultState.ProgrammerVisible = False

        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = True
        Me.peSignalOffset.ProgrammerVisible = True
        Me.peSignalLowLimit.ProgrammerVisible = False
        Me.peSignalHighLimit.ProgrammerVisible = False

        Me.btnLookupTable.Visible = False
        Me.peUseFilter.ProgrammerVisible = True
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = True
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = True
        Me.peOutOfRange.ProgrammerVisible = True
        Me.peSignalFault.ProgrammerVisible = False
        Me.peThermistorType.ProgrammerVisible = True
        Me.peEnumeration.ProgrammerVisible = False
        Me.lnkConfigure.Visible = False
        Me.opOutputConditionning.ProgrammerVisible = False

        'Reset LowLimit and HighLimit before leaving function (can be set by Interface for Thermistor)
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' Configuration
        Me.gbSelection.ProgrammerVisible = True
        Me.gbOptions.ProgrammerVisible = True
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.bpeFastPulse.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = True

        RemoveAlarmsTab()
        If Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(AnalogValueAlarmConfigurator))
        End If
    End Sub

    ''' <summary>
    ''' Linear layout. It shows range, default, limits, filter, options, out-of-range and fault
    ''' handling, plus the signal configuration group for the two scaling points.
    ''' </summary>
    Private Sub DisplayInterfaceForLinear()
        ' Show the good fields.
        Me.peSignalType.ProgrammerVisible = True
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"

        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = Single.MaxValue
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"

        Me.peMaximum.MinimumValue = Single.MinValue
        Me.peMaximum.MaximumValue = Single.MaxValue

        If (Me.Resource.Options.Value(3).Value = False) Then
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        Else
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        End If

        Me.peDefaultState.ProgrammerVisible = False

        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = False
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = True
        Me.peSignalHighLimit.ProgrammerVisible = True

        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        Else
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        End If

        Me.btnLookupTable.Visible = False
        Me.peUseFilter.ProgrammerVisible = True
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = True
        Me.peOutOfRange.ProgrammerVisible = True
        Me.peSignalFault.ProgrammerVisible = True
        Me.peThermistorType.ProgrammerVisible = False
        Me.peEnumeration.ProgrammerVisible = False
        Me.lnkConfigure.Visible = False
        Me.opOutputConditionning.ProgrammerVisible = False

        'Reset LowLimit and HighLimit before leaving function (can be set by Interface for Thermistor)
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        Me.peTransTableX2.MinimumValue = 0
        Me.peTransTableX2.MaximumValue = 350000

        ' Here the second X and Y editors point at lookup entry 1, the entry ValidateOrder
        ' compares for every interpretation other than setpoint offset.
        Me.peTransTableX2.ObjectQuery = "LookupTable/Value/Entries(1)/XValue"
        Me.peTransTableY2.ObjectQuery = "LookupTable/Value/Entries(1)/YValue"
        Me.peTransTableX2.RefreshValue()
        Me.peTransTableY2.RefreshValue()

        ' Configuration
        Me.gbSelection.ProgrammerVisible = True
        Me.gbOptions.ProgrammerVisible = True
        Me.gbSignalConfiguration.ProgrammerVisible = True
        Me.gbFaultManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.bpeFastPulse.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = True

        RemoveAlarmsTab()
        If Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(AnalogValueAlarmConfigurator))
        End If
    End Sub
    ''' <summary>
    ''' Hides every editor and group. It removes the Alarms tab without adding it back, so a
    ''' disconnected input has no alarm configuration.
    ''' </summary>
    Private Sub DisplayInterfaceForDisconnected()

        ' Hide all the fields.
        Me.peSignalType.ProgrammerVisible = False
        Me.peMinimum.ProgrammerVisible = False
        Me.peMaximum.ProgrammerVisible = False
        Me.peDefault.ProgrammerVisible = False
        Me.peOffset.ProgrammerVisible = False
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = False
        Me.peSignalHighLimit.ProgrammerVisible = False
        Me.peDefaultState.ProgrammerVisible = False
        Me.btnLookupTable.Visible = False
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False
        Me.peOutOfRange.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.peSignalFault.ProgrammerVisible = False
        Me.peThermistorType.ProgrammerVisible = False
        Me.peEnumeration.ProgrammerVisible = False
        Me.lnkConfigure.Visible = False
        Me.opOutputConditionning.ProgrammerVisible = False

        'Reset LowLimit and HighLimit before leaving function (can be set by Interface for Thermistor)
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' Configuration
        Me.gbSelection.ProgrammerVisible = False
        Me.gbOptions.ProgrammerVisible = False
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = False

        RemoveAlarmsTab()
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Adds only the thermistors whose requirements the device platform meets. Items are appended,
    ''' not replaced, so this runs once, from Load.
    ''' </summary>
    Private Sub LoadThermistorTypes()
        For Each ThermistorInfo As ThermistorInfo In ThermistorManager.Thermistors
            If Me.Application.DevicePlatform.SupportsRequirements(ThermistorInfo.Requirements) Then
                Me.peThermistorType.CustomEnumItems.Add(New CustomEnumItem(ThermistorInfo.ID, ThermistorInfo.Name, ThermistorInfo.Name))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Applies the range and then, if the editor has a bound property, sets that property's units
    ''' and validates again. The bound property must implement IPropertyWithUnits, or the cast
    ''' throws.
    ''' </summary>
    Private Sub SetUnitAndRange(ByVal propertyEditor As NumericPropertyEditor, ByVal minValue As Double, ByVal maxValue As Double, ByVal units As Unit)
        SetRange(propertyEditor, minValue, maxValue)
        If propertyEditor.BoundProperty IsNot Nothing Then
            CType(propertyEditor.BoundProperty, Braretix.Network.Data.IPropertyWithUnits).Units = units
            propertyEditor.PerformValidation()
        End If

    End Sub
    ''' <summary>
    ''' Validates right after changing the bounds, so a value now outside the new range is flagged
    ''' at once.
    ''' </summary>
    Private Sub SetRange(ByVal propertyEditor As NumericPropertyEditor, ByVal minValue As Double, ByVal maxValue As Double)
        propertyEditor.MinimumValue = minValue
        propertyEditor.MaximumValue = maxValue
        propertyEditor.PerformValidation()

    End Sub

#Region "Performs validation"

    ''' <summary>
    ''' Runs the ascending-order check first, so the custom error on the second X editor is current
    ''' when the base validation runs.
    ''' </summary>
    Public Overrides Function PerformValidation() As Boolean
        ValidateOrder()
        Return MyBase.PerformValidation()
    End Function

#End Region

#Region "Rounding precision"
    ''' <summary>
    ''' Sets one number format on the lookup X editors and the signal limit and offset editors, so
    ''' all signal-side values show the same precision.
    ''' </summary>
    Private Sub SetRoundingPrecisionOfSignal(ByVal format As String)
        Me.peTransTableX1.NumericFormat = format
        Me.peTransTableX2.NumericFormat = format
        Me.peSignalLowLimit.NumericFormat = format
        Me.peSignalHighLimit.NumericFormat = format
        Me.peSignalOffset.NumericFormat = format
    End Sub

    ''' <summary>
    ''' The first lookup X value must not exceed the second compared one. That is entry 3 for
    ''' setpoint offset and entry 1 otherwise. For example, 200 followed by 100 sets the error,
    ''' while equal values pass. An empty string clears the error.
    ''' </summary>
    Private Sub ValidateOrder()
        Dim value1, value2 As Single
        value1 = CSng(Me.Resource.LookupTable.Value.Entries(0).XValue.Value)
        If Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
            value2 = CSng(Me.Resource.LookupTable.Value.Entries(3).XValue.Value)
        Else
            value2 = CSng(Me.Resource.LookupTable.Value.Entries(1).XValue.Value)
        End If

        If value1 > value2 Then
            Me.peTransTableX2.CustomError = "Item value is not set in ascending order"
        Else
            Me.peTransTableX2.CustomError = String.Empty
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Appends the resource's display source name in parentheses when there is one, for example "
    ''' (name)".
    ''' </summary>
    Protected Overrides Sub SetWindowTitle()
        MyBase.SetWindowTitle()

        If Me.Resource IsNot Nothing Then
            Dim name As String = Me.Resource.GetSourceNameToDisplay()

            If Not String.IsNullOrEmpty(name) Then
                Me.Text &= String.Format(" ({0})", name)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates the alarm configurator of the given type, which needs a parameterless constructor,
    ''' only when no Alarms tab exists. It is named so that OnObjectUnitChanged can find it. Value
    ''' alarm configurators also get the resource and application, and the control is hosted in an
    ''' ObjectPanel bound to the resource.
    ''' </summary>
    Private Sub AddAlarmsTab(configuratorType As Type)
        If Me.tabHwInput.TabPages("tabpAlarms") Is Nothing Then
            ' Let's create an alarms configurator.
            Dim alarmConfigurationControl As Control = Activator.CreateInstance(configuratorType)
            alarmConfigurationControl.Dock = DockStyle.Fill
            alarmConfigurationControl.Name = "AlarmConfigurationControl"

            If TypeOf alarmConfigurationControl Is IValueAlarmConfigurator Then
                ' This is a value alarm configurator.
                CType(alarmConfigurationControl, IValueAlarmConfigurator).Resource = Me.Resource
                CType(alarmConfigurationControl, IValueAlarmConfigurator).Application = Me.Application
            End If

            ' Add the configuration control into a binding panel.
            Dim panel As New ObjectPanel()
            panel.Dock = DockStyle.Fill
            panel.Controls.Add(alarmConfigurationControl)
            panel.ObjectToBind = Me.Resource
            Me.tabHwInput.TabPages.Add("tabpAlarms", "Alarms")
            Me.tabHwInput.TabPages("tabpAlarms").Controls.Add(panel)
            Me.tabHwInput.TabPages("tabpAlarms").UseVisualStyleBackColor = True

        End If
    End Sub

    ''' <summary>
    ''' Disposes the tab's controls from last to first. Disposing a WinForms control detaches it
    ''' from its parent, which would shift the indices of a forward loop. The tab is then removed by
    ''' key.
    ''' </summary>
    Private Sub RemoveAlarmsTab()
        Dim alarmsTabPage As TabPage = Me.tabHwInput.TabPages("tabpAlarms")
        If alarmsTabPage IsNot Nothing Then
            For i As Integer = alarmsTabPage.Controls.Count - 1 To 0 Step -1
                alarmsTabPage.Controls(i).Dispose()
            Next
            alarmsTabPage.Controls.Clear()
            Me.tabHwInput.TabPages.RemoveByKey("tabpAlarms")
        End If
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Narrows the base resource to a hardware input. A base resource of any other type makes the
    ''' getter's cast throw.
    ''' </summary>
    Public Shadows Property Resource() As BacnetHardwareInputResource
        Get
            Return CType(MyBase.Resource, BacnetHardwareInputResource)
        End Get
        Set(ByVal value As BacnetHardwareInputResource)
            MyBase.Resource = value
        End Set
    End Property
#End Region

End Class
End Namespace
