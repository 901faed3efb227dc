' Provides the configuration form for a wireless module resource. It builds the form's editors at
' run time from the EnOcean profile of the selected module type. On load it records the size and
' position of the module ID editor and subscribes to the resource's ModuleId, ModuleType and
' RepeatTime changes. A ModuleType change rebuilds the sensor-information editors and one tab per
' linked wireless input resource; a RepeatTime change rebuilds only the tabs. The Learn button
' runs a learn dialog whose result sets the module ID, the type and the signal display.
' Rocker-switch option subscriptions are tracked in a list, so they can be removed before each
' rebuild and when the form closes.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Network.Win
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls
Imports Braretix.Win.Infragistics
Imports Braretix.Win.Forms

Namespace UIPlatforms.ShortStack
    Public Class WirelessModuleConfiguration
        Inherits ShortStackResourceConfiguration

        ''' <summary>
        ''' Copied from peModuleId in the Load handler and used as the row height for every editor
        ''' created at run time, so editors must not be built before Load has run.
        ''' </summary>
        Private PropertyEditorHeight As Integer
        ''' <summary>
        ''' Left edge shared by every generated editor, taken from peModuleId so the new rows line
        ''' up with the designer-placed ones.
        ''' </summary>
        Private PropertyEditorXPosition As Integer
        ''' <summary>
        ''' Top offset of the first editor inside the LonWorks properties group box; also part of
        ''' that box's height.
        ''' </summary>
        Private Const GroupStartPosition As Integer = 19
        ''' <summary>
        ''' Extra space added to the LonWorks group box height below its two editors.
        ''' </summary>
        Private Const GroupPadding As Integer = 6
        ''' <summary>
        ''' Holds the input resources whose Bits(2) ValueChanged events were hooked for rocker
        ''' switches. A resource is added once for each matching bound property, so it can appear
        ''' twice.
        ''' </summary>
        Private m_OptionsBits2EventHandlers As New List(Of ShortStackWirelessInputResource)

        ''' <summary>
        ''' Run once when the form loads. The dimensions are captured first because
        ''' DisplayInterfaceForModuleType and the editor factories read them.
        ''' </summary>
        Private Sub WirelessModuleConfiguration_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
            PropertyEditorHeight = peModuleId.Height
            PropertyEditorXPosition = peModuleId.Location.X

            ' These model subscriptions are removed again in the FormClosed handler, so the
            ' resource stops calling into the closed form.
            AddHandler CType(Resource, ShortStackWirelessModuleResource).ModuleId.ValueChanged, AddressOf OnModuleIdChanged
            AddHandler CType(Resource, ShortStackWirelessModuleResource).ModuleType.ValueChanged, AddressOf OnModuleTypeChanged
            AddHandler CType(Resource, ShortStackWirelessModuleResource).RepeatTime.ValueChanged, AddressOf OnRepeatTimeChanged

            HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

            ' Builds the editors for whatever module type the resource already holds; a type of 0
            ' or less leaves only the designer controls.
            DisplayInterfaceForModuleType()

            ' When the application is in debug mode, the whole sensor-information group, including
            ' Learn and the module ID, is disabled.
            If Application.DebugActive Then gbSensorInformation.Enabled = False

            'Initialize Signal Bars
            RefreshSignalBars(-255)
        End Sub

        ''' <summary>
        ''' Removes the rocker-switch handlers and then the three model handlers that were added in
        ''' the Load handler.
        ''' </summary>
        Private Sub WirelessModuleConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
            RemoveEventHandlers()
            RemoveHandler CType(Resource, ShortStackWirelessModuleResource).ModuleType.ValueChanged, AddressOf OnModuleTypeChanged
            RemoveHandler CType(Resource, ShortStackWirelessModuleResource).ModuleId.ValueChanged, AddressOf OnModuleIdChanged
            RemoveHandler CType(Resource, ShortStackWirelessModuleResource).RepeatTime.ValueChanged, AddressOf OnRepeatTimeChanged
        End Sub

        ''' <summary>
        ''' Runs the learn dialog against the device platform and copies the learned ID, profile and
        ''' RSSI into the resource and the signal display.
        ''' </summary>
        Private Sub btnLearn_Click(sender As System.Object, e As System.EventArgs) Handles btnLearn.Click
            ' Learning needs a live device, so an offline device stops here with an error box and
            ' nothing changes.
            If Not Resource.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show(My.Resources.UI_Strings.General_DeviceMustBePresent, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' reset signal bars
            RefreshSignalBars(-255)

            ' The learn form is disposed when the Using block ends, after its results have been
            ' read.
            Using form As EnOceanLearnForm = New EnOceanLearnForm(New ShortStackWirelessModuleLearnManager(CType(Resource.DevicePlatform, ShortStackPlatform)))

                'Switch the context to the selected Application
                form.Application = Application

                form.ShowDialog()
                If form.DialogResult = DialogResult.OK Then
                    ' Shown as soon as the dialog returns OK, before the ID and type are applied.
                    RefreshSignalBars(form.RSSI)
                    ' This assignment raises ModuleId.ValueChanged, so OnModuleIdChanged validates
                    ' and pads the learned ID.
                    CType(Resource, ShortStackWirelessModuleResource).ModuleId.Value = form.DeviceId
                    Try
                        'Set the Sensor Type only if the user selected an accepted profile. In Association Telegram,
                        'the profile won't be specified. We handle that case by letting the user select the profile manually.
                        If form.EquipmentProfile > 0 AndAlso CType(Resource, ShortStackWirelessModuleResource).ModuleType.Value <> form.EquipmentProfile Then
                            ' This raises OnModuleTypeChanged, which clears the type error and
                            ' rebuilds the editors before the check below reads the combo.
                            CType(Resource, ShortStackWirelessModuleResource).ModuleType.Value = form.EquipmentProfile

                            'Display an error message if the Sensor Type combo couldn't display the sensor type (meaning
                            'It doesn't support that profile).
                            If peModuleType.SelectedSensor Is Nothing OrElse peModuleType.SelectedSensor.EquipmentProfileValue <> form.EquipmentProfile Then
                                ' The first three bytes are printed as two-digit hex joined by
                                ' hyphens; bytes 0x0A, 0x1B and 0x2C give "0A-1B-2C".
                                Dim profileBytes = BinaryConverter.GetBytes(form.EquipmentProfile)
                                peModuleType.CustomError = $"Profile not supported ({profileBytes(0):X2}-{profileBytes(1):X2}-{profileBytes(2):X2})"
                            End If
                        End If
                    Catch ex As NoMoreResourceAvailableException
                        peModuleType.CustomError = ex.Message
                    End Try
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Clears any earlier profile error and unhooks the rocker handlers, because the tabs they
        ''' belong to are about to be rebuilt.
        ''' </summary>
        Private Sub OnModuleTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            peModuleType.CustomError = String.Empty

            ' Return the resouce to their default channel
            RemoveEventHandlers()

            ' Look if the different resource must be added
            If CType(Resource, ShortStackWirelessModuleResource).ModuleType.Value > 0 Then
                DisplayInterfaceForModuleType()
            End If
        End Sub

        ''' <summary>
        ''' ValidateModuleId throws on an unacceptable ID. Any exception is caught here, and its
        ''' message becomes the editor's error text instead of being raised.
        ''' </summary>
        Private Sub OnModuleIdChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Try
                CType(Resource, ShortStackWirelessModuleResource).ValidateModuleId(e.NewValue)

                'Pad the module ID with zeros for CRC
                CType(Resource, ShortStackWirelessModuleResource).ModuleId.Value = e.NewValue.PadLeft(8, "0")

                peModuleId.CustomError = String.Empty
            Catch ex As Exception
                peModuleId.CustomError = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' A new repeat time can change the inputs linked to the module, so only the input tabs are
        ''' rebuilt.
        ''' </summary>
        Private Sub OnRepeatTimeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            DisplayInputsForRepeatTime()
        End Sub

        ''' <summary>
        ''' Full rebuild: clears the dynamic editors, then adds the profile's sensor properties to
        ''' gbSensorInformation and one tab per linked input. Layout is suspended around the whole
        ''' rebuild.
        ''' </summary>
        Private Sub DisplayInterfaceForModuleType()
            LayoutLogic.SuspendLayout(bgPanel)
            ' The tab control stays hidden during the rebuild and is shown again only when a
            ' module type is set.
            tcInputs.Visible = False
            ClearInterface()

            ' Set the different resource
            If CType(Resource, ShortStackWirelessModuleResource).ModuleType.Value > 0 Then
                ' The module type value is the profile key; Nothing means the profile has no extra
                ' sensor properties, and the inputs are still shown.
                Dim deviceInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(CType(Resource, ShortStackWirelessModuleResource).ModuleType.Value))

                ' Verifies if the device supports sensor information
                If deviceInfo IsNot Nothing Then
                    'For each property of the device information, create a property editor
                    For Each prop As EnOceanDeviceInputPropertyInfo In deviceInfo.DeviceInputProperties
                        If prop.IsVisibleToUser Then
                            DisplaySensorInformationProperty(prop)
                        End If
                    Next
                End If

                ' Bound after the editors are added, so the new editors resolve their ObjectQuery
                ' against the module resource.
                gbSensorInformation.ObjectToBind = Resource
                AdjustGroupBoxHeight(gbSensorInformation, 16)

                ' Each relation from this resource to a wireless input resource gets its own tab.
                ' A failing input is logged and skipped, so the rest are still shown.
                For Each relation In Resource.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
                    Try
                        DisplaySensorInput(CType(relation.ToResource, ShortStackWirelessInputResource))
                    Catch ex As Exception
                        ' We must be able to Continue
                        ErrorManager.LogError(ex)
                    End Try
                Next
                tcInputs.Visible = True
            End If
            LayoutLogic.ResumeLayout(bgPanel)

        End Sub

        ''' <summary>
        ''' Displays the configuration inputs for the selected reapeat time
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DisplayInputsForRepeatTime()
            ' DisplaySensorInput re-adds the rocker handlers, so the old ones are removed first to
            ' avoid double subscriptions.
            RemoveEventHandlers()
            LayoutLogic.SuspendLayout(bgPanel)

            ' Only the tabs are cleared; the sensor-information editors stay. Unlike
            ' DisplayInterfaceForModuleType, exceptions from DisplaySensorInput are not caught
            ' here.
            tcInputs.TabPages.Clear()

            'Look if the different resource must be added
            For Each relation In Resource.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
                DisplaySensorInput(CType(relation.ToResource, ShortStackWirelessInputResource))
            Next

            LayoutLogic.ResumeLayout(bgPanel)
        End Sub

        ''' <summary>
        ''' Maps a profile property type to its editor factory, placing the editor in
        ''' gbSensorInformation; other types add nothing.
        ''' </summary>
        Private Sub DisplaySensorInformationProperty(prop As EnOceanDeviceInputPropertyInfo)
            Select Case prop.Type
                Case EnOceanDeviceInputPropertyType.Numeric
                    CreateNumericPropertyEditor(prop, gbSensorInformation)
                Case EnOceanDeviceInputPropertyType.Text
                    CreateTextPropertyEditor(prop, gbSensorInformation)
                Case EnOceanDeviceInputPropertyType.[Enum]
                    CreateEnumPropertyEditor(prop, gbSensorInformation)
                Case EnOceanDeviceInputPropertyType.[Boolean]
                    CreateBooleanPropertyEditor(prop, gbSensorInformation)
            End Select
        End Sub

        ''' <summary>
        ''' Builds one tab for an input: a "Configuration" box with the input name and the profile's
        ''' visible properties, and a LonWorks box with minimum and maximum send times. Both boxes
        ''' are bound to the input resource.
        ''' </summary>
        Private Sub DisplaySensorInput(inputResource As ShortStackWirelessInputResource)
            Dim gb As ObjectGroupBox = New ObjectGroupBox
            ' OnRockerSwitchOptionsPropertyValueChanged finds this box again by this exact name,
            ' the custom input name followed by "Configuration".
            gb.Name = inputResource.CustomInputName.Value + "Configuration"
            gb.Margin = New Padding(12, 12, 3, 3)
            gb.Location = New System.Drawing.Point(5, 12)
            gb.TabStop = False
            gb.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            gb.Text = "Configuration"
            gb.InheritObject = False
            ' Counts the editors placed in gb. The name editor makes it at least 1, so gb is
            ' always added and the LonWorks box is placed below it.
            Dim position As Integer

            Dim namePeditor As TextPropertyEditor = New TextPropertyEditor
            namePeditor.Size = New Size(ScalingHelper.ScaleWidth(430), PropertyEditorHeight)
            namePeditor.Margin = New Padding(namePeditor.Left, namePeditor.Top, namePeditor.Right, 3)
            namePeditor.PropertyName = "Input name:"
            namePeditor.ObjectQuery = "InputName"
            ' Limits the input name to 32 characters.
            namePeditor.MaxLength = 32
            namePeditor.EditingControlWidth = ScalingHelper.ScaleWidth(215)
            ' Fixed at y=16, the same top that the editor factories use for an empty container;
            ' each later editor goes below the lowest existing control.
            namePeditor.Location = New Point(PropertyEditorXPosition, 16)
            gb.Controls.Add(namePeditor)
            position += 1

            'Look if the different input must be added
            Dim deviceInfo As EnOceanDeviceInputInfo = inputResource.InputResourceInfo

            ' Only properties visible to the user get editors; hidden ones neither add a control
            ' nor count in position.
            For Each prop As EnOceanDeviceInputPropertyInfo In deviceInfo.DeviceProperties
                If prop.IsVisibleToUser Then
                    Select Case prop.Type
                        Case EnOceanDeviceInputPropertyType.Numeric
                            CreateNumericPropertyEditor(prop, gb)

                        Case EnOceanDeviceInputPropertyType.Text
                            CreateTextPropertyEditor(prop, gb)

                        Case EnOceanDeviceInputPropertyType.[Enum]
                            CreateEnumPropertyEditor(prop, gb)

                            ' For rocker switch modules, the Bits(2) option editors are watched so
                            ' that OnRockerSwitchOptionsPropertyValueChanged can enable or disable
                            ' the input's panel.
                            If EnOcean.IsRockerSwitch(CInt(CType(Resource, ShortStackWirelessModuleResource).ModuleType.Value)) Then
                                If String.Equals(prop.BoundProperty, "Options/Bits(2)", StringComparison.InvariantCultureIgnoreCase) Then
                                    AddHandler inputResource.Options.Bits(2).ValueChanged, AddressOf OnRockerSwitchOptionsPropertyValueChanged
                                    m_OptionsBits2EventHandlers.Add(inputResource)
                                End If

                                If String.Equals(prop.BoundProperty, "EEP2X_Options/Bits(2)", StringComparison.InvariantCultureIgnoreCase) Then
                                    AddHandler inputResource.EEP2X_Options.Bits(2).ValueChanged, AddressOf OnRockerSwitchOptionsPropertyValueChanged
                                    m_OptionsBits2EventHandlers.Add(inputResource)
                                End If
                            End If

                        Case EnOceanDeviceInputPropertyType.[Boolean]
                            CreateBooleanPropertyEditor(prop, gb)

                        Case Else
                            ' An unknown property type adds no editor and skips the position
                            ' count.
                            Continue For
                    End Select

                    position += 1
                End If
            Next

            ' Height is one row more than the number of controls; with a 24-pixel row, the name
            ' editor plus three properties gives 5 × 24 = 120.
            gb.Size = New System.Drawing.Size(ScalingHelper.ScaleWidth(456), ((gb.Controls.Count + 1) * PropertyEditorHeight))

            'Add the Short Stack properties to the tab
            Dim objectGroupBox As ObjectGroupBox = New ObjectGroupBox
            objectGroupBox.Name = inputResource.CustomInputName.Value + "ShortStackProps"
            objectGroupBox.Margin = New Padding(12, 12, 3, 3)
            ' Two editor rows plus the top offset and padding; with a 24-pixel row, 48 + 19 + 6 =
            ' 73.
            objectGroupBox.Size = New Size(ScalingHelper.ScaleWidth(456), ((2 * PropertyEditorHeight) + GroupStartPosition + GroupPadding))
            ' IIf evaluates both branches. Since position is at least 1, the box sits 10 pixels
            ' below gb; gb at y=12 with height 120 gives y=142.
            objectGroupBox.Location = New System.Drawing.Point(5, CInt(IIf(position = 0, 10, (gb.Bounds.Bottom + 10))))
            objectGroupBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            ' The caption names the input's common output variable.
            objectGroupBox.Text = "LonWorks Properties - Program - " + inputResource.CommonOutputVariableName + " (Status)"
            objectGroupBox.InheritObject = False

            Dim covMinSendTimePropertyEditor = New NumericPropertyEditor
            covMinSendTimePropertyEditor.Location = New Point(PropertyEditorXPosition, GroupStartPosition)
            covMinSendTimePropertyEditor.Size = New Size(ScalingHelper.ScaleWidth(430), PropertyEditorHeight)
            ' Both send-time editors accept values from 0 to 6553.5, with fixed units.
            covMinSendTimePropertyEditor.MaximumValue = 6553.5
            covMinSendTimePropertyEditor.MinimumValue = 0
            covMinSendTimePropertyEditor.ObjectQuery = "CovMinSendTime"
            covMinSendTimePropertyEditor.PropertyName = "Min send time:"
            covMinSendTimePropertyEditor.UnitsChangeable = False
            objectGroupBox.Controls.Add(covMinSendTimePropertyEditor)

            Dim covPeriodPropertyEditor = New NumericPropertyEditor
            ' Second row, one editor height below the first.
            covPeriodPropertyEditor.Location = New Point(PropertyEditorXPosition, GroupStartPosition + PropertyEditorHeight)
            covPeriodPropertyEditor.Size = New Size(ScalingHelper.ScaleWidth(430), PropertyEditorHeight)
            covPeriodPropertyEditor.MaximumValue = 6553.5
            covPeriodPropertyEditor.MinimumValue = 0
            covPeriodPropertyEditor.ObjectQuery = "CovPeriod"
            covPeriodPropertyEditor.PropertyName = "Max send time:"
            covPeriodPropertyEditor.UnitsChangeable = False
            objectGroupBox.Controls.Add(covPeriodPropertyEditor)

            ' The tab title is the input's custom name.
            Dim inputTab As TabPage = New TabPage(inputResource.CustomInputName.Value)
            inputTab.UseVisualStyleBackColor = True
            inputTab.AutoScroll = True
            inputTab.AutoScrollMargin = New System.Drawing.Size(0, 15)
            tcInputs.TabPages.Add(inputTab)

            If position > 0 Then
                inputTab.Controls.Add(gb)
                ' Binding is set after the box is placed in the tab; gb's editors then read and
                ' write the input resource.
                gb.ObjectToBind = inputResource
            End If
            inputTab.Controls.Add(objectGroupBox)
            objectGroupBox.ObjectToBind = inputResource
        End Sub

        ''' <summary>
        ''' Removes every dynamic editor from gbSensorInformation while keeping the five designer
        ''' controls, matched by name. Controls are collected first, so the collection is not
        ''' changed while it is being enumerated.
        ''' </summary>
        Private Sub ClearInterface()
            tcInputs.TabPages.Clear()
            Dim controlToRemove As List(Of Control) = New List(Of Control)

            For Each c As Control In gbSensorInformation.Controls
                If c.Name <> "peModuleId" AndAlso c.Name <> "btnLearn" AndAlso c.Name <> "peModuleType" AndAlso c.Name <> "pbSignalBars" AndAlso c.Name <> "lblSignalStrength" Then
                    controlToRemove.Add(c)
                End If
            Next

            For Each control In controlToRemove
                gbSensorInformation.Controls.Remove(control)
            Next

            ' Shrinks the group box to the remaining controls, with a minimum of 16.
            AdjustGroupBoxHeight(gbSensorInformation, 16)
        End Sub

        ''' <summary>
        ''' Returns the largest Bottom among the container's controls, or 0 when it has none; the
        ''' editor factories use it as the Y of the next editor.
        ''' </summary>
        Private Function CalculateNextControlHorizontalPos(container As Control) As Integer
            Dim result As Integer = 0
            For Each c As Control In container.Controls
                If c.Bottom > result Then
                    result = c.Bottom
                End If
            Next
            Return result
        End Function


        ''' <summary>
        ''' Always measures gbSensorInformation's controls, whatever control is passed, and sets the
        ''' height on gb. The height is bottom + top, so top 16 and bottom 100 give 116; an empty
        ''' box gets minHeight.
        ''' </summary>
        Private Sub AdjustGroupBoxHeight(gb As Control, minHeight As Integer)
            Dim calcHeight As Integer = 0
            If gbSensorInformation.Controls.Count > 0 Then
                Dim top As Integer = Integer.MaxValue
                Dim bottom As Integer = 0
                For Each c As Control In gbSensorInformation.Controls
                    If c.Top < top Then
                        top = c.Top
                    End If
                    If c.Bottom > bottom Then
                        bottom = c.Bottom
                    End If
                Next
                calcHeight = bottom - top + top * 2
            End If
            'Note: We use multiplication instead of simple addition because when the height move of delta, 
            'the autoscroll needs to be recalculated (and moved gave better results as adding delta).
            gb.Height = Math.Max(calcHeight, minHeight)
        End Sub

        ''' <summary>
        ''' For every tracked resource, the handler is removed from both option bit properties,
        ''' whichever one it was added to.
        ''' </summary>
        Private Sub RemoveEventHandlers()
            For Each inputResource As ShortStackWirelessInputResource In m_OptionsBits2EventHandlers
                RemoveHandler inputResource.Options.Bits(2).ValueChanged, AddressOf OnRockerSwitchOptionsPropertyValueChanged
                RemoveHandler inputResource.EEP2X_Options.Bits(2).ValueChanged, AddressOf OnRockerSwitchOptionsPropertyValueChanged
            Next

            'Note: Now that events are unsubscribed, we can simply Clear the list.
            m_OptionsBits2EventHandlers.Clear()
        End Sub

#Region "Property editors Creation Methods"
        ''' <summary>
        ''' Each factory follows the same pattern: scaled width of 430, the captured row height,
        ''' y=16 in an empty container or else below its lowest control, and a label with a trailing
        ''' colon. A NameSize of -1 or less keeps the label auto-sized; otherwise NameSize is used
        ''' as the left offset of the editing control.
        ''' </summary>
        Private Sub CreateNumericPropertyEditor(prop As EnOceanDeviceInputPropertyInfo, parentContainer As Control)
            Dim numericPropertyEditor As NumericPropertyEditor = New NumericPropertyEditor
            numericPropertyEditor.Size = New Size(ScalingHelper.ScaleWidth(430), PropertyEditorHeight)

            If parentContainer.Controls.Count = 0 Then
                numericPropertyEditor.Location = New Point(PropertyEditorXPosition, 16)
            Else
                numericPropertyEditor.Location = New Point(PropertyEditorXPosition, CalculateNextControlHorizontalPos(parentContainer))
            End If

            numericPropertyEditor.PropertyName = prop.Name & ":"

            'Check if the Configuration Object overrides the Property Name size
            If prop.NameSize > -1 Then
                numericPropertyEditor.AutoSizePropertyName = False

                'Set the Name Size
                numericPropertyEditor.DesignEditingControlsLeftOffset = prop.NameSize
            End If
            ' Sets the minimum and maximum, converted to the project's unit system, or hides the
            ' range.
            SetEditorRange(numericPropertyEditor, prop)

            ' With no engineering unit, the short unit name is displayed; otherwise the units are
            ' locked to the profile's unit.
            If prop.UnitId = CInt(EngineeringUnits.NoUnits) Then
                numericPropertyEditor.UnitsDisplayMode = UnitsDisplayMode.ShortName
            Else
                numericPropertyEditor.UnitsChangeable = False
            End If

            ' The bound property path comes from the profile and is resolved against the group's
            ' bound object.
            numericPropertyEditor.ObjectQuery = prop.BoundProperty
            parentContainer.Controls.Add(numericPropertyEditor)
        End Sub

        Private Sub CreateTextPropertyEditor(prop As EnOceanDeviceInputPropertyInfo, parentContainer As Control)
            Dim textPropertyEditor As TextPropertyEditor = New TextPropertyEditor
            textPropertyEditor.Size = New Size(ScalingHelper.ScaleWidth(430), PropertyEditorHeight)

            If parentContainer.Controls.Count = 0 Then
                textPropertyEditor.Location = New Point(PropertyEditorXPosition, 16)
            Else
                textPropertyEditor.Location = New Point(PropertyEditorXPosition, CalculateNextControlHorizontalPos(parentContainer))
            End If

            textPropertyEditor.PropertyName = prop.Name & ":"

            'Check if the Configuration Object overrides the Property Name size
            If prop.NameSize > -1 Then
                textPropertyEditor.AutoSizePropertyName = False

                'Set the Name Size
                textPropertyEditor.DesignEditingControlsLeftOffset = prop.NameSize
            End If
            textPropertyEditor.ObjectQuery = prop.BoundProperty
            parentContainer.Controls.Add(textPropertyEditor)
        End Sub

        Private Sub CreateEnumPropertyEditor(prop As EnOceanDeviceInputPropertyInfo, parentContainer As Control)
            Dim enumPropertyeditor As EnumPropertyEditor = New EnumPropertyEditor
            enumPropertyeditor.Size = New Size(ScalingHelper.ScaleWidth(430), PropertyEditorHeight)

            If parentContainer.Controls.Count = 0 Then
                enumPropertyeditor.Location = New Point(PropertyEditorXPosition, 16)
            Else
                enumPropertyeditor.Location = New Point(PropertyEditorXPosition, CalculateNextControlHorizontalPos(parentContainer))
            End If

            enumPropertyeditor.PropertyName = prop.Name & ":"

            'Check if the Configuration Object overrides the Property Name size
            If prop.NameSize > -1 Then
                enumPropertyeditor.AutoSizePropertyName = False

                'Set the Name Size
                enumPropertyeditor.DesignEditingControlsLeftOffset = prop.NameSize
            End If
            'Fill the CustomEnumItem collection with the enumeration values of the property
            For Each enumItem As KeyValuePair(Of Double, String) In prop.EnumerationValues
                enumPropertyeditor.CustomEnumItems.Add(New CustomEnumItem(enumItem.Key, enumItem.Value, enumItem.Value))
            Next

            enumPropertyeditor.ObjectQuery = prop.BoundProperty
            parentContainer.Controls.Add(enumPropertyeditor)
        End Sub

        Private Sub CreateBooleanPropertyEditor(prop As EnOceanDeviceInputPropertyInfo, parentContainer As Control)
            Dim booleanPropertyEditor As BooleanPropertyEditor = New BooleanPropertyEditor
            ' Shown as a combo box rather than a check box.
            booleanPropertyEditor.EditingStyle = BooleanEditingStyle.ComboBox
            booleanPropertyEditor.Size = New Size(ScalingHelper.ScaleWidth(430), PropertyEditorHeight)
            If parentContainer.Controls.Count = 0 Then
                booleanPropertyEditor.Location = New Point(PropertyEditorXPosition, 16)
            Else
                booleanPropertyEditor.Location = New Point(PropertyEditorXPosition, CalculateNextControlHorizontalPos(parentContainer))
            End If

            booleanPropertyEditor.PropertyName = prop.Name & ":"

            'Check if the Configuration Object overrides the Property Name size
            If prop.NameSize > -1 Then
                booleanPropertyEditor.AutoSizePropertyName = False

                'Set the Name Size
                booleanPropertyEditor.DesignEditingControlsLeftOffset = prop.NameSize
            End If

            booleanPropertyEditor.ObjectQuery = prop.BoundProperty
            parentContainer.Controls.Add(booleanPropertyEditor)
        End Sub

#End Region

        ''' <summary>
        ''' A type of 0 only sets an error message on the type editor; the returned result comes
        ''' from MyBase.PerformValidation alone.
        ''' </summary>
        Public Overrides Function PerformValidation() As Boolean
            Dim isValid As Boolean = True

            'Validate the Module Type
            If CType(Resource, ShortStackWirelessModuleResource).ModuleType.Value = 0 Then
                peModuleType.CustomError = "Select a sensor type"
            End If

            isValid = MyBase.PerformValidation()

            Return isValid
        End Function

        ''' <summary>
        ''' If either bound still holds the Double extreme, no range is shown. Otherwise both bounds
        ''' are converted from the profile's unit to the base SI or US unit of the same unit group,
        ''' depending on the project's measurement system.
        ''' </summary>
        Private Sub SetEditorRange(editor As Braretix.Network.Win.NumericPropertyEditor, propertyInfo As EnOceanDeviceInputPropertyInfo)
            'If the property does not have a min/max set, hide the range info.
            If propertyInfo.MinimumValue = Double.MinValue OrElse propertyInfo.MaximumValue = Double.MaxValue Then
                editor.RangeVisible = False
            Else
                ' UnitId is parsed as a numeric string into EngineeringUnits before the unit is
                ' looked up.
                Dim baseUnit As Unit = UnitsManager.GetUnit(System.Enum.Parse(GetType(EngineeringUnits), propertyInfo.UnitId))
                Dim unit As Unit
                If CType(Resource, Braretix.Gpl.Model.Configuration.ResourceUsageInfo).ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                    unit = UnitsManager.GetUnit(System.Enum.Parse(GetType(EngineeringUnits), propertyInfo.UnitId)).Group.BaseSiUnit
                Else
                    unit = UnitsManager.GetUnit(System.Enum.Parse(GetType(EngineeringUnits), propertyInfo.UnitId)).Group.BaseUsUnit
                End If

                editor.MinimumValue = UnitsManager.ConvertValue(propertyInfo.MinimumValue, baseUnit, unit)
                editor.MaximumValue = UnitsManager.ConvertValue(propertyInfo.MaximumValue, baseUnit, unit)

                ' Validates again so the current value is checked against the new range.
                editor.PerformValidation()
            End If
        End Sub

        ''' <summary>
        ''' Enables an input's panel only while its Bits(2) option equals RockerToggleMode.Normal.
        ''' Only the selected tab is searched, first for the box named after the input plus
        ''' "Configuration", then for the child named with "_Panel" appended. If either is missing,
        ''' nothing happens.
        ''' </summary>
        Private Sub OnRockerSwitchOptionsPropertyValueChanged(sender As System.Object, e As PropertyValueChangedEventArgs)
            Dim optionsProperty As ExtendedBitFieldProperty = CType(e.Property.Owner, ExtendedBitFieldProperty)
            Dim moduleControl As Control = tcInputs.SelectedTab.Controls.Item(String.Format("{0}{1}", CType(optionsProperty.Owner, ShortStackWirelessInputResource).CustomInputName.Value, "Configuration"))
            If moduleControl IsNot Nothing Then
                Dim panel As Control = moduleControl.Controls.Item(String.Format("{0}{1}_{2}", CType(optionsProperty.Owner, ShortStackWirelessInputResource).CustomInputName.Value, "Configuration", "Panel"))
                If panel IsNot Nothing Then
                    panel.Enabled = (e.NewValue = EnOcean.RockerToggleMode.Normal)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Changes the signal bars based on input RSSI.
        ''' </summary>
        ''' <param name="signalStrength">Current RSSI value. -255 indicates no RSSI and will display no signal.</param>
        ''' <remarks></remarks>
        Private Sub RefreshSignalBars(signalStrength As Integer)
            'Select the correct image
            If signalStrength = -255 Then
                pbSignalBars.Image = SignalBarImageList.Images("Signal0BarDisabled")
            ElseIf signalStrength >= -50 Then
                pbSignalBars.Image = SignalBarImageList.Images("Signal5Bars")
            ElseIf signalStrength >= -62 Then
                pbSignalBars.Image = SignalBarImageList.Images("Signal4Bars")
            ElseIf signalStrength >= -73 Then
                pbSignalBars.Image = SignalBarImageList.Images("Signal3Bars")
            ElseIf signalStrength >= -85 Then
                pbSignalBars.Image = SignalBarImageList.Images("Signal2Bars")
            ElseIf signalStrength >= -98 Then
                pbSignalBars.Image = SignalBarImageList.Images("Signal1Bar")
            Else
                pbSignalBars.Image = SignalBarImageList.Images("Signal0Bar")
            End If

            'Update signal strength value, and hide the control if there's no RSSI.
            If signalStrength = -255 Then
                lblSignalStrength.Text = ""
            Else
                lblSignalStrength.Text = signalStrength & " dBm"
            End If

            'Show and hide the correct controls
            If signalStrength = -255 Then
                If pbSignalBars.Visible Then pbSignalBars.Visible = False
                If lblSignalStrength.Visible Then lblSignalStrength.Visible = False
            Else
                If Not pbSignalBars.Visible Then pbSignalBars.Visible = True
                If Not lblSignalStrength.Visible Then lblSignalStrength.Visible = True
            End If
        End Sub
    End Class
End Namespace
