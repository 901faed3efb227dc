' Builds and maintains the configuration dialog for a BACnet wireless (EnOcean) module: sensor
' information editors, one tab per related input resource, and a signal-strength indicator fed by
' the learn dialog. On load, handlers are attached to the module's ModuleId, ModuleType and
' RepeatTime properties; a type change rebuilds the whole interface and a repeat-time change
' rebuilds only the input tabs. Generated editors are stacked vertically inside their container
' and bound to resources through ObjectQuery paths. Two lists act as shared state between the
' build, rebuild and teardown paths: rocker-switch bit handlers to detach and enumeration helpers
' to dispose.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Common

Namespace UIPlatforms.Bacnet
''' <summary>
''' Dialog whose Resource is always cast to BacnetWirelessModuleResource, so it must only be opened
''' on such a resource.
''' </summary>
Public Class WirelessModuleConfiguration

    ''' <summary>
    ''' Captured from the designer control peModuleId on Load, then reused as the height of every
    ''' generated editor, so generated rows match the designer row.
    ''' </summary>
    Private PropertyEditorHeight As Integer
    ''' <summary>
    ''' Left edge shared by all generated editors and panels, also taken from peModuleId so they
    ''' line up with the designer controls.
    ''' </summary>
    Private PropertyEditorXPosition As Integer
    ''' <summary>
    ''' Inputs whose Options or EEP2X_Options bit 2 has OnRockerSwitchOptionsPropertyValueChanged
    ''' attached; RemoveEventHandlers walks this list to detach them before a rebuild or on close.
    ''' An input can appear twice if both bound properties matched.
    ''' </summary>
    Dim m_OptionsBits2EventHandlers As List(Of BacnetWirelessInputResource) = New List(Of BacnetWirelessInputResource)
    ''' <summary>
    ''' Enumeration helpers created during tab building; kept so they can be disposed whenever the
    ''' editors they drive are thrown away or the form is disposed.
    ''' </summary>
    Private m_EnumHelpers As List(Of BacnetEnumerationEditorHelper) = New List(Of BacnetEnumerationEditorHelper)

    Private Sub WirelessModuleConfiguration_Load(sender As Object, e As System.EventArgs) _
        Handles MyBase.Load

        ' Both values must be read before DisplayInterfaceForModuleType runs, because every
        ' generated editor uses them for size and position.
        Me.PropertyEditorHeight = Me.peModuleId.Height
        Me.PropertyEditorXPosition = Me.peModuleId.Location.X

        ' These three subscriptions are removed again in FormClosed; without that the resource's
        ' properties would keep delegates pointing at the closed form.
        AddHandler CType(CType(Me.Resource, BacnetWirelessModuleResource).ModuleId, ObjectProperty).ValueChanged, AddressOf Me.OnModuleIdChanged
        AddHandler CType(CType(Me.Resource, BacnetWirelessModuleResource).ModuleType, ObjectProperty).ValueChanged, AddressOf Me.OnModuleTypeChanged
        AddHandler CType(CType(Me.Resource, BacnetWirelessModuleResource).RepeatTime, ObjectProperty).ValueChanged, AddressOf Me.OnRepeatTimeChanged

        If Me.Resource.DevicePlatform.SupportsRequirement("Alarms") Then
            'add 54 pixels to the Height
            Me.Height += 54
            ' Moving up by half of the added height keeps the form centred on its old position: 54
            ' added, 27 moved up.
            Me.Top -= 27
        End If

        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        ' Builds the full interface for the current ModuleType; with a type of 0 it only clears
        ' and leaves the tabs hidden.
        Me.DisplayInterfaceForModuleType()

        ' When DebugActive is set, the whole sensor information group, including ID, type and
        ' learn controls, is disabled.
        If Application.DebugActive Then
            'id not shown, cannot be modified
            Me.gbSensorInformation.Enabled = False
        End If
        ' -255 is the "no reading" marker: the bars show the disabled image and both the picture
        ' and the label are hidden until a learn succeeds.
        Me.RefreshSignalBars(-255)
    End Sub

    Private Sub WirelessModuleConfiguration_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) _
        Handles MyBase.FormClosed
        ' Rocker-switch bit handlers are detached first, then the three module property handlers
        ' attached in Load.
        RemoveEventHandlers()
        RemoveHandler CType(CType(Me.Resource, BacnetWirelessModuleResource).ModuleType, ObjectProperty).ValueChanged, AddressOf Me.OnModuleTypeChanged
        RemoveHandler CType(CType(Me.Resource, BacnetWirelessModuleResource).ModuleId, ObjectProperty).ValueChanged, AddressOf Me.OnModuleIdChanged
        RemoveHandler CType(CType(Me.Resource, BacnetWirelessModuleResource).RepeatTime, ObjectProperty).ValueChanged, AddressOf Me.OnRepeatTimeChanged

    End Sub

    ''' <summary>
    ''' Runs the learn dialog against the live device and, on OK, copies its device ID, RSSI and
    ''' equipment profile into the resource and the UI.
    ''' </summary>
    Private Sub btnLearn_Click(sender As System.Object, e As System.EventArgs) _
        Handles btnLearn.Click

        Dim _learnDialog As EnOceanLearnForm
        Dim _learnManager As BacnetWirelessDeviceLearnManager

        ' Clears any earlier reading so a cancelled or failed learn does not leave a stale signal
        ' strength on screen.
        Me.RefreshSignalBars(-255)
        ' Learning needs the physical device; the method stops with an error box before creating
        ' any learn objects when it is offline.
        If Me.Resource.DevicePlatform.DeviceIsOnline = False Then
            MessageBox.Show(My.Resources.UI_Strings.General_DeviceMustBePresent, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If


        _learnManager = New BacnetWirelessDeviceLearnManager(Me.Resource.DevicePlatform.Device)
        _learnDialog = New EnOceanLearnForm(_learnManager)

        ' The Using block disposes the dialog whether or not the learn succeeds.
        Using _learnDialog
            _learnDialog.Application = Me.Application
            _learnDialog.ShowDialog()
            If (_learnDialog.DialogResult = DialogResult.OK) Then
                ' The RSSI from the learn dialog is in dBm; see RefreshSignalBars for the bar
                ' thresholds.
                Me.RefreshSignalBars(_learnDialog.RSSI)
                CType(Me.Resource, BacnetWirelessModuleResource).ModuleId.Value = _learnDialog.DeviceId
                Try
                    ' A profile of 0 or less means the learn gave no usable profile, so the module
                    ' type is left unchanged.
                    If _learnDialog.EquipmentProfile > 0 Then
                        ' Skipping an unchanged type avoids setting ModuleType, which would
                        ' otherwise run OnModuleTypeChanged and rebuild the whole interface.
                        If CType(Me.Resource, BacnetWirelessModuleResource).ModuleType.Value <> _learnDialog.EquipmentProfile Then

                            CType(Me.Resource, BacnetWirelessModuleResource).ModuleType.Value = _learnDialog.EquipmentProfile
                            ' If the type editor has no sensor selected, or one with a different
                            ' profile, the learned profile has no matching entry and an error
                            ' naming it is shown on the editor.
                            If Me.peModuleType.SelectedSensor Is Nothing OrElse Me.peModuleType.SelectedSensor.EquipmentProfileValue <> _learnDialog.EquipmentProfile Then
                                ' Formats the first three bytes that BinaryConverter.GetBytes
                                ' returns for the profile as two-digit hex groups joined by
                                ' dashes.
                                Me.peModuleType.CustomError = String.Format("Profile not supported ({0:X2}-{1:X2}-{2:X2})", BinaryConverter.GetBytes(_learnDialog.EquipmentProfile)(0), BinaryConverter.GetBytes(_learnDialog.EquipmentProfile)(1), BinaryConverter.GetBytes(_learnDialog.EquipmentProfile)(2))
                            End If

                        End If
                    End If
                Catch ex As NoMoreResourceAvailableException
                    ' Running out of resources while changing the type is shown as an editor error
                    ' rather than an error box.
                    Me.peModuleType.CustomError = ex.Message
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Helpers are released before the base disposal runs.
    ''' </summary>
    Protected Overrides Sub OnDisposed(sender As Object, e As EventArgs)
        DisposeEnumerationHelpers()
        MyBase.OnDisposed(sender, e)
    End Sub

    ''' <summary>
    ''' Null entries are skipped, and clearing the list afterwards means a second call, such as a
    ''' rebuild followed by disposal, disposes nothing twice.
    ''' </summary>
    Private Sub DisposeEnumerationHelpers()
        For Each helper As BacnetEnumerationEditorHelper In m_EnumHelpers
            If helper IsNot Nothing Then helper.Dispose()
        Next
        m_EnumHelpers.Clear()
    End Sub

    ''' <summary>
    ''' Any earlier profile error is cleared first, since it applied to the old type.
    ''' </summary>
    Private Sub OnModuleTypeChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        Me.peModuleType.CustomError = String.Empty
        'remove all property editors and create new ones
        RemoveEventHandlers()
        ' A type of 0 rebuilds nothing; the old tabs stay on screen, but their rocker bit handlers
        ' have already been detached.
        If CType(Me.Resource, BacnetWirelessModuleResource).ModuleType.Value > 0 Then Me.DisplayInterfaceForModuleType()

    End Sub

    ''' <summary>
    ''' Validates the new ID and stores it zero-padded to eight characters; a validation exception
    ''' is shown as the editor's error instead of being thrown.
    ''' </summary>
    Private Sub OnModuleIdChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)

        Try
            ' cast to string forces the property editor's value to update 
            'and thus null check the property's ID
            CType(Me.Resource, BacnetWirelessModuleResource).ValidateModuleId(CType(e.NewValue, String))
            ' Padding example: a new value of "1A2B" is stored as "00001A2B"; a value already
            ' eight or more characters long is stored unchanged.
            CType(Me.Resource, BacnetWirelessModuleResource).ModuleId.Value = e.NewValue.PadLeft(8, "0")
            Me.peModuleId.CustomError = String.Empty
        Catch ex As Exception
            Me.peModuleId.CustomError = ex.Message
        End Try

    End Sub

    Private Sub OnRepeatTimeChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ' Repeat time changes only the set of input tabs, so the sensor information group is left
        ' untouched.
        Me.DisplayInputsForRepeatTime()
    End Sub

    ''' <summary>
    ''' Enables or disables the state-text panel of a mono rocker switch input when its bit 2
    ''' changes.
    ''' </summary>
    Private Sub OnRockerSwitchOptionsPropertyValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ' e.Property is the single bit; its owner is the bit-field property, whose owner in turn
        ' is the input resource.
        Dim bit2prop As ExtendedBitFieldProperty = CType(e.Property.Owner, ExtendedBitFieldProperty)

        'make sure that sensor is still the same one that is present in the UI
        Dim inputResource As BacnetWirelessInputResource = CType(bit2prop.Owner, BacnetWirelessInputResource)
        ' Only the selected tab is searched, by the group box name
        ' "<CustomInputName>Configuration" given in DisplaySensorInput; if the changed input is on
        ' another tab, nothing is found and nothing changes.
        Dim configTab As Control = Me.tcInputs.SelectedTab.Controls.Item(String.Format("{0}{1}", inputResource.CustomInputName.Value, "Configuration"))
        If configTab IsNot Nothing Then
            ' Panel name follows CreateStateTextPropertyEditor, which names it "<container
            ' name>_Panel".
            Dim configPanel As Control = configTab.Controls.Item(String.Format("{0}{1}_{2}", inputResource.CustomInputName.Value, "Configuration", "Panel"))
            ' The panel is enabled only while the new value equals RockerToggleMode.Normal.
            If configPanel IsNot Nothing Then configPanel.Enabled = e.NewValue = EnOcean.RockerToggleMode.Normal
        End If
        
    End Sub

    ''' <summary>
    ''' Opens the alarms dialog for the input whose link label was clicked.
    ''' </summary>
    Private Sub OnConfigureAlarmsClicked(sender As Object, e As EventArgs)

        If Me.Resource.DevicePlatform.SupportsRequirement("Alarms") Then

            Dim inputResource As BacnetWirelessInputResource = Nothing

            'get the binded input resource
            Dim candidateControl As Control = CType(sender, Control)
            Do Until candidateControl Is Nothing
                If TypeOf candidateControl Is IObjectBindableControl _
                    AndAlso TypeOf CType(candidateControl, IObjectBindableControl).ObjectToBind Is BacnetWirelessInputResource Then

                    inputResource = CType(CType(candidateControl, IObjectBindableControl).ObjectToBind, BacnetWirelessInputResource)
                    Exit Do

                End If
                candidateControl = candidateControl.Parent
            Loop

            If inputResource IsNot Nothing Then
                Using Dialog As New WirelessInputAlarmsConfiguration
                    Dialog.WirelessInputResource = inputResource
                    Dialog.Application = Me.Application
                    Dialog.ShowDialog()
                End Using
            End If

        End If

    End Sub

