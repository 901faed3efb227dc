' This dialog edits a ShortStack hardware output resource and shows only the editors that suit its
' current signal type. On Load it reads this output's feature flags from the device template,
' hooks the resource's SignalType property and the signal type combo, and titles the three timing
' group boxes from the resource's variable names. The feature flags decide which signal types the
' combo may offer. The first Shown event and every later SignalType change run
' ConfigureRangesFromSignalType, which picks one DisplayInterfaceFor method to set editor
' visibility, labels, units and ranges. The handlers added on Load are removed again on
' FormClosed.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Shared.Interop
Imports Braretix.Network.Data
Imports Braretix.Win.Controls
Imports Braretix.Gpl.UI.Win
Imports Braretix.Network.Data.Lon

Namespace UIPlatforms.ShortStack
''' <summary>
'''   Hardware output configuration dialog
''' </summary>
''' <remarks>
''' </remarks>
Partial Public Class HardwareOutputConfiguration
    Inherits ShortStackResourceConfiguration

    ''' <summary>
    ''' Holds the feature flags for this output's index and is filled on Load. While it is still
    ''' None, OnAddingSignalType refuses every signal type it checks, so only the unlisted values
    ''' pass.
    ''' </summary>
    Private m_Features As HardwareOutputFeatures = HardwareOutputFeatures.None

    Private Sub HardwareOutputConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Setup HelpFile
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' Called when the configuration dialog is created from a Resource to configure
        ' Get Features
        m_Features = DirectCast(DirectCast(DirectCast(Resource, ResourceUsageInfo).DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(HardwareOutputComponent)), HardwareOutputComponent).GetHardwareOutputFeatures(DirectCast(Resource, ResourceUsageInfo).Index)

        ' Initialize the signal type control combobox
        AddHandler Resource.Properties("SignalType").ValueChanged, AddressOf OnSignalTypeChanged
        ' This handler reads m_Features, so it is attached only after the flags have been loaded
        ' above.
        AddHandler peSignalType.AddingEnumMember, AddressOf OnAddingSignalType

        ' Ensure that all seconds are shown as seconds
        peCovMinSendTime.CustomUnits = "s"
        ' The common status and network control timing editors get the same forced seconds unit as
        ' the status editors.
        peCovMinSendTimeCommon.CustomUnits = "s"
        peCovPeriod.CustomUnits = "s"
        peCovPeriodCommon.CustomUnits = "s"
        peCovPeriodNetworkControl.CustomUnits = "s"

        ' The increment for the SNVT_switch type is the voltage. This voltage is stored in the ValueNode
        If DirectCast(Resource, ShortStackHardwareOutputResource).Type.FullTypeName = "SNVT_switch" Then
            peCovIncrement.ObjectQuery = "CovIncrement/ValueNode/Nodes(0)"
        Else
            ' Normal case
            peCovIncrement.ObjectQuery = "CovIncrement"
        End If
        ' DirectCast throws InvalidCastException if the resource is not a
        ' ShortStackHardwareOutputResource. The titles become, for example, "<LmoName> -
        ' <OutputVariableName> (Status)".
        Dim sshwoRes As ShortStackHardwareOutputResource = DirectCast(Resource, ShortStackHardwareOutputResource)

        Me.ogbStatusTimingConfiguration.Text = sshwoRes.LmoName & " - " & sshwoRes.OutputVariableName & " (Status)"
        Me.ogbNetworkControlTimingConfiguration.Text = sshwoRes.LmoName & " - " & sshwoRes.InputVariableName & " (Network Control)"

        ' The common variable and its owner are both cast to ILonObject to get their programmatic
        ' names. A Nothing result here would fail on the next line.
        Dim commonStatusVar As INetworkVariable = sshwoRes.GetCommonNetworkVariable()
        Me.ogbCommonTimingConfiguration.Text = CType(commonStatusVar.Owner, ILonObject).ProgrammaticName & " - " & CType(commonStatusVar, ILonObject).ProgrammaticName & " (Common Status)"
    End Sub

    ''' <summary>
    ''' Detaches exactly the delegates added on Load, so that later SignalType changes on the
    ''' resource no longer call into this closed form.
    ''' </summary>
    Private Sub HardwareOutputConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        RemoveHandler Resource.Properties("SignalType").ValueChanged, AddressOf OnSignalTypeChanged
        RemoveHandler peSignalType.AddingEnumMember, AddressOf OnAddingSignalType
    End Sub

    ''' <summary>
    ''' The ranges are first applied here, after Load has set up the editors. After that, only
    ''' OnSignalTypeChanged reapplies them.
    ''' </summary>
    Private Sub HardwareOutputConfiguration_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ConfigureRangesFromSignalType()
    End Sub

