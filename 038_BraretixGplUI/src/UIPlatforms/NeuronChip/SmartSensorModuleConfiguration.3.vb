' Adapts the smart sensor module configuration screen to the selected module type and writes the
' edited settings back into the resource's configuration field trees. InitializeScreen runs
' whenever the module type editor changes. It shows or hides the fan speed and HVAC mode buttons
' and enables or disables home page flag 3, refills the welcome message boxes, then sets the
' ranges and units of the setpoint and offset editors for the project's measurement system.
' SaveValues writes the input configuration, the welcome message and the home page flags, then
' saves m_Resource. The form's controls and the m_Resource configuration properties are the state
' every method shares.
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Win.Lon
Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace UIPlatforms.NeuronChip

    ''' <summary>
    ''' SmartSensor module configuration screen. Switch the menu selection (show/hide etc).
    ''' </summary>
    Public Partial Class SmartSensorModuleConfiguration
        Inherits Network.Win.ObjectForm

#Region "Fields"

#End Region

#Region "Functions/Subs"

        ''' <summary>
        ''' Initialize Screen
        ''' </summary>
        Private Sub InitializeScreen()
            ' Each module type sets both button visibilities. Flag 3 is forced unchecked and
            ' disabled for the 100, FC and 200 types; for FCCF and VAV it is only enabled and
            ' keeps its checked state. A type not listed leaves the controls as they were.
            Select Case CType(m_Resource.ModuleType, ConfigurationProperty).Value
                Case SmartSensorModuleType.EcSmartSensor100
                    btnFanSpeed.Visible = False
                    btnHvacMode.Visible = False

                    bfeHomePageFlag3.Checked = False
                    bfeHomePageFlag3.Enabled = False

                Case SmartSensorModuleType.EcSmartSensorFC
                    btnFanSpeed.Visible = True
                    btnHvacMode.Visible = True
                    bfeHomePageFlag3.Checked = False
                    bfeHomePageFlag3.Enabled = False

                Case SmartSensorModuleType.EcSmartSensorFCCF
                    btnFanSpeed.Visible = True
                    btnHvacMode.Visible = False
                    bfeHomePageFlag3.Enabled = True

                Case SmartSensorModuleType.EcSmartSensorVAV
                    btnFanSpeed.Visible = True
                    btnHvacMode.Visible = False
                    bfeHomePageFlag3.Enabled = True

                Case SmartSensorModuleType.EcSmartSensor200
                    btnFanSpeed.Visible = False
                    btnHvacMode.Visible = False
                    bfeHomePageFlag3.Checked = False
                    bfeHomePageFlag3.Enabled = False

            End Select

            ' Runs on every module type change as well, so the welcome boxes are refilled from the
            ' stored message and the editor ranges are applied again each time.
            LoadWelcomeMessage()

            SetSetpointRangeAndUnit()
            SetOffsetRangeAndUnit()
        End Sub

        ''' <summary>
        ''' Picks one of four range sets from the measurement system and the boolean in node 8 of
        ''' the setpoint ComInputConfig. When that boolean is true, the limits are symmetric around
        ''' zero. When it is false, the limits are absolute. The US absolute set, with scaling 1.8
        ''' and offset 32, bounds 50 to 95 °F. That is the metric 10 to 35 °C range under
        ''' value*1.8+32, since 10*1.8+32=50 and 35*1.8+32=95. The relative US set is ±18 °F, which
        ''' is ±10 °C times 1.8 with no offset.
        ''' </summary>
        Private Sub SetSetpointRangeAndUnit()

            If m_UIPlatform.Application.ProjectManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then

                ' Node 8 must exist in the setpoint field tree; its value is read through CBool.
                If CBool(CType(m_Resource.GetSmartSensorOutputResource(SmartSensorOutputType.Setpoint).ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(8).Value) Then
                    ' For the relative case the minimum editor spans from the negative limit to
                    ' zero and the maximum editor from zero to the positive limit.
                    SetRangesForEditor(veComInputConfigMinRange1, 1.8, 0, "0.#", CDbl(-18), CDbl(0), "°F")
                    SetRangesForEditor(veComInputConfigMaxRange1, 1.8, 0, "0.#", CDbl(0), CDbl(18), "°F")

                Else
                    SetRangesForEditor(veComInputConfigMinRange1, 1.8, 32, "0.#", CDbl(50), CDbl(95), "°F")
                    SetRangesForEditor(veComInputConfigMaxRange1, 1.8, 32, "0.#", CDbl(50), CDbl(95), "°F")

                End If


            Else

                If CBool(CType(m_Resource.GetSmartSensorOutputResource(SmartSensorOutputType.Setpoint).ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(8).Value) Then
                    SetRangesForEditor(veComInputConfigMinRange1, CDbl(1), CDbl(0), "0.#", CDbl(-10), CDbl(0), "°C")
                    SetRangesForEditor(veComInputConfigMaxRange1, CDbl(1), CDbl(0), "0.#", CDbl(0), CDbl(10), "°C")

                Else
                    SetRangesForEditor(veComInputConfigMinRange1, CDbl(1), CDbl(0), "0.#", CDbl(10), CDbl(35), "°C")
                    SetRangesForEditor(veComInputConfigMaxRange1, CDbl(1), CDbl(0), "0.#", CDbl(10), CDbl(35), "°C")

                End If
            End If

            ' Both editors re-read their values after their scaling, offset and limits have been
            ' replaced above.
            veComInputConfigMinRange1.ReloadValue()
            veComInputConfigMaxRange1.ReloadValue()


        End Sub

        ''' <summary>
        ''' The offset is a temperature difference, so the US case scales by 1.8 with no 32 offset.
        ''' Each limit is the metric limit times 1.8: -12.8*1.8=-23.04 and 12.7*1.8=22.86.
        ''' </summary>
        Private Sub SetOffsetRangeAndUnit()

            If m_UIPlatform.Application.ProjectManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
                SetRangesForEditor(veComInputConfigOffset0, CDbl(1.8), CDbl(0), "0.#", CDbl(-23.04), CDbl(22.86), "°F")

            Else
                SetRangesForEditor(veComInputConfigOffset0, CDbl(1), CDbl(0), "0.#", CDbl(-12.8), CDbl(12.7), "°C")

            End If

        End Sub

        ''' <summary>
        ''' Copies the six display settings onto a value editor as given; nothing here checks that
        ''' minValue is not above maxValue.
        ''' </summary>
        Private Sub SetRangesForEditor(ByVal editor As Network.Win.Lon.ValueEditor, ByVal scaling As Double, ByVal offset As Double, ByVal format As String, ByVal minValue As Double, ByVal maxValue As Double, ByVal customUnits As String)
            editor.CustomUnits = customUnits
            editor.NumericOffset = offset
            editor.NumericFormat = format
            editor.MinimumValue = minValue
            editor.MaximumValue = maxValue
            editor.NumericScaling = scaling

        End Sub

        ''' <summary>
        ''' The two Save helpers each save their own entity, WelcomeMessage and HomePageFlag. The
        ''' resource as a whole is saved last, after all field values have been written.
        ''' </summary>
        Private Sub SaveValues()
            SaveComInputConfig()
            SaveWelcomeMessage()
            SaveModuleType()


            m_Resource.Save()
        End Sub

        ''' <summary>
        ''' Makes sure node 1 of the HVAC mode output's ComInputConfig offers enum member 6 named
        ''' HVAC_MODE. SaveComInputConfig calls this first because it writes 6 into that node for FC
        ''' modules. It returns quietly if the output is missing or node 1 is not an EnumTreeNode.
        ''' The ContainsKey check keeps repeated saves from adding the member twice.
        ''' </summary>
        Private Sub AddEnumMember()
            Dim lSsModuleConfig = m_Resource.GetSmartSensorOutputResource(SmartSensorOutputType.HvacMode)
            If lSsModuleConfig Is Nothing = False Then
                Dim lSsModuleEnumTreeNode = TryCast(CType(lSsModuleConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1), Braretix.Network.Data.Lon.Drf.EnumTreeNode)
                If lSsModuleEnumTreeNode Is Nothing = False Then
                    If lSsModuleEnumTreeNode.Members.ContainsKey(6) = False Then
                        lSsModuleEnumTreeNode.AddMember(New Braretix.Network.Data.Lon.Drf.EnumMemberInfo(6, "HVAC_MODE"))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Treats flags 15, 14 and 10 as a group: the given control keeps its state and the other
        ''' two get the opposite. Checking 14 leaves 15 and 10 unchecked; unchecking 14 checks both
        ''' 15 and 10. m_Loading is held true only while these assignments run. A control outside
        ''' the group changes nothing.
        ''' </summary>
        Private Sub SelectHomePageOptions(ByVal control As Control)
            m_Loading = True

            Select Case True
                Case control Is bfeHomePageFlag15
                    bfeHomePageFlag15.Checked = CType(control, BitFieldEditor).Checked
                    bfeHomePageFlag14.Checked = Not CType(control, BitFieldEditor).Checked
                    bfeHomePageFlag10.Checked = Not CType(control, BitFieldEditor).Checked

                Case control Is bfeHomePageFlag14
                    bfeHomePageFlag15.Checked = Not CType(control, BitFieldEditor).Checked
                    bfeHomePageFlag14.Checked = CType(control, BitFieldEditor).Checked
                    bfeHomePageFlag10.Checked = Not CType(control, BitFieldEditor).Checked

                Case control Is bfeHomePageFlag10
                    bfeHomePageFlag15.Checked = Not CType(control, BitFieldEditor).Checked
                    bfeHomePageFlag14.Checked = Not CType(control, BitFieldEditor).Checked
                    bfeHomePageFlag10.Checked = CType(control, BitFieldEditor).Checked

            End Select
            m_Loading = False
        End Sub

        ''' <summary>
        ''' Writes fixed values into nodes 0, 1 and, for Temp, 5 of each output's ComInputConfig.
        ''' Node 1 gets 1 for Temp, 2 for Setpoint, 3 for FanSpeed and 6 for HvacMode. Unlike
        ''' AddEnumMember, the outputs fetched here are used without a Nothing check.
        ''' </summary>
        Private Sub SaveComInputConfig()
            AddEnumMember()

            Dim lSsInput1Config = m_Resource.GetSmartSensorOutputResource(SmartSensorOutputType.Temp)

            CType(lSsInput1Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(0).Value = 1
            CType(lSsInput1Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1).Value = 1
            CType(lSsInput1Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(5).Value = 1

            Dim lSsInput2Config = m_Resource.GetSmartSensorOutputResource(SmartSensorOutputType.Setpoint)
            CType(lSsInput2Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(0).Value = 1
            CType(lSsInput2Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1).Value = 2

            Select Case CType(m_Resource.ModuleType, ConfigurationProperty).Value
                ' The fan speed output is configured for the FC, FCCF and VAV types only; the 100
                ' and 200 types leave it untouched.
                Case SmartSensorModuleType.EcSmartSensorFC, SmartSensorModuleType.EcSmartSensorFCCF, SmartSensorModuleType.EcSmartSensorVAV
                    Dim lSsInput3Config = m_Resource.GetSmartSensorOutputResource(SmartSensorOutputType.FanSpeed)
                    CType(lSsInput3Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(0).Value = 1
                    CType(lSsInput3Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1).Value = 3

            End Select

            ' Only the FC type gets the HVAC mode input, using member 6 added by AddEnumMember.
            If CType(m_Resource.ModuleType, ConfigurationProperty).Value = SmartSensorModuleType.EcSmartSensorFC Then

                Dim lSsInput4Config = m_Resource.GetSmartSensorOutputResource(SmartSensorOutputType.HvacMode)
                CType(lSsInput4Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(0).Value = 1
                CType(lSsInput4Config.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1).Value = 6

            End If

            ' Custom list items 0 to 4 map in reverse onto display flag nodes 6 down to 2. Item 0
            ' sets node 6 and item 4 sets node 2, with 1 when checked and 0 otherwise. Any items
            ' past index 4 are not written.
            For i As Integer = 0 To 4
                If chklstCustom.CheckedIndices.Contains(i) Then
                    CType(m_Resource.DisplayFlag, ConfigurationProperty).RootFieldNode.Nodes(6 - i).Value = 1
                Else
                    CType(m_Resource.DisplayFlag, ConfigurationProperty).RootFieldNode.Nodes(6 - i).Value = 0
                End If
            Next

        End Sub

        ''' <summary>
        ''' The stored message is the top part followed by the bottom part, each MaxLength
        ''' characters wide, as SaveWelcomeMessage pads it. With both limits at 16, characters 0 to
        ''' 15 fill the top box and 16 to 31 the bottom box, each with trailing spaces trimmed. A
        ''' message shorter than the top width changes neither box, and one shorter than both widths
        ''' fills only the top box.
        ''' </summary>
        Private Sub LoadWelcomeMessage()
            Dim lSplit As String = CType(m_Resource.WelcomeMessage, ConfigurationProperty).Value
            If lSplit.Length >= txtWelcomeMessageTop.MaxLength Then
                txtWelcomeMessageTop.Text = lSplit.Substring(0, txtWelcomeMessageTop.MaxLength).TrimEnd(CChar(" "))
            End If
            If lSplit.Length >= txtWelcomeMessageTop.MaxLength + txtWelcomeMessageBottom.MaxLength Then
                txtWelcomeMessageBottom.Text = lSplit.Substring(txtWelcomeMessageTop.MaxLength, txtWelcomeMessageBottom.MaxLength).TrimEnd(CChar(" "))
            End If
        End Sub

        ''' <summary>
        ''' Padding each part to its MaxLength keeps the split point fixed so LoadWelcomeMessage can
        ''' cut the message at the same position.
        ''' </summary>
        Private Sub SaveWelcomeMessage()
            CType(m_Resource.WelcomeMessage, ConfigurationProperty).Value = _
                txtWelcomeMessageTop.Text.PadRight(txtWelcomeMessageTop.MaxLength) + _
                txtWelcomeMessageBottom.Text.PadRight(txtWelcomeMessageBottom.MaxLength)
            CType(m_Resource.WelcomeMessage, Network.Data.Lon.DataEntity).Save()
        End Sub

        ''' <summary>
        ''' For each type exactly one of the home page nodes 7, 6, 5, 4 and 2 is set to 1: 100 sets
        ''' 7, FC sets 6, FCCF sets 5, VAV sets 4 and 200 sets 2. Node 3 is not written here. Flag
        ''' 3's enabled state is set again to match InitializeScreen. An unlisted type writes no
        ''' nodes, but the HomePageFlag entity is still saved.
        ''' </summary>
        Private Sub SaveModuleType()
            Select Case CType(m_Resource.ModuleType, ConfigurationProperty).Value
                Case SmartSensorModuleType.EcSmartSensor100
                    ' Level1_4 is Checked ValueToConvert for Visu
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 1 'bfeHomePageFlag7
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(6).Value = 0 'bfeHomePageFlag6
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(5).Value = 0 'bfeHomePageFlag5
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(4).Value = 0 'bfeHomePageFlag4
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(2).Value = 0 'bfeHomePageFlag2

                Case SmartSensorModuleType.EcSmartSensorFC
                    ' Level7_10 is Checked ValueToConvert for Visu
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 0 'bfeHomePageFlag7
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(6).Value = 1 'bfeHomePageFlag6
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(5).Value = 0 'bfeHomePageFlag5
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(4).Value = 0 'bfeHomePageFlag4
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(2).Value = 0 'bfeHomePageFlag2

                    bfeHomePageFlag3.Checked = False
                    bfeHomePageFlag3.Enabled = False

                Case SmartSensorModuleType.EcSmartSensorFCCF
                    ' Level5_10 is Checked ValueToConvert for Visu
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 0 'bfeHomePageFlag7
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(6).Value = 0 'bfeHomePageFlag6
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(5).Value = 1 'bfeHomePageFlag5
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(4).Value = 0 'bfeHomePageFlag4
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(2).Value = 0 'bfeHomePageFlag2

                    bfeHomePageFlag3.Enabled = True

                Case SmartSensorModuleType.EcSmartSensorVAV
                    ' Level6_10 is Checked ValueToConvert for Visu
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 0 'bfeHomePageFlag7
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(6).Value = 0 'bfeHomePageFlag6
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(5).Value = 0 'bfeHomePageFlag5
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(4).Value = 1 'bfeHomePageFlag4
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(2).Value = 0 'bfeHomePageFlag2

                    bfeHomePageFlag3.Enabled = True

                Case SmartSensorModuleType.EcSmartSensor200
                    ' All Levels Unchecked
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 0 'bfeHomePageFlag7
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(6).Value = 0 'bfeHomePageFlag6
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(5).Value = 0 'bfeHomePageFlag5
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(4).Value = 0 'bfeHomePageFlag4
                    CType(m_Resource.HomePageFlag, ConfigurationProperty).RootFieldNode.Nodes(2).Value = 1 'bfeHomePageFlag2

                    bfeHomePageFlag3.Enabled = False

            End Select

            CType(m_Resource.HomePageFlag, Network.Data.Lon.DataEntity).Save()
        End Sub

#End Region

#Region "Event handlers/control SelectedIndexChanged"
        Private Sub btnFanSpeed_Click(sender As Object, e As System.EventArgs) Handles btnFanSpeed.Click
            ' The popup opens at the button's bottom-left corner in screen coordinates, so it
            ' appears directly under the button.
            Dim lPoint As Point = btnFanSpeed.PointToScreen(New Point(0, btnFanSpeed.Height))
            utmMain.ShowPopup("FanSpeedPopup", lPoint)
        End Sub

        Private Sub btnHvacMode_Click(sender As Object, e As System.EventArgs) Handles btnHvacMode.Click
            Dim lPoint As Point = btnHvacMode.PointToScreen(New Point(0, btnHvacMode.Height))
            utmMain.ShowPopup("HvacModePopup", lPoint)
        End Sub

        Private Sub chklstCustom_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles chklstCustom.SelectedIndexChanged
            ' List item n is bound to entry n+3 of the Descriptions, NumberOfDecimals and Units
            ' collections: item 0 uses entry 3 and item 4 uses entry 7.
            Dim lIndex As Integer = chklstCustom.SelectedIndex + 3

            ' Each editor gets its new query before it is bound to m_Resource again.
            veCustomDescription.ObjectQuery = "Descriptions(" & lIndex & ")"
            veCustomDescription.ObjectToBind = m_Resource

            veCustomNumberOfDecimals.ObjectQuery = "NumberOfDecimals(" & lIndex & ")"
            veCustomNumberOfDecimals.ObjectToBind = m_Resource

            veCustomUnits.ObjectQuery = "Units(" & lIndex & ")"
            veCustomUnits.ObjectToBind = m_Resource
        End Sub

        Private Sub veModuleType_ValueChanged(sender As System.Object, e As System.EventArgs) Handles veModuleType.ValueChanged

            ' Re-applies visibility, reloads the welcome text from the resource and resets the
            ' editor ranges for the new module type.
            InitializeScreen()

        End Sub
#End Region

        Private Sub bfeComInputConfigSetpointOffset1_ValueChanged(sender As System.Object, e As System.EventArgs) Handles bfeComInputConfigSetpointOffset1.ValueChanged

            ' The setpoint limits switch between the relative and absolute sets according to node
            ' 8 of the setpoint ComInputConfig as read at this moment.
            SetSetpointRangeAndUnit()

        End Sub

        Private Sub bfeHvacModeFlag2_15_ValueChanged(sender As System.Object, e As System.EventArgs) Handles bfeHvacModeFlag2_15.ValueChanged

        End Sub

        Private Sub veComInputConfigOffset0_ValueChanged(sender As System.Object, e As System.EventArgs) Handles veComInputConfigOffset0.ValueChanged


        End Sub


    End Class
End Namespace