#Region "Interface display related methods"

    ''' <summary>
    ''' Full rebuild: clears generated sensor information editors and all tabs, disposes old
    ''' helpers, then, for a type above 0, adds editors for the profile's visible properties and one
    ''' tab per related input.
    ''' </summary>
    Private Sub DisplayInterfaceForModuleType()

        ' Layout is suspended for the whole rebuild, so the many control additions do not each
        ' trigger a layout pass.
        Win.Controls.LayoutLogic.SuspendLayout(Me.bgPanel)

        Me.tcInputs.Visible = False

        Me.ClearInterface()

        ' Must follow ClearInterface: the helpers drive editors that have just been removed.
        DisposeEnumerationHelpers()

        If CType(Me.Resource, BacnetWirelessModuleResource).ModuleType.Value > 0 Then
            'fill sensor information edit controls
            Dim sensorInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(CType(Me.Resource, BacnetWirelessModuleResource).ModuleType.Value))
            If sensorInfo IsNot Nothing Then
                For Each pi As EnOceanDeviceInputPropertyInfo In sensorInfo.DeviceInputProperties
                    'add information property display
                    If pi.IsVisibleToUser Then Me.DisplaySensorInformationProperty(pi)
                Next
            End If
            'display sensor inputs
            Me.gbSensorInformation.ObjectToBind = Me.Resource

            ' Called after the editors are added so the group grows to fit them.
            AdjustGroupBoxHeight(Me.gbSensorInformation, 16)

            For Each relation As ResourceRelationship In Me.Resource.GetRelationsAsSource(GetType(BacnetWirelessInputResource))

                ' Each input is built in its own Try so one failing input is logged and the rest
                ' still get their tabs.
                Try
                    Me.DisplaySensorInput(CType(relation.ToResource, BacnetWirelessInputResource))
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try

            Next
            Me.tcInputs.Visible = True

        End If

        ' Must be reached on every path; the per-input Try blocks ensure an input error does not
        ' skip it.
        Win.Controls.LayoutLogic.ResumeLayout(Me.bgPanel)


    End Sub

    ''' <summary>
    ''' Rebuilds the tabs only. The sensor information group is left as it is; the input editors'
    ''' enumeration helpers are disposed and recreated with the tabs.
    ''' </summary>
    Private Sub DisplayInputsForRepeatTime()

        'remove all property editors and create new ones
        RemoveEventHandlers()
        ' Disposed before the tabs are cleared, since the helpers drive editors on those tabs.
        DisposeEnumerationHelpers()

        Win.Controls.LayoutLogic.SuspendLayout(Me.bgPanel)

        Me.tcInputs.TabPages.Clear()

        For Each relation As ResourceRelationship In Me.Resource.GetRelationsAsSource(GetType(BacnetWirelessInputResource))
            Try
                Me.DisplaySensorInput(CType(relation.ToResource, BacnetWirelessInputResource))
            Catch ex As Exception
                ErrorManager.LogError(ex)
            End Try
        Next

        Win.Controls.LayoutLogic.ResumeLayout(Me.bgPanel)

    End Sub

    ''' <summary>
    ''' Maps the property type to its editor creator; a StateTextEnum gets no input resource, so no
    ''' default-value editor or helper is created. Types not listed add nothing.
    ''' </summary>
    Private Sub DisplaySensorInformationProperty(ByVal prop As EnOceanDeviceInputPropertyInfo)

        Select Case prop.Type
            Case EnOceanDeviceInputPropertyType.Numeric
                Me.CreateNumericPropertyEditor(prop, Me.gbSensorInformation)
            Case EnOceanDeviceInputPropertyType.Text
                Me.CreateTextPropertyEditor(prop, Me.gbSensorInformation)
            Case EnOceanDeviceInputPropertyType.[Enum]
                Me.CreateEnumPropertyEditor(prop, Me.gbSensorInformation)
            Case EnOceanDeviceInputPropertyType.Boolean
                Me.CreateBooleanPropertyEditor(prop, Me.gbSensorInformation)
            Case EnOceanDeviceInputPropertyType.StateTextEnum
                Me.CreateStateTextPropertyEditor(prop, Me.gbSensorInformation, Nothing)
        End Select

    End Sub

    ''' <summary>
    ''' Builds one tab for an input: an optional "Configuration" group with profile-specific
    ''' editors, a "BACnet Properties" group, and an "Alarms" group when the platform supports
    ''' alarms.
    ''' </summary>
    Private Sub DisplaySensorInput(ByVal inputResource As BacnetWirelessInputResource)

        'create the group box
        Dim configGroupBox As New ObjectGroupBox

        ' This name is what OnRockerSwitchOptionsPropertyValueChanged and the state-text panel
        ' lookup below rely on to find the group and its panel.
        configGroupBox.Name = inputResource.CustomInputName.Value & "Configuration"
        configGroupBox.Margin = New System.Windows.Forms.Padding(12, 12, 3, 3)
        configGroupBox.Location = New System.Drawing.Point(5, 12)
        configGroupBox.TabStop = False
        configGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        configGroupBox.Text = "Configuration"

        configGroupBox.InheritObject = False

        ' Counts the configuration controls added; at 0 the configuration group is not added and
        ' the BACnet group moves to the top.
        Dim controlsCount As Integer
        Dim profile As Double = CType(Me.Resource, BacnetWirelessModuleResource).ModuleType.Value

        ' Binary inputs that are not rocker switches get a fixed pair: a true/false text
        ' enumeration with a "Configure..." link, and a default-state editor.
        If inputResource.GetObjectType = BacnetObjectType.Binary AndAlso Not EnOcean.IsRockerSwitch(CInt(profile)) Then

            Dim ipeRelOff As New EnumPropertyEditor
            ipeRelOff.ObjectQuery = "EnumID"
            ipeRelOff.PropertyName = "True text / false text:"
            ipeRelOff.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(316), Me.PropertyEditorHeight)
            ipeRelOff.Sorted = True

            'create the configure link label
            Dim configureLinkLabel As New LinkLabel
            configureLinkLabel.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            configureLinkLabel.LinkColor = System.Drawing.Color.CornflowerBlue
            configureLinkLabel.TabStop = True
            configureLinkLabel.Location = New System.Drawing.Point(Me.ScalingHelper.ScaleX(320), 4)
            configureLinkLabel.Text = "Configure..."

            Dim ipePanel As New System.Windows.Forms.Panel()
            ipePanel.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
            ipePanel.Padding = New System.Windows.Forms.Padding(0)
            ipePanel.Controls.Add(ipeRelOff)
            ipePanel.Controls.Add(configureLinkLabel)
            ipePanel.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
            ipePanel.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, 16)
            configGroupBox.Controls.Add(ipePanel)
            controlsCount += 1

            Dim defaultStateEditor As New EnumPropertyEditor
            defaultStateEditor.Margin = New System.Windows.Forms.Padding(9, 3, 3, 3)
            defaultStateEditor.DesignEditingControlsLeftOffset = 125
            defaultStateEditor.ObjectQuery = "Default"
            defaultStateEditor.PropertyName = "Default state:"
            ' The last control is ipePanel at y 16, so with PropertyEditorHeight 25 the default
            ' editor sits at y 41.
            defaultStateEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, configGroupBox.Controls.Item(configGroupBox.Controls.Count - 1).Bottom)
            defaultStateEditor.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
            configGroupBox.Controls.Add(defaultStateEditor)
            controlsCount += 1

            ' BinaryMode helper drives the text editor, the default editor and the link together;
            ' it is stored for later disposal.
            Dim relOffEnumHelper As New BacnetEnumerationEditorHelper(Me.Application, inputResource, ipeRelOff, defaultStateEditor, configureLinkLabel)
            relOffEnumHelper.BinaryMode = True
            relOffEnumHelper.Run()
            m_EnumHelpers.Add(relOffEnumHelper)

        End If

        For Each inputProp As EnOceanDeviceInputPropertyInfo In inputResource.InputResourceInfo.DeviceProperties
            If inputProp.IsVisibleToUser Then

                Select Case inputProp.Type
                    Case EnOceanDeviceInputPropertyType.Numeric
                        'numeric
                        Me.CreateNumericPropertyEditor(inputProp, configGroupBox)
                    Case EnOceanDeviceInputPropertyType.Text
                        'text
                        Me.CreateTextPropertyEditor(inputProp, configGroupBox)
                    Case EnOceanDeviceInputPropertyType.[Enum]
                        'enum
                        Me.CreateEnumPropertyEditor(inputProp, configGroupBox)
                        ' Only rocker-switch profiles watch bit 2, so mono rocker panels can
                        ' follow the toggle mode.
                        If EnOcean.IsRockerSwitch(CInt(profile)) Then
                            'need to monitor changes in options/bit2 only for sensor
                            'that are mono rocker switches
                            'in that case, enable or disable first/second rocker function
                            'depending on the sensor's chosen mode
                            'for other rocker switches, both functions are always selected

                            'depending on EnOcean profile version, the bit property is either the 
                            'Options property or the EEP2X_Options
                            If String.Equals(inputProp.BoundProperty, "Options/Bits(2)", StringComparison.InvariantCultureIgnoreCase) Then
                                AddHandler inputResource.Options.Bits(2).ValueChanged, AddressOf OnRockerSwitchOptionsPropertyValueChanged
                                m_OptionsBits2EventHandlers.Add(inputResource)
                            End If


                            If String.Equals(inputProp.BoundProperty, "EEP2X_Options/Bits(2)", StringComparison.InvariantCultureIgnoreCase) Then
                                AddHandler inputResource.EEP2X_Options.Bits(2).ValueChanged, AddressOf OnRockerSwitchOptionsPropertyValueChanged
                                m_OptionsBits2EventHandlers.Add(inputResource)
                            End If

                        End If
                    Case EnOceanDeviceInputPropertyType.Boolean
                        'bool
                        Me.CreateBooleanPropertyEditor(inputProp, configGroupBox)
                    Case EnOceanDeviceInputPropertyType.StateTextEnum
                        'state text
                        Me.CreateStateTextPropertyEditor(inputProp, configGroupBox, inputResource)
                        ' Sets the starting enabled state of the panel just added, reading bit 2
                        ' from EEP2X_Options for V2x inputs and from Options otherwise; 1 enables
                        ' the panel.
                        If EnOcean.IsRockerSwitch(CInt(profile)) Then
                            If inputResource.ProfileVersion = BacnetWirelessInputResource.EnOceanProfileVersion.V2x Then
                                configGroupBox.Controls.Item(configGroupBox.Name & "_" & "Panel").Enabled = inputResource.EEP2X_Options.Bits(2).Value = 1
                            Else
                                configGroupBox.Controls.Item(configGroupBox.Name & "_" & "Panel").Enabled = inputResource.Options.Bits(2).Value = 1
                            End If
                        End If
                End Select
                ' Counted for every visible property, even a type not handled by the Select.
                controlsCount += 1
            End If
        Next

        ' Width is 20 less than the tab control; height follows the content already added.
        configGroupBox.Size = New System.Drawing.Size(Me.tcInputs.Width - 20, configGroupBox.PreferredSize.Height)

        'create the group box
        Dim bacnetGroupBox As New ObjectGroupBox

        bacnetGroupBox.Name = inputResource.CustomInputName.Value & "BacnetProps"
        bacnetGroupBox.Margin = New System.Windows.Forms.Padding(12, 12, 3, 3)
        ' Example: with a configuration group whose bottom is at 90, the BACnet group starts at y
        ' 100; with no configuration controls it starts at y 10.
        bacnetGroupBox.Location = New System.Drawing.Point(5, CInt(IIf(controlsCount = 0, 10, configGroupBox.Bounds.Bottom + 10)))
        bacnetGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                                       Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        bacnetGroupBox.Text = "BACnet Properties"

        bacnetGroupBox.InheritObject = False

        ' Top-down flow without wrapping stacks the BACnet editors vertically, so no positions are
        ' computed for them.
        Dim layoutPanel1 As New FlowLayoutPanel
        layoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        layoutPanel1.WrapContents = False
        layoutPanel1.Dock = DockStyle.Fill
        bacnetGroupBox.Controls.Add(layoutPanel1)

        Dim tpeOName As New TextPropertyEditor
        tpeOName.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
        tpeOName.Margin = New System.Windows.Forms.Padding(9, 1, 1, 1)
        tpeOName.PropertyName = "Object name:"
        tpeOName.ObjectQuery = "ObjectName"
        tpeOName.MaxLength = 32
        tpeOName.EditingControlWidth = Me.ScalingHelper.ScaleWidth(260)
        layoutPanel1.Controls.Add(tpeOName)


        ' Object unit is offered only for analog inputs; binary inputs have none.
        If inputResource.GetObjectType = BacnetObjectType.Analog Then

            Dim upeOUnit As New BacnetUnitPropertyEditor
            upeOUnit.Name = inputResource.CustomInputName.Value & "ObjectUnit"
            upeOUnit.Margin = New System.Windows.Forms.Padding(9, 1, 1, 1)
            upeOUnit.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
            upeOUnit.ObjectQuery = "ObjectUnit"
            upeOUnit.PropertyName = "Object unit:"
            upeOUnit.EditingControlWidth = Me.ScalingHelper.ScaleWidth(260)
            layoutPanel1.Controls.Add(upeOUnit)

        End If

        Dim npeCov As New NumericPropertyEditor
        npeCov.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
        npeCov.Margin = New System.Windows.Forms.Padding(9, 1, 1, 1)
        ' Both COV send times are limited to 0 through 65535.
        npeCov.MaximumValue = 65535
        npeCov.MinimumValue = 0
        npeCov.ObjectQuery = "CovMinSendTime"
        npeCov.PropertyName = "COV min send time:"
        npeCov.UnitsChangeable = False
        layoutPanel1.Controls.Add(npeCov)

        Dim npeUpdateInterval As New NumericPropertyEditor
        npeUpdateInterval.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
        npeUpdateInterval.Margin = New System.Windows.Forms.Padding(9, 1, 1, 1)
        npeUpdateInterval.MaximumValue = 65535
        npeUpdateInterval.MinimumValue = 0
        npeUpdateInterval.ObjectQuery = "CovPeriod"
        npeUpdateInterval.PropertyName = "COV max send time:"
        npeUpdateInterval.UnitsChangeable = False
        layoutPanel1.Controls.Add(npeUpdateInterval)

        ' COV increment applies only to analog values; its range display is hidden.
        If inputResource.GetObjectType = BacnetObjectType.Analog Then

            Dim npeIncrement As New NumericPropertyEditor
            npeIncrement.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
            npeIncrement.Margin = New System.Windows.Forms.Padding(9, 1, 1, 1)
            npeIncrement.ObjectQuery = "CovIncrement"
            npeIncrement.PropertyName = "COV increment:"
            npeIncrement.RangeVisible = False
            npeIncrement.UnitsChangeable = False
            layoutPanel1.Controls.Add(npeIncrement)

        End If


        ' Tab title is the input's custom name, the same text used in the group names.
        Dim tpg As New TabPage(inputResource.CustomInputName.Value)
        tpg.UseVisualStyleBackColor = True
        'if repeat time is set to 0, there are so many controls that they can only fit 
        'in a scrollable tab page
        tpg.AutoScroll = True
        tpg.AutoScrollMargin = New Size(0, 8)
        Me.tcInputs.TabPages.Add(tpg)

        'only add config group box if it contains controls
        If controlsCount > 0 Then
            tpg.Controls.Add(configGroupBox)
            CType(configGroupBox, IObjectBindableControl).ObjectToBind = inputResource
        End If

        ' Height is the flow panel's preferred height plus one extra editor height of room.
        bacnetGroupBox.Size = New System.Drawing.Size(Me.tcInputs.Width - 20, layoutPanel1.PreferredSize.Height + Me.PropertyEditorHeight)
        tpg.Controls.Add(bacnetGroupBox)


        'add alarms configuration section if supported
        If Me.Resource.DevicePlatform.SupportsRequirement("Alarms") Then
            Dim alarmGroupBox As New ObjectGroupBox

            'put a size otherwise a weird exception is thrown by the layout logic
            alarmGroupBox.Size = New System.Drawing.Size(Me.tcInputs.Width - 20, 46)
            alarmGroupBox.Name = inputResource.CustomInputName.Value & "AlarmsProps"
            alarmGroupBox.Margin = New System.Windows.Forms.Padding(12, 12, 3, 3)
            alarmGroupBox.Location = New System.Drawing.Point(5, bacnetGroupBox.Bounds.Bottom + 10)
            alarmGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                                           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            alarmGroupBox.Text = "Alarms"
            alarmGroupBox.InheritObject = False

            Dim alarmsLinkLabel As New LinkLabel
            ' OnConfigureAlarmsClicked finds the input by walking up to alarmGroupBox, which is
            ' bound just below.
            AddHandler alarmsLinkLabel.Click, AddressOf Me.OnConfigureAlarmsClicked
            alarmsLinkLabel.Text = String.Format("{0} alarms configuration...", inputResource.CustomInputName.Value)
            alarmsLinkLabel.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Left
            alarmsLinkLabel.AutoSize = True
            alarmsLinkLabel.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            alarmsLinkLabel.LinkColor = System.Drawing.Color.CornflowerBlue
            alarmsLinkLabel.Size = New System.Drawing.Size(59, 12)
            alarmsLinkLabel.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, 19)
            alarmsLinkLabel.TabIndex = 1
            alarmsLinkLabel.TabStop = True
            alarmGroupBox.Controls.Add(alarmsLinkLabel)

            CType(alarmGroupBox, IObjectBindableControl).ObjectToBind = inputResource
            tpg.Controls.Add(alarmGroupBox)


        End If

        'do binding at the end to prevent interference with the Layout logic, which is
        'called whenever an update is received
        CType(bacnetGroupBox, IObjectBindableControl).ObjectToBind = inputResource


    End Sub

    ''' <summary>
    ''' Clears all tabs and every generated editor in the sensor information group, keeping the five
    ''' designer controls by name.
    ''' </summary>
    Private Sub ClearInterface()

        Me.tcInputs.TabPages.Clear()

        'remove sensor properties
        Dim controlsToRemove As New List(Of Control)
        For Each ctrl As Control In Me.gbSensorInformation.Controls
            If ctrl.Name <> "peModuleId" AndAlso ctrl.Name <> "btnLearn" _
                AndAlso ctrl.Name <> "peModuleType" AndAlso ctrl.Name <> "pbSignalBars" _
                AndAlso ctrl.Name <> "lblSignalStrength" Then
                controlsToRemove.Add(ctrl)
            End If
        Next

        For Each ctrl As Control In controlsToRemove
            Me.gbSensorInformation.Controls.Remove(ctrl)
        Next

        ' Shrinks the group back to fit the designer controls that remain.
        AdjustGroupBoxHeight(Me.gbSensorInformation, 16)

    End Sub

    'this is used to attach the next property editor as a child of its container
    Private Function CalculateNextControlHorizontalPos(ByVal container As Control) As Integer

        ' Returns the greatest Bottom among the container's children, or 0 when it has none; e.g.
        ' children ending at 41 and 66 give 66, so the next editor starts right below the lowest
        ' one.
        Dim bottomControlvertPos As Integer = 0

        For Each ctrl As Control In container.Controls
            If ctrl.Bottom > bottomControlvertPos Then
                bottomControlvertPos = ctrl.Bottom
            End If
        Next

        Return bottomControlvertPos

    End Function

    ''' <summary>
    ''' Content height is measured from the children of gbSensorInformation, which is what both
    ''' callers pass as gb, and is floored at minHeight.
    ''' </summary>
    Private Sub AdjustGroupBoxHeight(ByVal gb As Control, ByVal minHeight As Integer)

        Dim gbContentHeight As Integer = 0

        If Me.gbSensorInformation.Controls.Count > 0 Then
            'find first top control and buttom control
            Dim minTop As Integer = Integer.MaxValue
            Dim maxBottom As Integer = 0
            For Each ctrl As Control In Me.gbSensorInformation.Controls
                If ctrl.Top < minTop Then
                    minTop = ctrl.Top
                End If
                If ctrl.Bottom > maxBottom Then
                    maxBottom = ctrl.Bottom
                End If
            Next
            ' Adds minTop twice so the space below the content equals the space above it: top 16
            ' and bottom 100 give 84 + 32 = 116.
            gbContentHeight = maxBottom - minTop + 2 * minTop
        End If

        gb.Height = Math.Max(gbContentHeight, minHeight)

    End Sub

    ''' <summary>
    ''' Detaches from both bit properties for each tracked input, since the list does not record
    ''' which one was attached, then empties the list.
    ''' </summary>
    Private Sub RemoveEventHandlers()

        For Each input As BacnetWirelessInputResource In m_OptionsBits2EventHandlers
            RemoveHandler input.Options.Bits(2).ValueChanged, AddressOf OnRockerSwitchOptionsPropertyValueChanged
            RemoveHandler input.EEP2X_Options.Bits(2).ValueChanged, AddressOf OnRockerSwitchOptionsPropertyValueChanged
        Next
        m_OptionsBits2EventHandlers.Clear()

    End Sub


    ''' <summary>
    ''' In gbSensorInformation, the designer controls are never removed, so Count is never 0 there
    ''' and editors stack below the lowest designer control.
    ''' </summary>
    Private Sub CreateNumericPropertyEditor(ByVal prop As EnOceanDeviceInputPropertyInfo, ByVal parentContainer As Control)

        Dim nprdrPropertyEditor As New NumericPropertyEditor
        nprdrPropertyEditor.Size = New System.Drawing.Size(430, Me.PropertyEditorHeight)
        If parentContainer.Controls.Count = 0 Then
            nprdrPropertyEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, 16)
        Else
            'attaching to previous child prop editor
            nprdrPropertyEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, Me.CalculateNextControlHorizontalPos(parentContainer))
        End If
        nprdrPropertyEditor.PropertyName = prop.Name & ":"
        ' A NameSize of -1 keeps automatic label sizing; any other value fixes the label width.
        If prop.NameSize > -1 Then
            nprdrPropertyEditor.AutoSizePropertyName = False
            nprdrPropertyEditor.DesignEditingControlsLeftOffset = prop.NameSize
        End If
        ' Applies the profile's minimum and maximum, converted to the project's measurement
        ' system, or hides the range.
        Me.SetEditorRange(nprdrPropertyEditor, prop)
        ' Without a unit, the short unit name is shown; with a unit, switching units is disabled.
        If prop.UnitId = Braretix.Network.Data.Units.EngineeringUnits.NoUnits Then
            nprdrPropertyEditor.UnitsDisplayMode = UnitsDisplayMode.ShortName
        Else
            nprdrPropertyEditor.UnitsChangeable = False
        End If

        ' ObjectQuery is the path used to bind the editor to the resource later set as
        ' ObjectToBind on a parent.
        nprdrPropertyEditor.ObjectQuery = prop.BoundProperty

        parentContainer.Controls.Add(nprdrPropertyEditor)

    End Sub

    Private Sub CreateTextPropertyEditor(ByVal prop As EnOceanDeviceInputPropertyInfo, ByVal parentContainer As Control)

        Dim tprPropertyEditor As New TextPropertyEditor
        tprPropertyEditor.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
        If parentContainer.Controls.Count = 0 Then
            tprPropertyEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, 16)
        Else
            'attaching to previous child prop editor
            tprPropertyEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, Me.CalculateNextControlHorizontalPos(parentContainer))
        End If

        tprPropertyEditor.PropertyName = prop.Name & ":"

        If prop.NameSize > -1 Then
            tprPropertyEditor.AutoSizePropertyName = False
            tprPropertyEditor.DesignEditingControlsLeftOffset = prop.NameSize
        End If

        tprPropertyEditor.ObjectQuery = prop.BoundProperty
        parentContainer.Controls.Add(tprPropertyEditor)

    End Sub

    Private Sub CreateEnumPropertyEditor(ByVal prop As EnOceanDeviceInputPropertyInfo, ByVal parentContainer As Control)

        Dim ePropertyEditor As New EnumPropertyEditor
        ePropertyEditor.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
        If parentContainer.Controls.Count = 0 Then
            ePropertyEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, 16)
        Else
            'attaching to previous child prop editor
            ePropertyEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, Me.CalculateNextControlHorizontalPos(parentContainer))
        End If
        ePropertyEditor.PropertyName = prop.Name & ":"
        If prop.NameSize > -1 Then
            ePropertyEditor.AutoSizePropertyName = False
            ePropertyEditor.DesignEditingControlsLeftOffset = prop.NameSize
        End If

        ' Each enumeration entry's key becomes the item value and its text is used for both text
        ' arguments.
        For Each enumItem As KeyValuePair(Of Double, String) In prop.EnumerationValues
            ePropertyEditor.CustomEnumItems.Add(New CustomEnumItem(enumItem.Key, enumItem.Value, enumItem.Value))
        Next

        ePropertyEditor.ObjectQuery = prop.BoundProperty
        parentContainer.Controls.Add(ePropertyEditor)

    End Sub

    Private Sub CreateBooleanPropertyEditor(ByVal prop As EnOceanDeviceInputPropertyInfo, ByVal parentContainer As Control)

        Dim epPropertyEditor As New BooleanPropertyEditor
        epPropertyEditor.EditingStyle = BooleanEditingStyle.ComboBox
        epPropertyEditor.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight)
        If parentContainer.Controls.Count = 0 Then
            epPropertyEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, 16)
        Else
            'attaching to previous child prop editor
            epPropertyEditor.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, Me.CalculateNextControlHorizontalPos(parentContainer))
        End If
        epPropertyEditor.PropertyName = prop.Name & ":"

        If prop.NameSize > -1 Then
            epPropertyEditor.AutoSizePropertyName = False
            epPropertyEditor.DesignEditingControlsLeftOffset = prop.NameSize
        End If

        epPropertyEditor.ObjectQuery = prop.BoundProperty
        parentContainer.Controls.Add(epPropertyEditor)

    End Sub

    ''' <summary>
    ''' Builds a panel with a state-text enumeration and a "Configure..." link and, when an input
    ''' resource is given, a default-value editor driven by a helper; with Nothing, only the first
    ''' two are created.
    ''' </summary>
    Private Sub CreateStateTextPropertyEditor(ByVal prop As EnOceanDeviceInputPropertyInfo, ByVal parentContainer As Control, ByVal inputResource As BacnetWirelessInputResource)

        Dim stextPanel As New ObjectPanel()
        ' "<container>_Panel" is the name DisplaySensorInput and the rocker handler use to find
        ' this panel.
        stextPanel.Name = String.Format("{0}_{1}", parentContainer.Name, "Panel")
        ' Room for two editor rows plus 8 pixels; with PropertyEditorHeight 25 this is 58.
        stextPanel.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(430), Me.PropertyEditorHeight * 2 + 8)
        ' The panel passes its parent's bound object through to its editors.
        stextPanel.InheritObject = True

        Dim stextPropertyEditor As New EnumPropertyEditor
        stextPropertyEditor.Name = String.Format("{0}_{1}_{2}", parentContainer.Name, "Panel", "epeStateText")
        stextPropertyEditor.AutoSizeEditingControl = False
        stextPropertyEditor.ControlContainerAutoAlign = parentContainer
        stextPropertyEditor.EditingControlWidth = Me.ScalingHelper.ScaleWidth(195)
        stextPropertyEditor.Location = New System.Drawing.Point(0, 2)
        stextPropertyEditor.Margin = New System.Windows.Forms.Padding(0)
        stextPropertyEditor.ObjectQuery = prop.BoundProperty
        stextPropertyEditor.PropertyName = prop.Name & ":"
        stextPropertyEditor.Sorted = True
        stextPropertyEditor.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(296), 25)
        stextPropertyEditor.TabIndex = 0
        stextPanel.Controls.Add(stextPropertyEditor)


        ' create the configure link label
        Dim linkLabel1 As New LinkLabel
        linkLabel1.Text = "Configure..."
        linkLabel1.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Left
        linkLabel1.AutoSize = True
        linkLabel1.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        linkLabel1.LinkColor = System.Drawing.Color.CornflowerBlue
        linkLabel1.Name = "lnkConfigure"
        linkLabel1.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(59), 12)
        linkLabel1.Location = New System.Drawing.Point(Me.ScalingHelper.ScaleX(306), 6)
        linkLabel1.TabIndex = 1
        linkLabel1.TabStop = True
        stextPanel.Controls.Add(linkLabel1)

        If inputResource IsNot Nothing Then

            Dim defaultStateTextEditor As New EnumPropertyEditor
            defaultStateTextEditor.Name = "DefaultStateTextValue"
            defaultStateTextEditor.ControlContainerAutoAlign = parentContainer
            ' Placed 6 pixels below the state-text editor inside the panel.
            defaultStateTextEditor.Location = New System.Drawing.Point(0, stextPropertyEditor.Bottom + 6)
            defaultStateTextEditor.Margin = New System.Windows.Forms.Padding(0)
            defaultStateTextEditor.ObjectQuery = "Default"
            defaultStateTextEditor.PropertyName = "Default value:"
            defaultStateTextEditor.Size = New System.Drawing.Size(Me.ScalingHelper.ScaleWidth(296), 25)
            defaultStateTextEditor.TabIndex = 2
            stextPanel.Controls.Add(defaultStateTextEditor)

            ' The helper drives both enumerations and the link; ShowNotConfiguredItem adds a "not
            ' configured" choice. It is stored for disposal.
            Dim defaultStateTextHelper As New BacnetEnumerationEditorHelper(Me.Application, inputResource, stextPropertyEditor, defaultStateTextEditor, linkLabel1)
            defaultStateTextHelper.ShowNotConfiguredItem = True
            defaultStateTextHelper.Run()
            m_EnumHelpers.Add(defaultStateTextHelper)

        End If

        ' Position is computed before the panel is added so it is not counted among its own
        ' container's children.
        If parentContainer.Controls.Count = 0 Then
            stextPanel.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, 16)
        Else
            'attaching to previous child
            stextPanel.Location = New System.Drawing.Point(Me.PropertyEditorXPosition, CalculateNextControlHorizontalPos(parentContainer))
        End If

        parentContainer.Controls.Add(stextPanel)

    End Sub

    ''' <summary>
    ''' A type of 0 only sets an error on the type editor; the returned result is the base
    ''' validation's.
    ''' </summary>
    Public Overrides Function PerformValidation() As Boolean

        If CType(Me.Resource, BacnetWirelessModuleResource).ModuleType.Value = 0 Then
            Me.peModuleType.CustomError = "Select a sensor type"
        End If

        Return MyBase.PerformValidation

    End Function

    ''' <summary>
    ''' Hides the range when either bound is at the Double extreme used for "no limit"; otherwise
    ''' converts both bounds to the project's base unit and revalidates.
    ''' </summary>
    Private Sub SetEditorRange(ByVal editor As NumericPropertyEditor, ByVal propertyInfo As EnOceanDeviceInputPropertyInfo)

        ' Return if no range to enforce
        If (propertyInfo.MinimumValue = Double.MinValue OrElse propertyInfo.MaximumValue = Double.MaxValue) Then
            editor.RangeVisible = False
            Exit Sub
        End If

        ' Set the minimum and maximum values, converting if needed
        Dim fromUnit As Braretix.Network.Data.Units.Unit = Braretix.Network.Data.Units.UnitsManager.GetUnit(System.Enum.Parse(GetType(Braretix.Network.Data.Units.EngineeringUnits), propertyInfo.UnitId))
        Dim toUnit As Braretix.Network.Data.Units.Unit

        Dim projectUnits As Braretix.Network.Data.MeasurementSystem = Me.Resource.ResourceManager.Project.MeasurementSystem

        ' Metric projects convert to the SI base unit of the unit's group; any other system
        ' converts to the US base unit.
        If projectUnits = Braretix.Network.Data.MeasurementSystem.Metric Then
            toUnit = Braretix.Network.Data.Units.UnitsManager.GetUnit(System.Enum.Parse(GetType(Braretix.Network.Data.Units.EngineeringUnits), propertyInfo.UnitId)).Group.BaseSiUnit
        Else
            toUnit = Braretix.Network.Data.Units.UnitsManager.GetUnit(System.Enum.Parse(GetType(Braretix.Network.Data.Units.EngineeringUnits), propertyInfo.UnitId)).Group.BaseUsUnit

        End If

        editor.MinimumValue = Braretix.Network.Data.Units.UnitsManager.ConvertValue(propertyInfo.MinimumValue, fromUnit, toUnit)
        editor.MaximumValue = Braretix.Network.Data.Units.UnitsManager.ConvertValue(propertyInfo.MaximumValue, fromUnit, toUnit)

        ' Revalidates so a current value outside the new range is flagged at once.
        editor.PerformValidation()


    End Sub

    ''' <summary>
    ''' Maps an RSSI in dBm to a bar image and label; -255 means no reading.
    ''' </summary>
    Private Sub RefreshSignalBars(ByVal signalStrength As Integer)

        ' Thresholds are checked from strongest down, so -70 fails -50 and -62, meets -73, and
        ' shows three bars with "-70 dBm"; anything below -98 shows zero bars.
        If signalStrength = -255 Then
            'not connected
            Me.pbSignalBars.Image = Me.SignalBarImageList.Images.Item("Signal0BarDisabled")
        ElseIf signalStrength >= -50 Then
            'full signal
            Me.pbSignalBars.Image = Me.SignalBarImageList.Images.Item("Signal5Bars")
        ElseIf signalStrength >= -62 Then
            Me.pbSignalBars.Image = Me.SignalBarImageList.Images.Item("Signal4Bars")
        ElseIf signalStrength >= -73 Then
            Me.pbSignalBars.Image = Me.SignalBarImageList.Images.Item("Signal3Bars")
        ElseIf signalStrength >= -85 Then
            Me.pbSignalBars.Image = Me.SignalBarImageList.Images.Item("Signal2Bars")
        ElseIf signalStrength >= -98 Then
            Me.pbSignalBars.Image = Me.SignalBarImageList.Images.Item("Signal1Bar")
        Else
            'no to v bad connection
            Me.pbSignalBars.Image = Me.SignalBarImageList.Images.Item("Signal0Bar")
        End If


        If signalStrength = -255 Then
            Me.lblSignalStrength.Text = ""
        Else
            Me.lblSignalStrength.Text = signalStrength & " dBm"
        End If

        If signalStrength = -255 Then
            ' Visible is changed only when it differs, so repeated calls with the same state leave
            ' the controls alone.
            If Me.pbSignalBars.Visible Then Me.pbSignalBars.Visible = False
            If Me.lblSignalStrength.Visible Then Me.lblSignalStrength.Visible = False
        Else
            If Not Me.pbSignalBars.Visible Then Me.pbSignalBars.Visible = True
            If Not Me.lblSignalStrength.Visible Then Me.lblSignalStrength.Visible = True
        End If

    End Sub

#End Region

End Class
End Namespace
