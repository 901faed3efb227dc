' Edits one BACnet hardware output and reshapes its editors to fit the output's signal type. On
' load it reads which signal types this output index supports, then subscribes to changes of the
' SignalType and ObjectUnit properties and to the filtering of the signal-type list. FormClosed
' removes those same handlers. ConfigureRangesFromSignalType runs on Shown and on every SignalType
' change. It picks one DisplayInterfaceFor routine, which sets visibility, ranges and units and
' rebuilds the Alarms tab, and then pushes the object unit into the alarm limit editors.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Win
Imports Braretix.Network.Data.Units
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Win.Controls

Namespace UIPlatforms.Bacnet
Public Class HardwareOutputConfiguration
    Inherits BacnetResourceConfiguration

    ''' <summary>
    ''' Bit flags for the signal types this output index supports, filled in on Load;
    ''' OnAddingSignalType tests each flag with And, so a cleared bit hides that type.
    ''' </summary>
    Private m_Features As HardwareOutputFeatures = HardwareOutputFeatures.None
    ''' <summary>
    ''' Holds the enumeration helper built by DisplayInterfaceForDigital; only the digital/pulse
    ''' layout creates one, and it is disposed before each new layout pass and when the form is
    ''' disposed.
    ''' </summary>
    Private m_EnumHelper As BacnetEnumerationEditorHelper

#Region " Form Events "

    Private Sub HardwareOutputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        ' The fixed design height goes through ScalingHelper so that it follows display scaling.
        Me.Height = Me.ScalingHelper.ScaleHeight(380)

        Dim outputComponent As HardwareOutputComponent

        ' The casts require the resource to be a ResourceUsageInfo on a BacnetPlatform; any other
        ' pairing throws an invalid cast here. Features are looked up per output index, so two
        ' outputs on the same device can offer different signal types.
        outputComponent = CType(CType(Me.Resource, ResourceUsageInfo).DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(HardwareOutputComponent))
        m_Features = outputComponent.GetHardwareOutputFeatures(Me.Resource.Index)

        ' The exact same delegates are removed in FormClosed, so these property objects stop
        ' calling into this form once it closes.
        AddHandler Resource.Properties("SignalType").ValueChanged, AddressOf OnSignalTypeChanged
        AddHandler Resource.Properties("ObjectUnit").ValueChanged, AddressOf OnObjectUnitChanged

        ' peSignalType raises AddingEnumMember once for each candidate entry, and
        ' OnAddingSignalType cancels the unsupported ones.
        AddHandler peSignalType.AddingEnumMember, AddressOf OnAddingSignalType
    End Sub

    Private Sub HardwareOutputConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        RemoveHandler Resource.Properties("SignalType").ValueChanged, AddressOf OnSignalTypeChanged
        RemoveHandler Resource.Properties("ObjectUnit").ValueChanged, AddressOf OnObjectUnitChanged

        RemoveHandler peSignalType.AddingEnumMember, AddressOf OnAddingSignalType
    End Sub

    Private Sub HardwareOutputConfiguration_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The first layout pass runs here; later passes come from OnSignalTypeChanged.
        ConfigureRangesFromSignalType()
    End Sub

    Protected Overrides Sub OnDisposed(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_EnumHelper IsNot Nothing Then
            m_EnumHelper.Dispose()
        End If
        MyBase.OnDisposed(sender, e)
    End Sub

    Protected Overrides Sub OnObjectBindingDone()
        MyBase.OnObjectBindingDone()

    End Sub

    Private Sub OnSignalTypeChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ConfigureRangesFromSignalType()
    End Sub

    Private Sub OnObjectUnitChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        OnObjectUnitChanged()
    End Sub

    ''' <summary>
    ''' Shared by the ObjectUnit event and by the end of ConfigureRangesFromSignalType. With no unit
    ''' selected, or with NoUnits, the limit label gets a single space rather than the unit's short
    ''' name.
    ''' </summary>
    Private Sub OnObjectUnitChanged()
        Dim unitCode As String

        If Me.peObjectUnit.SelectedUnit Is Nothing OrElse Me.peObjectUnit.SelectedUnit.Id = EngineeringUnits.NoUnits Then
            unitCode = " "
        Else
            unitCode = peObjectUnit.SelectedUnit.ShortName
        End If

        ' Only analog objects get low and high limits. The binary configurator has no such
        ' editors, so nothing is updated unless the tab exists and the object type is Analog.
        If Me.tabHwOutput.TabPages("tabpAlarms") IsNot Nothing AndAlso CType(Me.Resource, BacnetHardwareOutputResource).GetObjectType = BacnetObjectType.Analog Then

            ' The search is recursive because the configurator sits inside an ObjectPanel on the
            ' tab page. It matches the name given in AddAlarmsTab.
            Dim matchedControl As Control() = Me.tabHwOutput.TabPages("tabpAlarms").Controls.Find("AlarmConfigurationControl", True)

            If matchedControl.Length <> 0 AndAlso TypeOf (matchedControl(0)) Is AnalogValueAlarmConfigurator Then
                Dim analogValueAlarmConfigurator As AnalogValueAlarmConfigurator = CType(matchedControl(0), AnalogValueAlarmConfigurator)

                analogValueAlarmConfigurator.npeLowLimit.CustomUnits = unitCode
                analogValueAlarmConfigurator.npeHighLimit.CustomUnits = unitCode
            End If
        End If

    End Sub

    ''' <summary>
    ''' Floating is always rejected. Each other listed type is kept only if its feature bit is set,
    ''' and values not listed here, such as Unassigned, are never cancelled. Example: if only the
    ''' Digital bit is set, Analog0To10Volts gives And = 0 and is cancelled, while Digital survives.
    ''' </summary>
    Private Sub OnAddingSignalType(ByVal sender As Object, ByVal e As Braretix.Network.Win.AddingEnumMemberEventArgs)
        Select Case e.Item.NumericValue
            Case OutputSignalType.Floating
                e.Cancel = True
            Case OutputSignalType.Analog0To10Volts
                If (m_Features And HardwareOutputFeatures.Analog_0_10_V) = 0 Then
                    e.Cancel = True
                End If
            Case OutputSignalType.Analog0To20Milliamps
                If (m_Features And HardwareOutputFeatures.Analog_0_20_mA) = 0 Then
                    e.Cancel = True
                End If
            Case OutputSignalType.Digital
                If (m_Features And HardwareOutputFeatures.Digital) = 0 Then
                    e.Cancel = True
                End If
            Case OutputSignalType.PulseWidthModulation
                If (m_Features And HardwareOutputFeatures.PulseWidthModulation) = 0 Then
                    e.Cancel = True
                End If
            Case OutputSignalType.Pulse
                If (m_Features And HardwareOutputFeatures.Pulse) = 0 Then
                    e.Cancel = True
                End If
        End Select
    End Sub

    Private Sub ConfigureRangesFromSignalType()
        ' The suspend/resume bracket keeps the many visibility changes below from relaying out the
        ' form one by one.
        LayoutLogic.SuspendLayout(Me)

        ' The digital layout builds a fresh helper on each pass, so the previous one is released
        ' first.
        If m_EnumHelper IsNot Nothing Then
            m_EnumHelper.Dispose()
        End If

        Dim signalType As OutputSignalType = CInt(Resource.Properties("SignalType").Value)

        ' With Unassigned the whole settings panel is hidden.
        Me.flpSettings.ProgrammerVisible = (signalType <> OutputSignalType.Unassigned)

        ' Digital and Pulse share one layout. Every value not matched here, Floating included,
        ' falls to the unassigned layout.
        Select Case signalType
            Case OutputSignalType.Digital, OutputSignalType.Pulse
                DisplayInterfaceForDigital()
            Case OutputSignalType.PulseWidthModulation
                DisplayInterfaceForPulseWidthModulation()
            Case OutputSignalType.Analog0To10Volts
                DisplayInterfaceForAnalog0To10Volts()
            Case OutputSignalType.Analog0To20Milliamps
                DisplayInterfaceForAnalog0To20Milliamps()
            Case Else
                DisplayInterfaceForUnassigned()
        End Select

        ' Runs after the layout routine because that routine may have just recreated the alarm
        ' configurator, whose limit editors then need the current unit text.
        OnObjectUnitChanged()

        LayoutLogic.ResumeLayout(Me)
    End Sub

    Private Sub DisplayInterfaceForDigital()
        ' The HOA threshold editors appear only for plain Digital on a platform with HOA support.
        ' Pulse uses the same layout without them.
        If Resource.Properties("SignalType").Value = OutputSignalType.Digital AndAlso CType(Me.Resource, ResourceUsageInfo).DevicePlatform.SupportsRequirement("HOA") Then
            Me.peMinimum.ProgrammerVisible = True
            Me.peMinimum.PropertyName = "HOA OFF threshold:"

            Me.peMaximum.ProgrammerVisible = True
            Me.peMaximum.PropertyName = "HOA ON threshold:"

            ' Both HOA thresholds accept 0 to 12 and are shown in volts.
            SetUnitAndRange(Me.peMinimum, 0, 12, UnitsManager.GetUnit(EngineeringUnits.Volts))
            SetUnitAndRange(Me.peMaximum, 0, 12, UnitsManager.GetUnit(EngineeringUnits.Volts))
        Else
            Me.peMinimum.ProgrammerVisible = False
            Me.peMaximum.ProgrammerVisible = False
        End If

        Me.epeEnumeration.ProgrammerVisible = True
        Me.epeEnumeration.PropertyName = "True text / false text:"
        Me.pnlEnumeration.Visible = True

        ' The helper links the enumeration editor, the default-value enum editor and the configure
        ' link. BinaryMode is set before Run so the helper works with a two-state list.
        m_EnumHelper = New BacnetEnumerationEditorHelper(Application, Resource, Me.epeEnumeration, Me.epeDefaultEnum, Me.lnkConfigure)
        m_EnumHelper.BinaryMode = True
        m_EnumHelper.Run()

        Me.peDefaultNumeric.ProgrammerVisible = False
        Me.epeDefaultEnum.ProgrammerVisible = True

        Me.peWarmUpTime.ProgrammerVisible = False
        Me.peCoolDownTime.ProgrammerVisible = False
        Me.pePwmPeriod.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = True

        ' Passing True hides the object unit and COV increment editors.
        SetBacnetPropertiesForDigital(True)
        ' The tab is always removed before it is added, because AddAlarmsTab does nothing while a
        ' tab exists. Switching from an analog layout therefore gets a binary configurator instead
        ' of keeping the analog one.
        RemoveAlarmsTab()

        If Me.Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(BinaryValueAlarmConfigurator))
        End If

    End Sub

    ''' <summary>
    ''' PWM is the only layout that shows warm-up time, cool-down time and PWM period; its limits
    ''' run from 0 to 100 percent.
    ''' </summary>
    Private Sub DisplayInterfaceForPulseWidthModulation()
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"
        Me.epeEnumeration.ProgrammerVisible = False
        Me.pnlEnumeration.Visible = False

        Me.peDefaultNumeric.ProgrammerVisible = True
        Me.epeDefaultEnum.ProgrammerVisible = False

        Me.peWarmUpTime.ProgrammerVisible = True
        Me.peCoolDownTime.ProgrammerVisible = True
        Me.pePwmPeriod.ProgrammerVisible = True
        Me.peReverseAction.ProgrammerVisible = True

        SetUnitAndRange(Me.peMinimum, 0.0, 100.0, UnitsManager.GetUnit(EngineeringUnits.Percent))
        SetUnitAndRange(Me.peMaximum, 0.0, 100.0, UnitsManager.GetUnit(EngineeringUnits.Percent))

        SetBacnetPropertiesForDigital(False)
        RemoveAlarmsTab()
        If Me.Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(AnalogValueAlarmConfigurator))
        End If

    End Sub

    Private Sub DisplayInterfaceForAnalog0To10Volts()
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"

        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"

        Me.epeEnumeration.ProgrammerVisible = False
        Me.pnlEnumeration.Visible = False

        Me.peDefaultNumeric.ProgrammerVisible = True
        Me.epeDefaultEnum.ProgrammerVisible = False

        Me.peWarmUpTime.ProgrammerVisible = False
        Me.peCoolDownTime.ProgrammerVisible = False
        Me.pePwmPeriod.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = True

        ' Both limits get the same 0 to 10 V bounds, so the order of these two calls does not
        ' change the result.
        SetUnitAndRange(Me.peMaximum, 0.0, 10.0, UnitsManager.GetUnit(EngineeringUnits.Volts))
        SetUnitAndRange(Me.peMinimum, 0.0, 10.0, UnitsManager.GetUnit(EngineeringUnits.Volts))

        SetBacnetPropertiesForDigital(False)
        RemoveAlarmsTab()
        If Me.Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(AnalogValueAlarmConfigurator))
        End If
    End Sub

    Private Sub DisplayInterfaceForAnalog0To20Milliamps()
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"

        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"

        Me.epeEnumeration.ProgrammerVisible = False
        Me.pnlEnumeration.Visible = False

        Me.peDefaultNumeric.ProgrammerVisible = True
        Me.epeDefaultEnum.ProgrammerVisible = False

        Me.peWarmUpTime.ProgrammerVisible = False
        Me.peCoolDownTime.ProgrammerVisible = False
        Me.pePwmPeriod.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = True

        ' Same shape as the 0–10 V layout, but with bounds 0 to 20 in milliamperes.
        SetUnitAndRange(Me.peMaximum, 0.0, 20.0, UnitsManager.GetUnit(EngineeringUnits.MilliAmperes))
        SetUnitAndRange(Me.peMinimum, 0.0, 20.0, UnitsManager.GetUnit(EngineeringUnits.MilliAmperes))

        SetBacnetPropertiesForDigital(False)
        RemoveAlarmsTab()
        If Me.Application.DevicePlatform.SupportsRequirement("Alarms") Then
            AddAlarmsTab(GetType(AnalogValueAlarmConfigurator))
        End If
    End Sub

    ''' <summary>
    ''' Hides every range, default and timing editor and removes the alarms tab without adding a new
    ''' one.
    ''' </summary>
    Private Sub DisplayInterfaceForUnassigned()
        Me.peMinimum.ProgrammerVisible = False
        Me.peMaximum.ProgrammerVisible = False
        Me.epeEnumeration.ProgrammerVisible = False
        Me.pnlEnumeration.Visible = False

        Me.peDefaultNumeric.ProgrammerVisible = False
        Me.epeDefaultEnum.ProgrammerVisible = False

        Me.peWarmUpTime.ProgrammerVisible = False
        Me.peCoolDownTime.ProgrammerVisible = False
        Me.pePwmPeriod.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False

        SetBacnetPropertiesForDigital(True)

        RemoveAlarmsTab()
    End Sub

    ''' <summary>
    ''' True hides the unit and COV increment editors, and False shows them; the analog and PWM
    ''' layouts pass False.
    ''' </summary>
    Private Sub SetBacnetPropertiesForDigital(ByVal digital As Boolean)
        peObjectUnit.ProgrammerVisible = Not digital
        peCovIncrement.ProgrammerVisible = Not digital
    End Sub

    ''' <summary>
    ''' Sets the bounds and then, only if an editor is bound, switches the bound property's units
    ''' through IPropertyWithUnits and revalidates it. Example: a value of 15 left from the 0–20 mA
    ''' layout fails validation once the 0–10 V bounds apply.
    ''' </summary>
    Private Sub SetUnitAndRange(ByVal propertyEditor As Braretix.Network.Win.NumericPropertyEditor, ByVal minValue As Double, ByVal maxValue As Double, ByVal units As Unit)
        propertyEditor.MinimumValue = minValue
        propertyEditor.MaximumValue = maxValue

        If propertyEditor.BoundProperty IsNot Nothing Then
            ' The cast throws if the bound property does not implement IPropertyWithUnits.
            CType(propertyEditor.BoundProperty, Braretix.Network.Data.IPropertyWithUnits).Units = units
            propertyEditor.PerformValidation()
        End If
    End Sub

    ''' <summary>
    ''' Appends the source name in parentheses to the base title, for example " (name)". Nothing is
    ''' added when the name is null or empty.
    ''' </summary>
    Protected Overrides Sub SetWindowTitle()
        MyBase.SetWindowTitle()

        If Me.Resource IsNot Nothing Then
            Dim outputObjectName As String = CType(Me.Resource, BacnetHardwareOutputResource).GetSourceNameToDisplay()
            If Not String.IsNullOrEmpty(outputObjectName) Then
                Me.Text &= String.Format(" ({0})", outputObjectName)
            End If
        End If
    End Sub

    Private Sub AddAlarmsTab(ByVal configuratorType As System.Type)
        If Me.tabHwOutput.TabPages("tabpAlarms") Is Nothing Then
            ' Activator needs a public parameterless constructor on the configurator type.
            Dim configurationControl As Control = Activator.CreateInstance(configuratorType)
            configurationControl.Dock = DockStyle.Fill
            configurationControl.Name = "AlarmConfigurationControl"

            ' Resource and Application are handed over only when the control implements
            ' IValueAlarmConfigurator.
            If TypeOf configurationControl Is IValueAlarmConfigurator Then
                CType(configurationControl, IValueAlarmConfigurator).Resource = Me.Resource
                CType(configurationControl, IValueAlarmConfigurator).Application = Me.Application
            End If

            Dim objPanel As New ObjectPanel
            objPanel.Dock = Windows.Forms.DockStyle.Fill
            objPanel.Controls.Add(configurationControl)
            ' The ObjectPanel binds the resource to the controls it holds, including the
            ' configurator.
            objPanel.ObjectToBind = Me.Resource

            Me.tabHwOutput.TabPages.Add("tabpAlarms", "Alarms")
            Me.tabHwOutput.TabPages("tabpAlarms").Controls.Add(objPanel)
            Me.tabHwOutput.TabPages("tabpAlarms").UseVisualStyleBackColor = True

            ' The binary configurator's alarm value editor is hidden for hardware outputs.
            If configuratorType Is GetType(BinaryValueAlarmConfigurator) Then
                CType(configurationControl, BinaryValueAlarmConfigurator).bpeAlarmValue.ProgrammerVisible = False
            End If
        End If
    End Sub

    Private Sub RemoveAlarmsTab()
        Dim alarmTab As TabPage = Me.tabHwOutput.TabPages("tabpAlarms")
        If alarmTab IsNot Nothing Then
            ' The loop runs backwards because disposing a WinForms control removes it from its
            ' parent's collection, which shifts the lower indices. Clear then empties whatever
            ' remains.
            For i As Integer = alarmTab.Controls.Count - 1 To 0 Step -1
                alarmTab.Controls(i).Dispose()
            Next
            alarmTab.Controls.Clear()
            ' Removed by the same key used in AddAlarmsTab, so the next AddAlarmsTab call will
            ' pass its guard and create a new tab.
            Me.tabHwOutput.TabPages.RemoveByKey("tabpAlarms")
        End If
    End Sub

#End Region

End Class
End Namespace
