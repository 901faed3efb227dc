' Edits one wireless module resource and the input resources linked to it. On load it builds the
' screen from those inputs, showing one group box per input type and binding each value editor to
' a field of that input's ComInputConfig tree through a query string. Changes to the module type
' or the number of buttons rebuild the screen. Resource.BeginUpdate on load is paired with
' EndUpdate in FormClosed, inside the active document's batch update when there is one. OK
' validates the module ID, saves the bound panel and every input's configuration, starts device
' configuration and then closes.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Shared.Properties

Namespace UIPlatforms.NeuronChip
Public Class WirelessModuleConfiguration

    ''' <summary>
    ''' Module being edited; it must be set before the form loads, because Load reads it and
    ''' subscribes to its ModuleType and NumberOfButtons events.
    ''' </summary>
    Public Property Resource() As NeuronChipWirelessModuleResource

    ''' <summary>
    ''' Gives access to the application, its project manager and the debug state; like Resource, it
    ''' must be set before Load.
    ''' </summary>
    Public Property UIPlatform() As NeuronChipUIPlatform

    ''' <summary>
    ''' Positions of the child nodes under ComInputConfig.RootFieldNode.Nodes. They are used both
    ''' for direct Item lookups and inside ObjectQuery strings, so each value must match the node's
    ''' real position in that tree.
    ''' </summary>
    Private Enum NodeIndex
        ModuleSelect = 0
        DataSelect = 1
        MinRange = 2
        MaxRange = 3
        Offset = 4
        LinkButton = 5
        Reverse = 6
        UseUSUnit = 7
        SetpointIsOffset = 8
    End Enum

    ''' <summary>
    ''' Input resources gathered by InitializeScreen from the module's relationships; SaveValues and
    ''' IsOverrideVisible walk this list.
    ''' </summary>
    Private m_WirelessInputs As New List(Of NeuronChipWirelessInputResource)

#Region " FORM EVENTS "

    Private Sub WirelessModuleConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        'The module type should not be changed in debug mode.
        If UIPlatform.Application.DebugActive = True Then
            veModuleType.Enabled = False
        Else
            veModuleType.Enabled = True
        End If

        ' Builds the screen before the value-changed handlers are attached, so the first layout
        ' does not run twice.
        InitializeScreen()

        ' The screen elements will change depending on the module type and numbers
        AddHandler Resource.ModuleType.ValueChanged, AddressOf OnModuleTypeChanged
        AddHandler Resource.NumberOfButtons.ValueChanged, AddressOf OnModuleTypeChanged

        ' Matched by Resource.EndUpdate in FormClosed, which runs whether the form is closed by
        ' OK, Cancel or the window itself.
        Resource.BeginUpdate()
    End Sub

    Private Sub WirelessModuleConfiguration_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        RemoveHandler Resource.ModuleType.ValueChanged, AddressOf OnModuleTypeChanged
        RemoveHandler Resource.NumberOfButtons.ValueChanged, AddressOf OnModuleTypeChanged

        ' The panel is cancelled before EndUpdate. When there is an active document, EndUpdate is
        ' wrapped in BeginBatchUpdate/FinishBatchUpdate so the document takes its changes as one
        ' batch.
        objPanel.Cancel()
        If UIPlatform.Application.ProjectManager.ActiveDocument IsNot Nothing Then
            UIPlatform.Application.ProjectManager.ActiveDocument.BeginBatchUpdate()
        End If
        Resource.EndUpdate()
        If UIPlatform.Application.ProjectManager.ActiveDocument IsNot Nothing Then
            UIPlatform.Application.ProjectManager.ActiveDocument.FinishBatchUpdate()
        End If
    End Sub

#End Region

#Region " EVENTS "

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' A duplicate ID gets its own message; otherwise ValidateModuleId decides, and any
        ' exception message it throws becomes the editor's error text.
        If Resource.IsModuleIdAlreadyAssigned(CStr(veModuleID.Value)) Then
            veModuleID.CustomError = "The Module ID """ & veModuleID.Value & """ is already assigned to a different WirelessModule block and cannot be used."
        Else
            Try
                Resource.ValidateModuleId(CStr(veModuleID.Value))
                veModuleID.CustomError = String.Empty
                ' Left-pads the stored ID with zeros to eight characters, e.g. "1A2B" becomes
                ' "00001A2B"; a value already eight or more characters long is unchanged.
                Resource.ModuleID.Value = CStr(Resource.ModuleID.Value).PadLeft(8, "0"c)
            Catch ex As Exception
                veModuleID.CustomError = ex.Message
            End Try
        End If

        ' Checked after the module ID messages have been set above, so nothing is saved while the
        ' panel reports an error.
        If objPanel.IsInError = False Then
            Try
                Cursor = Cursors.WaitCursor
                ' The bound panel is saved first, then each input's ComInputConfig; only then is
                ' device configuration started and the project marked as changed.
                objPanel.Save()
                SaveValues()

                ' Configuration is updated on device.
                Resource.ConfigureDeviceAsync(Resource.DevicePlatform)

                UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()

                ' Save config and close form
                DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Catch ex As InvalidConfigurationException
                ' InvalidConfigurationException shows its own message as is; any other exception
                ' is shown inside the general configuration-error text.
                MessageBox.Show(ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, vbCrLf & ex.Message), [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Do not save the configuration and close form
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

#Region " PRIVATE UTILITIES "

    ''' <summary>
    ''' Sets the panel height to the lowest child bottom plus 5. For example, children ending at 40
    ''' and 90 give a height of 95, and an empty panel gets 5.
    ''' </summary>
    Private Sub ResizePanelHeight(pnl As Panel)
        Dim maxBottom As Integer

        For Each ctl As Control In pnl.Controls
            maxBottom = Math.Max(maxBottom, ctl.Top + ctl.Height)
        Next

        pnl.Height = maxBottom + 5
    End Sub

    ''' <summary>
    ''' Writes a data-selection code into each collected input's DataSelect node according to its
    ''' input type, then sets SetpointIsOffset and saves that input's configuration tree.
    ''' </summary>
    Private Sub SaveValues()
        For Each wirelessInput As NeuronChipWirelessInputResource In m_WirelessInputs
            Select Case wirelessInput.InputType
                Case WirelessModuleInputType.Temp
                    CType(wirelessInput.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.DataSelect), ObjectProperty).Value = 4 'Temp

                    ' For a MotionDetector360 module, the temperature input's Offset node is also
                    ' forced to 0.
                    If Resource.ModuleType.Value = WirelessModuleType.MotionDetector360 Then
                        CType(wirelessInput.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.Offset), ObjectProperty).Value = 0
                    End If
                Case WirelessModuleInputType.Digital
                    CType(wirelessInput.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.DataSelect), ObjectProperty).Value = 3 'Digital in
                Case WirelessModuleInputType.Lux
                    ' The Lux member must exist in the enum node before the value 7 is assigned
                    ' below.
                    AddComInputSelectionEnum(wirelessInput)
                    CType(wirelessInput.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.DataSelect), ObjectProperty).Value = 7 'Lux
                Case WirelessModuleInputType.RH
                    CType(wirelessInput.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.DataSelect), ObjectProperty).Value = 5 'Humidity
                Case WirelessModuleInputType.Setpoint
                    CType(wirelessInput.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.DataSelect), ObjectProperty).Value = 2 'Setpoint
                Case WirelessModuleInputType.Setpoint
                    CType(wirelessInput.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.DataSelect), ObjectProperty).Value = 1 'SetpointOffset
            End Select
            ' Runs for every input, whatever its type.
            CType(wirelessInput.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.SetpointIsOffset), ObjectProperty).Value = 1 'Enable by default because only setpoint offset is supported
            wirelessInput.ComInputConfig.Save()
        Next
    End Sub

    ''' <summary>
    ''' Adds member 7 "LUX" to the DataSelect node when that node is an EnumTreeNode that lacks it.
    ''' A node of any other type is left alone, and an existing member is not added twice.
    ''' </summary>
    Private Sub AddComInputSelectionEnum(inputResource As NeuronChipWirelessInputResource)
        Dim selectionNode As EnumTreeNode = TryCast(inputResource.ComInputConfig.RootFieldNode.Nodes.Item(NodeIndex.DataSelect), EnumTreeNode)
        If selectionNode Is Nothing Then
            Return
        End If

        If Not selectionNode.Members.ContainsKey(7) Then
            selectionNode.AddMember(New Drf.EnumMemberInfo(7, "LUX"))
        End If
    End Sub

    Private Sub InitializeScreen()
        'Force all panel on not visible
        gbDigitalA.ProgrammerVisible = False
        gbDigitalB.ProgrammerVisible = False
        gbDigitalC.ProgrammerVisible = False
        gbDigitalD.ProgrammerVisible = False
        gbHumidity.ProgrammerVisible = False
        gbSetpoint.ProgrammerVisible = False
        gbSpaceTemp.ProgrammerVisible = False

        'Verify if all the panel need to be visible based on the module type
        If Resource.ModuleType.Value = WirelessModuleType.UniversalSwitch Then
            gbModuleInformation.Height = 101
            veNumberOfButtons.ProgrammerVisible = True
        Else
            gbModuleInformation.Height = 74
            veNumberOfButtons.ProgrammerVisible = False
        End If
        ' Only relationships whose target really is a NeuronChipWirelessInputResource are
        ' collected and given screen options.
        For Each wirelessInputRelationship As ResourceRelationship In CType(Resource, ResourceUsageInfo).GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
            If TypeOf wirelessInputRelationship.ToResource Is NeuronChipWirelessInputResource Then
                m_WirelessInputs.Add(CType(wirelessInputRelationship.ToResource, NeuronChipWirelessInputResource))
                SetInputOptions(CType(wirelessInputRelationship.ToResource, NeuronChipWirelessInputResource))
            End If
        Next

        ' The panel is bound after the ObjectQuery strings have been set, so the editors resolve
        ' their queries against this resource.
        objPanel.ObjectToBind = Resource

        ' Ranges and units are set after binding and before SetFormHeight, which measures only the
        ' group boxes that are visible by then.
        SetSetpointRangeAndUnit()
        SetSpaceTempOffsetRangeAndUnit()

        SetFormHeight()
    End Sub

    ''' <summary>
    ''' Shows the group box for the input's type and points its editors at nodes of that input's
    ''' configuration tree. For input Index 2 and the Offset node, the query is
    ''' "GetWirelessInputResource(2)/ComInputConfig/RootFieldNode/Nodes(4)". A Nothing input is
    ''' ignored.
    ''' </summary>
    Private Sub SetInputOptions(input As NeuronChipWirelessInputResource)
        If input Is Nothing Then
            Exit Sub
        End If

        Dim baseQuery As String = "GetWirelessInputResource(" & input.Index & ")" & "/ComInputConfig/RootFieldNode/Nodes("

        Select Case input.InputType
            Case WirelessModuleInputType.Temp
                ' On a UniversalSwitch, each Temp input takes the first still-hidden button box
                ' from A to D. Three Temp inputs show Buttons 1 to 3 and leave D hidden; a fifth
                ' input finds no free box and gets no editor.
                If Resource.ModuleType.Value = WirelessModuleType.UniversalSwitch Then
                    If gbDigitalA.ProgrammerVisible = False Then
                        gbDigitalA.Text = "Button 1"
                        gbDigitalA.ProgrammerVisible = True
                        veDigitalOffsetA.ObjectQuery = baseQuery & CStr(NodeIndex.Offset) & ")"
                    ElseIf gbDigitalB.ProgrammerVisible = False Then
                        gbDigitalB.Text = "Button 2"
                        gbDigitalB.ProgrammerVisible = True
                        veDigitalOffsetB.ObjectQuery = baseQuery & CStr(NodeIndex.Offset) & ")"
                    ElseIf gbDigitalC.ProgrammerVisible = False Then
                        gbDigitalC.Text = "Button 3"
                        gbDigitalC.ProgrammerVisible = True
                        veDigitalOffsetC.ObjectQuery = baseQuery & CStr(NodeIndex.Offset) & ")"
                    ElseIf gbDigitalD.ProgrammerVisible = False Then
                        gbDigitalD.Text = "Button 4"
                        gbDigitalD.ProgrammerVisible = True
                        veDigitalOffsetD.ObjectQuery = baseQuery & CStr(NodeIndex.Offset) & ")"
                    End If
                ElseIf Resource.ModuleType.Value = WirelessModuleType.MotionDetector360 Then
                    gbDigitalA.ProgrammerVisible = False
                    veDigitalOffsetA.ObjectQuery = baseQuery & CStr(NodeIndex.Offset) & ")"
                Else
                    gbDigitalA.ProgrammerVisible = False
                    veDigitalOffsetA.ObjectQuery = baseQuery & CStr(NodeIndex.Offset) & ")"
                End If
            Case WirelessModuleInputType.RH
                gbHumidity.ProgrammerVisible = True
                veHumidityOffset.ObjectQuery = baseQuery & CStr(NodeIndex.Offset) & ")"
            Case WirelessModuleInputType.Setpoint
                gbSetpoint.ProgrammerVisible = True
                veSetpointMinRange.ObjectQuery = baseQuery & CStr(NodeIndex.MinRange) & ")"
                veSetpointMaxRange.ObjectQuery = baseQuery & CStr(NodeIndex.MaxRange) & ")"
            Case WirelessModuleInputType.Setpoint
                gbSpaceTemp.ProgrammerVisible = True
                veSpaceTempOffset.ObjectQuery = baseQuery & CStr(NodeIndex.Offset) & ")"
        End Select
    End Sub

    ''' <summary>
    ''' Adds each visible GroupBox height plus 8, then 85. Boxes of 74 and 100 give 74+8+100+8+85 =
    ''' 275. Controls that are not GroupBoxes are skipped.
    ''' </summary>
    Private Sub SetFormHeight()
        Dim height As Integer

        For Each control As Control In FlowLayoutPanel1.Controls
            If TypeOf control Is GroupBox AndAlso control.Visible Then
                height += (control.Height + 8)
            End If
        Next
        Me.Height = height + 85
    End Sub

    ''' <summary>
    ''' Returns True as soon as any collected input has the Override type, and False when none does
    ''' or the list is empty.
    ''' </summary>
    Private Function IsOverrideVisible(input As NeuronChipWirelessInputResource) As Boolean
        For Each input In m_WirelessInputs
            If input.InputType = WirelessModuleInputType.Override Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' The limits are given in the displayed unit, with scaling 1.8 for °F and 1.0 for °C.
    ''' ReloadValue then shows the current values with the new settings.
    ''' </summary>
    Private Sub SetSetpointRangeAndUnit()
        If UIPlatform.Application.ProjectManager.Project.MeasurementSystem = MeasurementSystem.US Then
            SetRangesForEditor(veSetpointMinRange, 1.8R, 0.0R, "0.#", -18, 0, "°F")
            SetRangesForEditor(veSetpointMaxRange, 1.8R, 0.0R, "0.#", 0, 18, "°F")
        Else
            SetRangesForEditor(veSetpointMinRange, 1.0R, 0.0R, "0.#", -10, 0, "°C")
            SetRangesForEditor(veSetpointMaxRange, 1.0R, 0.0R, "0.#", 0, 10, "°C")
        End If

        veSetpointMinRange.ReloadValue()
        veSetpointMaxRange.ReloadValue()
    End Sub

    ''' <summary>
    ''' Same as the setpoint limits but symmetric around zero; unlike the setpoint editors, no
    ''' ReloadValue follows.
    ''' </summary>
    Private Sub SetSpaceTempOffsetRangeAndUnit()
        If UIPlatform.Application.ProjectManager.Project.MeasurementSystem = MeasurementSystem.US Then
            SetRangesForEditor(veSpaceTempOffset, 1.8R, 0.0R, "0.#", -23, 23, "°F")
        Else
            SetRangesForEditor(veSpaceTempOffset, 1.0R, 0.0R, "0.#", -13, 13, "°C")
        End If

    End Sub

    ''' <summary>
    ''' Copies unit text, offset, number format, limits and scaling onto the editor; the limits are
    ''' whole numbers.
    ''' </summary>
    Private Sub SetRangesForEditor(editor As Network.Win.Lon.ValueEditor,
                                   scaling As Double,
                                   offset As Double,
                                   format As String,
                                   minValue As Integer,
                                   maxValue As Integer,
                                   customUnits As String)

        editor.CustomUnits = customUnits
        editor.NumericOffset = offset
        editor.NumericFormat = format
        editor.MinimumValue = minValue
        editor.MaximumValue = maxValue
        editor.NumericScaling = scaling

    End Sub

    ''' <summary>
    ''' Opens the learn dialog only when the device is online and its NeuronChipPlatform reports
    ''' wireless support; otherwise it shows the matching error.
    ''' </summary>
    Private Sub btnLearn_Click(sender As Object, e As EventArgs) Handles btnLearn.Click
        If Not Resource.DevicePlatform.DeviceIsOnline Then
            'Verify if the device is online
            MessageBox.Show(My.Resources.UI_Strings.General_DeviceMustBePresent, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf Not CType(Resource.DevicePlatform, NeuronChipPlatform).IsWirelessSupported() Then
            'Verify if the wireless is supported by the device
            MessageBox.Show(My.Resources.UI_Strings.WirelessModuleConfiguration_Learn_NoModule, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Dim frm As New WirelessInputConfiguration()
            frm.Application = UIPlatform.Application
            frm.Resource = Resource
            frm.ShowDialog()
            frm.Dispose()
            ' The learned ID replaces ModuleID only when the dialog returned OK.
            If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                Resource.ModuleID.Value = frm.LearnedModuleId
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attached in Load to both ModuleType and NumberOfButtons changes, and removed in FormClosed.
    ''' </summary>
    Private Sub OnModuleTypeChanged(sender As Object, e As EventArgs)
        InitializeScreen()
    End Sub

    ''' <summary>
    ''' Applies the same eight-character zero padding as btnOK_Click each time the ID editor
    ''' changes.
    ''' </summary>
    Private Sub veModuleID_ValueChanged(sender As Object, e As EventArgs) Handles veModuleID.ValueChanged
        Resource.ModuleID.Value = CStr(Resource.ModuleID.Value).PadLeft(8, "0"c)
    End Sub

    Private Sub veHumidityOffset_ValueChanged(sender As Object, e As EventArgs) Handles veHumidityOffset.ValueChanged

    End Sub

#End Region

End Class
End Namespace