#Region "Action handlers"
    ''' <summary>
    ''' Runs on every change to the SignalType property value, whatever made the change, and
    ''' rebuilds the whole layout.
    ''' </summary>
    Private Sub OnSignalTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
        ' Reset possible ranges
        ConfigureRangesFromSignalType()
    End Sub

    ''' <summary>
    ''' Before adding a new signal type, check the features that we want to make sure it's possible.
    ''' </summary>
    Private Sub OnAddingSignalType(sender As Object, e As AddingEnumMemberEventArgs)
        ' NumericValue is a Double that is compared against the enum members. For example, if
        ' m_Features holds only Digital, Analog0To10Volts gives an AND of 0 and is cancelled,
        ' while Digital gives a nonzero result and is kept.
        Dim cat As Double = e.Item.NumericValue
        ' A type is refused when its feature bit is absent, since the AND is 0. Floating is always
        ' refused, whatever the features. Values not listed here, such as Unassigned, are always
        ' offered.
        Select Case cat
            Case OutputSignalType.Analog0To10Volts
                If (m_Features And HardwareOutputFeatures.Analog_0_10_V) = 0 Then
                    e.Cancel = True
                End If
            Case OutputSignalType.Floating
                e.Cancel = True
            Case OutputSignalType.Analog0To20Milliamps
                If (m_Features And HardwareOutputFeatures.Analog_0_20_mA) = 0 Then
                    e.Cancel = True
                End If
            Case OutputSignalType.PulseWidthModulation
                If (m_Features And HardwareOutputFeatures.PulseWidthModulation) = 0 Then
                    e.Cancel = True
                End If
            Case OutputSignalType.Digital
                If (m_Features And HardwareOutputFeatures.Digital) = 0 Then
                    e.Cancel = True
                End If
            Case OutputSignalType.Pulse
                If (m_Features And HardwareOutputFeatures.Pulse) = 0 Then
                    e.Cancel = True
                End If
        End Select
    End Sub

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Does the necessary adjustments of the UI to configure edit the resource
    ''' based on the current signal type property.
    ''' </summary>
    Private Sub ConfigureRangesFromSignalType()
        ' Suspend UI layout
        LayoutLogic.SuspendLayout(tabConfiguration)
        ' The property value is converted through CInt before the cast. A number that matches no
        ' member reaches Case Else below.
        Dim signalType As OutputSignalType = CType(CInt(Resource.Properties("SignalType").Value), OutputSignalType)

        ' Unassigned hides the whole settings panel, although DisplayInterfaceForUnassigned still
        ' sets the visibility of the editors inside it.
        Me.flpSettings.ProgrammerVisible = signalType <> OutputSignalType.Unassigned

        Select Case signalType
            ' Digital and Pulse share the digital layout. Case Else covers Unassigned and any
            ' other value, including Floating.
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

        LayoutLogic.ResumeLayout(tabConfiguration)
    End Sub
    ''' <summary>
    ''' The min and max editors become HOA thresholds in the 0 to 12 V range only for Digital on a
    ''' platform with the "HOA" requirement. The other analog layouts set their labels back to
    ''' "Minimum:" and "Maximum:".
    ''' </summary>
    Private Sub DisplayInterfaceForDigital()
        ' Check if HOA is supported
        If Resource.Properties("SignalType").Value = OutputSignalType.Digital AndAlso DirectCast(Resource, ResourceUsageInfo).DevicePlatform.SupportsRequirement("HOA") Then
            ' Both thresholds get the same 0 to 12 V limits and the Volts unit through
            ' SetUnitAndRange, which also revalidates the bound values.
            Me.peMinimum.ProgrammerVisible = True
            Me.peMinimum.PropertyName = "HOA OFF threshold:"
            Me.peMaximum.ProgrammerVisible = True
            Me.peMaximum.PropertyName = "HOA ON threshold:"
            SetUnitAndRange(Me.peMinimum, 0, 12, UnitsManager.GetUnit(EngineeringUnits.Volts))
            SetUnitAndRange(Me.peMaximum, 0, 12, UnitsManager.GetUnit(EngineeringUnits.Volts))
        Else
            ' Pulse always reaches this branch because the check above asks for Digital. Digital
            ' on a platform without HOA reaches it as well.
            Me.peMinimum.ProgrammerVisible = False
            Me.peMaximum.ProgrammerVisible = False
        End If

        ' The digital layouts edit the default as an enum value, while the analog and PWM layouts
        ' use the numeric default editor.
        Me.peDefaultNumeric.ProgrammerVisible = False
        Me.peDefaultEnum.ProgrammerVisible = True

        Me.peWarmUpTime.ProgrammerVisible = False
        Me.peCoolDownTime.ProgrammerVisible = False
        Me.pePwmPeriod.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = True

        ' This is the only layout that hides the COV increment. Every other layout, Unassigned
        ' included, shows it.
        Me.peCovIncrement.ProgrammerVisible = False
    End Sub

    ''' <summary>
    ''' PWM is the only layout that shows warm-up time, cool-down time and PWM period. Its minimum
    ''' and maximum are both limited to 0 to 100 percent.
    ''' </summary>
    Private Sub DisplayInterfaceForPulseWidthModulation()
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peDefaultNumeric.ProgrammerVisible = True
        Me.peDefaultEnum.ProgrammerVisible = False
        Me.peWarmUpTime.ProgrammerVisible = True
        Me.peCoolDownTime.ProgrammerVisible = True
        Me.pePwmPeriod.ProgrammerVisible = True
        Me.peReverseAction.ProgrammerVisible = True

        SetUnitAndRange(Me.peMinimum, 0, 100, UnitsManager.GetUnit(EngineeringUnits.Percent))
        SetUnitAndRange(Me.peMaximum, 0, 100, UnitsManager.GetUnit(EngineeringUnits.Percent))

        Me.peCovIncrement.ProgrammerVisible = True
    End Sub
    ''' <summary>
    ''' Maximum and minimum get identical 0 to 10 V limits, so the order of the two calls does not
    ''' change the result.
    ''' </summary>
    Private Sub DisplayInterfaceForAnalog0To10Volts()
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peDefaultNumeric.ProgrammerVisible = True
        Me.peDefaultEnum.ProgrammerVisible = False
        Me.peWarmUpTime.ProgrammerVisible = False
        Me.peCoolDownTime.ProgrammerVisible = False
        Me.pePwmPeriod.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = True
        SetUnitAndRange(Me.peMaximum, 0, 10, UnitsManager.GetUnit(EngineeringUnits.Volts))
        SetUnitAndRange(Me.peMinimum, 0, 10, UnitsManager.GetUnit(EngineeringUnits.Volts))

        Me.peCovIncrement.ProgrammerVisible = True
    End Sub
    ''' <summary>
    ''' This follows the same pattern as the 0 to 10 V layout, with 0 to 20 mA limits and the
    ''' Milliamp unit.
    ''' </summary>
    Private Sub DisplayInterfaceForAnalog0To20Milliamps()
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peDefaultNumeric.ProgrammerVisible = True
        Me.peDefaultEnum.ProgrammerVisible = False
        Me.peWarmUpTime.ProgrammerVisible = False
        Me.peCoolDownTime.ProgrammerVisible = False
        Me.pePwmPeriod.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = True

        SetUnitAndRange(Me.peMaximum, 0, 20, UnitsManager.GetUnit(EngineeringUnits.Milliamp))
        SetUnitAndRange(Me.peMinimum, 0, 20, UnitsManager.GetUnit(EngineeringUnits.Milliamp))

        Me.peCovIncrement.ProgrammerVisible = True
    End Sub
    ''' <summary>
    ''' Every type-specific editor is hidden, but the COV increment stays visible, unlike in
    ''' DisplayInterfaceForDigital.
    ''' </summary>
    Private Sub DisplayInterfaceForUnassigned()
        Me.peMinimum.ProgrammerVisible = False
        Me.peMaximum.ProgrammerVisible = False
        Me.peDefaultNumeric.ProgrammerVisible = False
        Me.peDefaultEnum.ProgrammerVisible = False
        Me.peWarmUpTime.ProgrammerVisible = False
        Me.peCoolDownTime.ProgrammerVisible = False
        Me.pePwmPeriod.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False

        Me.peCovIncrement.ProgrammerVisible = True
    End Sub

    ''' <summary>
    ''' The editor limits are set first, so the revalidation below checks the current value against
    ''' the new range. The unit is written on the bound property itself, which must implement
    ''' IPropertyWithUnits or CType throws.
    ''' </summary>
    Private Sub SetUnitAndRange(propertyEditor As NumericPropertyEditor, minValue As Double, maxValue As Double, units As Unit)
        propertyEditor.MinimumValue = minValue
        propertyEditor.MaximumValue = maxValue

        ' Set the bound property units.
        If propertyEditor.BoundProperty IsNot Nothing Then
            CType(propertyEditor.BoundProperty, IPropertyWithUnits).Units = units
            ' This revalidation runs only when a property is bound. Without one, only the limits
            ' change and no check is made.
            propertyEditor.PerformValidation()
        End If
    End Sub

    ''' <summary>
    ''' Appends the display source name in parentheses to the base title. For example, a source "X"
    ''' turns "Title" into "Title (X)", while an empty or Nothing name leaves the base title
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub SetWindowTitle()
        ' Call the base method to update the window title.
        MyBase.SetWindowTitle()

        'Update window title with network output name
        If Me.Resource IsNot Nothing Then
            Dim sourceName As String = DirectCast(Me.Resource, ShortStackHardwareOutputResource).GetSourceNameToDisplay()

            If Not String.IsNullOrEmpty(sourceName) Then
                Me.Text &= String.Format(" ({0})", sourceName)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
