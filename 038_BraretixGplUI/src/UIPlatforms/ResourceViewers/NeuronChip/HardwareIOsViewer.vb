' Shows the hardware inputs and outputs of the chip as rows in a resource grid, and adds
' floating-pair handling and configuration dialogs on top of the base viewer. Initialize registers
' the resource types, columns, buttons and context menu keys that the later handlers look up by
' string. On a full refresh, OnBeforeRefresh reads each device data object once, copies the live
' Value and Mode into the model, and records a read error on every row. An output linked to a
' floating resource is shown, renamed, selected and deleted through that floating resource. The
' Configure and SetMode menu items open modal dialogs for the first selected row.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.Application

Namespace UIPlatforms.ResourceViewers.NeuronChip
    Public Class HardwareIOsViewer
        Inherits ResourceViewGrid

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property ViewerName As String
            Get
                Return "Hardware IOs"
            End Get
        End Property

        ''' <summary>
        ''' Runs the registration the base viewer needs before it builds the grid. The string keys
        ''' given here ("Name", "DeleteFloating", "Configure", "SetMode") are matched again by
        ''' OnCellBeginEdit, IsCustomButtonVisible, OnContextMenuToolClicked and
        ''' UpdateContextMenuToolsVisibility, so renaming one here means renaming it there too.
        ''' </summary>
        Protected Overrides Sub Initialize()
            ' Add the Hardware IOs of the NeuronChip
            SupportedResourceTypes.Add(GetType(Model.Configuration.NeuronChip.NeuronChipHardwareInput))
            SupportedResourceTypes.Add(GetType(Model.Configuration.NeuronChip.NeuronChipHardwareOutput))

            ' Refresh values after setting "Value"
            ResourcePropertyNamesNetworkUpdate.Add("Value")

            ' Columns appear in the order they are added. OnCellBeginEdit finds the name column
            ' through the key "Name" rather than by its position.
            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ' The name column uses its own getter and setter so that an output linked to a
            ' floating pair shows and edits the pair's name instead of only its own name.
            ResourceGridColumns.Add(New CustomTextGridColumn("Name", Me, "Name", AddressOf OnGetHardwareIOName, AddressOf OnSetHardwareIOName))
            ' The setter is Nothing, so the Type column gets no write-back handler.
            ResourceGridColumns.Add(New CustomTextGridColumn("Type", Me, "Type", AddressOf OnGetHardwareIOType, Nothing))
            ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
            ResourceGridColumns.Add(New ValueGridColumn("Value", Me, "Value"))
            ResourceGridColumns.Add(New ModeGridColumn("Mode", Me, "Mode"))
            ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))
            ' The Default Value column also has no setter; its contents come from
            ' OnGetHardwareIODefaultValue.
            ResourceGridColumns.Add(New CustomTextGridColumn("DefaultValue", Me, "Default Value", AddressOf OnGetHardwareIODefaultValue, Nothing))
            ResourceGridColumns.Add(New CommissionnedGridColumn("Commissioned", Me, "Commissioned"))

            ' Whether this button is visible is decided per key in IsCustomButtonVisible; only the
            ' "DeleteFloating" key depends on the current selection.
            CustomButtons.Add(New CustomButtonInfo("AddFloating", My.Resources.UI_Strings.HardwareIOsViewer_AddFloatingPair, AddressOf OnAddFloatingPairClicked))
            CustomButtons.Add(New CustomButtonInfo("DeleteFloating", My.Resources.UI_Strings.HardwareIOsViewer_DeleteFloatingPair, AddressOf OnDeleteFloatingPairClicked))

            ' Shared context menu items
            Dim configureContextMenuItem As New Infragistics.Win.UltraWinToolbars.ButtonTool("Configure")
            configureContextMenuItem.SharedProps.Caption = "Configure..."
            Me.AddContextMenuItem(configureContextMenuItem)

            Dim setModeContextMenuItem As New Infragistics.Win.UltraWinToolbars.ButtonTool("SetMode")
            setModeContextMenuItem.SharedProps.Caption = "Edit Mode and Value"
            Me.AddContextMenuItem(setModeContextMenuItem)
        End Sub

        ''' <summary>
        ''' For wireless module resources this returns Nothing after asking for a view refresh.
        ''' Every other resource gets a ModeAndValueResourceWrapper, which OnBeforeRefresh depends
        ''' on when it casts each wrapper to that type.
        ''' </summary>
        Protected Overrides Function CreateResourceWrapper(resource As Model.Configuration.ResourceUsageInfo) As ResourceWrapper
            If resource.GetType() Is GetType(Model.Configuration.NeuronChip.NeuronChipWirelessModuleResource) Then
                ' Refresh the view because ModeAndValueResourceWrapper does not exist for this type
                Me.RefreshView()

                ' Return nothing there's no reason to create a resource wrapper that will be removed
                Return Nothing
            End If

            Return New ModeAndValueResourceWrapper(resource)
        End Function

        ''' <summary>
        ''' Does nothing unless refreshAll is True. Each data object that owns a value field is
        ''' refreshed from the device at most once per pass, and its result is cached by owner.
        ''' Example: three rows whose value fields share one owner cause one Refresh call, and the
        ''' other two rows reuse the cached result, either Nothing or the same exception.
        ''' </summary>
        Protected Overrides Sub OnBeforeRefresh(resourceWrappers As List(Of ResourceWrapper), refreshAll As Boolean)
            If refreshAll Then
                ' Get the properties of every DataObjects only one time
                Dim ownerErrors As New Dictionary(Of Network.Data.Lon.ILonDataObject, Exception)
                ' Declared outside the loop, so it keeps the last assigned value until one of the
                ' branches below changes it.
                Dim readException As Exception = Nothing

                ' The loop variable is typed as ModeAndValueResourceWrapper, so every wrapper in
                ' the list must be of that type; CreateResourceWrapper produces no other kind.
                For Each wrapper As ModeAndValueResourceWrapper In resourceWrappers
                    ' This branch runs only the first time an owner is seen, and only while the
                    ' device is online. Both success (Nothing) and failure (the exception) are
                    ' stored, so a failing owner is not read again during this pass.
                    If wrapper.IsValid AndAlso Not ownerErrors.ContainsKey(wrapper.ValueField.OwnerEntity) AndAlso Me.Application.DevicePlatform.DeviceIsOnline Then
                        Try
                            wrapper.ValueField.OwnerEntity.Refresh()
                            readException = Nothing
                        Catch ex As Exception
                            readException = ex
                        End Try
                        ownerErrors(wrapper.ValueField.OwnerEntity) = readException
                    ElseIf wrapper.IsValid AndAlso ownerErrors.ContainsKey(wrapper.ValueField.OwnerEntity) Then
                        readException = ownerErrors(wrapper.ValueField.OwnerEntity)
                    ElseIf Not wrapper.IsValid Then
                        ' The message shows a one-based number. A wrapper with Index 4 is reported
                        ' as number 5.
                        readException = New Exception("Invalid " & Model.Configuration.ResourceManager.GetResourceDisplayName(wrapper.ResourceType) & " number: " & CStr(wrapper.Index + 1))
                    End If

                    ' Live values are written into the model only when the read did not fail and
                    ' the device is online. Value and Mode are each assigned and then saved on
                    ' their own.
                    If readException Is Nothing AndAlso Me.Application.DevicePlatform.DeviceIsOnline Then
                        CType(wrapper.Resource, Model.Configuration.NeuronChip.IModifyValue).Value.Value = wrapper.ValueField.Value
                        CType(wrapper.Resource, Model.Configuration.NeuronChip.IModifyValue).Value.Save()
                        CType(wrapper.Resource, Model.Configuration.NeuronChip.IModifyValue).Mode.Value = wrapper.ModeField.Value
                        CType(wrapper.Resource, Model.Configuration.NeuronChip.IModifyValue).Mode.Save()
                    End If

                    ' Each row stores its own result, so rows that share a failing owner all show
                    ' the same exception.
                    wrapper.ReadException = readException
                Next
            End If
        End Sub

        ''' <summary>
        ''' The base handler runs first. When the name cell of a linked output is edited, the cell
        ''' is loaded with only the floating resource's name. This replaces the combined
        ''' "pair/output" text, so the user edits the exact value that OnSetHardwareIOName writes
        ''' back.
        ''' </summary>
        Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
            MyBase.OnCellBeginEdit(e)
            If e.ColumnIndex = Me.Columns("Name").Index Then
                ' If the cell is linked to a floating resource, edit the name of the floating resource
                Dim resourceWrapper As ResourceWrapper = TryCast(Me.Rows(e.RowIndex).Tag, ResourceWrapper)

                If resourceWrapper IsNot Nothing AndAlso TypeOf (resourceWrapper.Resource) Is Model.Configuration.NeuronChip.NeuronChipHardwareOutput Then
                    Dim fio As Model.Configuration.NeuronChip.NeuronChipFloatingOutput = CType(resourceWrapper.Resource, Model.Configuration.NeuronChip.NeuronChipHardwareOutput).GetFloatingResource()

                    If fio IsNot Nothing Then
                        Me(e.ColumnIndex, e.RowIndex).Value = fio.Name
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' For an output with a floating resource, the display text is the two names joined by a
        ''' slash. Example: a pair named "Floating Pair 1" linked to output "Out 3" shows "Floating
        ''' Pair 1/Out 3". Inputs and unlinked outputs show the wrapper name alone.
        ''' </summary>
        Private Function OnGetHardwareIOName(resourceWrapper As ResourceWrapper) As Object
            If TypeOf (resourceWrapper.Resource) Is Model.Configuration.NeuronChip.NeuronChipHardwareOutput Then
                Dim fio As Model.Configuration.NeuronChip.NeuronChipFloatingOutput = CType(resourceWrapper.Resource, Model.Configuration.NeuronChip.NeuronChipHardwareOutput).GetFloatingResource()

                If fio IsNot Nothing Then
                    Return fio.Name & "/" & resourceWrapper.Name
                End If
            End If

            Return resourceWrapper.Name
        End Function

        ''' <summary>
        ''' Mirrors OnGetHardwareIOName. An edit on a linked output renames the floating pair, so
        ''' every output sharing that pair shows the new name, while the output's own name stays
        ''' unchanged. All other rows rename the wrapper.
        ''' </summary>
        Private Sub OnSetHardwareIOName(resourceWrapper As ResourceWrapper, value As Object)
            If TypeOf (resourceWrapper.Resource) Is Model.Configuration.NeuronChip.NeuronChipHardwareOutput Then
                Dim fio As Model.Configuration.NeuronChip.NeuronChipFloatingOutput = CType(resourceWrapper.Resource, Model.Configuration.NeuronChip.NeuronChipHardwareOutput).GetFloatingResource()

                If fio Is Nothing Then
                    resourceWrapper.Name = CStr(value)
                Else
                    fio.Name = CStr(value)
                End If
            Else
                resourceWrapper.Name = CStr(value)
            End If
        End Sub

        ''' <summary>
        ''' For inputs, the SignalInterpretation value is returned unchanged. For any other row, the
        ''' resource is cast to an output and its SignalType code is mapped to an upper-case label.
        ''' Example: code 3 gives "ANALOG 0-10 V", and codes outside 0 to 5 give "UNDEFINED".
        ''' </summary>
        Private Function OnGetHardwareIOType(resourceWrapper As ResourceWrapper) As Object
            If resourceWrapper.ResourceType Is GetType(Model.Configuration.NeuronChip.NeuronChipHardwareInput) Then
                Return CType(resourceWrapper.Resource, Model.Configuration.NeuronChip.NeuronChipHardwareInput).SignalInterpretation.Value
            Else
                Dim type As String
                Select Case CType(resourceWrapper.Resource, Model.Configuration.NeuronChip.NeuronChipHardwareOutput).SignalType.Value
                    Case 0 ' Not Used
                        type = "Unassigned"
                    Case 1 ' Digital Output
                        type = "Digital"
                    Case 2 ' PWM
                        type = "PWM"
                    Case 3 ' 0-10 V
                        type = "Analog 0-10 V"
                    Case 4
                        type = "Analog 4-20 mA"
                    Case 5
                        type = "Floating"
                    Case Else
                        type = "Undefined"
                End Select

                ' The labels are written in mixed case and upper-cased here, so every output type
                ' shows in capitals.
                Return type.ToUpper()
            End If
        End Function

        ''' <summary>
        ''' Inputs always show the same fixed numeric constant. Outputs show an empty cell.
        ''' </summary>
        Private Function OnGetHardwareIODefaultValue(resourceWrapper As ResourceWrapper) As Object
            If resourceWrapper.ResourceType Is GetType(Model.Configuration.NeuronChip.NeuronChipHardwareInput) Then
                Return 83886.07
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' No custom button is shown while debugging is active. Otherwise the delete button appears
        ''' only when GetSelectedFloatingPairs finds at least one pair, and every other button is
        ''' shown.
        ''' </summary>
        Protected Overrides Function IsCustomButtonVisible(button As CustomButtonInfo) As Boolean
            If Application.DebugActive Then
                Return False
            ElseIf button.ButtonKey = "DeleteFloating" Then
                Return GetSelectedFloatingPairs().Count > 0
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Creates and registers the new floating resource before the dialog opens, so the dialog
        ''' edits a resource the manager already holds. The default name uses the index plus one;
        ''' for example, first free index 2 gives "Floating Pair 3".
        ''' </summary>
        Private Sub OnAddFloatingPairClicked(sender As Object, e As EventArgs)
            Dim floatingForm As New UIPlatforms.NeuronChip.FloatingHardwareOutputConfiguration() With {
                .UIPlatform = CType(Me.Application.UIPlatform, UIPlatforms.NeuronChip.NeuronChipUIPlatform)
            }

            Dim resourceIndex As Integer = Me.Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(GetType(Model.Configuration.NeuronChip.NeuronChipFloatingOutput), True)
            Dim fio As Model.Configuration.NeuronChip.NeuronChipFloatingOutput = CType(Me.Application.DevicePlatform.CreateResource(GetType(Model.Configuration.NeuronChip.NeuronChipFloatingOutput), resourceIndex), Model.Configuration.NeuronChip.NeuronChipFloatingOutput)
            fio.Name = "Floating Pair " & (resourceIndex + 1)
            Me.Application.ProjectManager.Project.ResourceManager.AddResourceInfo(fio)
            floatingForm.Resource = fio

            floatingForm.ShowDialog()
            floatingForm.Dispose()

            ' Any dialog result other than OK deletes the resource that was registered above, so
            ' cancelling leaves no new pair behind.
            If floatingForm.DialogResult <> DialogResult.OK Then
                fio.Delete()
            End If
        End Sub

        Private Sub OnDeleteFloatingPairClicked(sender As Object, e As EventArgs)
            If Me.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            ' Asks for confirmation only when the selection resolves to at least one floating
            ' pair.
            Dim fios As List(Of Model.Configuration.NeuronChip.NeuronChipFloatingOutput) = GetSelectedFloatingPairs()
            If fios.Count > 0 AndAlso MessageBox.Show(My.Resources.UI_Strings.HardwareIOsViewer_DeleteFloatingPairConfirmation,
                    [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                Cursor.Current = Cursors.WaitCursor
                Try
                    For Each fio As Model.Configuration.NeuronChip.NeuronChipFloatingOutput In fios
                        ' Both output links are set to -1 before saving and configuring the
                        ' device. This clears the pair's open and close outputs on the device
                        ' before the resource is deleted locally.
                        CType(fio.CloseOutput, Network.Data.Lon.ConfigurationProperty).Value = -1
                        CType(fio.OpenOutput, Network.Data.Lon.ConfigurationProperty).Value = -1
                        fio.Save()
                        fio.ConfigureDeviceAsync(Me.Application.DevicePlatform)
                        fio.Delete()
                    Next
                Catch ex As Exception
                    ' An exception ends the loop early. Pairs processed before the failure stay
                    ' deleted, and the remaining pairs are left untouched.
                    MessageBox.Show(String.Format(My.Resources.UI_Strings.FloatingOutputList_DataGridView1_CellClick_DeconfiguringErrorOccured, vbNewLine & ex.Message),
                       [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ' Runs on both success and failure, so the wait cursor never stays on screen.
                    Cursor.Current = Cursors.Default
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Collects the distinct floating resources linked to the selected output rows. Selecting
        ''' both the open and close outputs of one pair yields a single entry because of the
        ''' Contains check. Inputs and unlinked outputs add nothing.
        ''' </summary>
        Private Function GetSelectedFloatingPairs() As List(Of Model.Configuration.NeuronChip.NeuronChipFloatingOutput)
            Dim fios As New List(Of Model.Configuration.NeuronChip.NeuronChipFloatingOutput)

            Dim resourceWrapper As ResourceWrapper
            Dim fio As Model.Configuration.NeuronChip.NeuronChipFloatingOutput
            For Each dgvRow As DataGridViewRow In Me.SelectedRows
                resourceWrapper = TryCast(dgvRow.Tag, ResourceWrapper)
                If resourceWrapper IsNot Nothing Then
                    If TypeOf (resourceWrapper.Resource) Is Model.Configuration.NeuronChip.NeuronChipHardwareOutput Then
                        fio = CType(resourceWrapper.Resource, Model.Configuration.NeuronChip.NeuronChipHardwareOutput).GetFloatingResource()
                    Else
                        fio = Nothing
                    End If
                    If fio IsNot Nothing AndAlso Not fios.Contains(fio) Then
                        fios.Add(fio)
                    End If
                End If
            Next

            Return fios
        End Function

        ''' <summary>
        ''' Both keys act only on the first selected wrapper, which relies on
        ''' UpdateContextMenuToolsVisibility showing these items only for single-row selections. The
        ''' base handler is called afterwards for every key.
        ''' </summary>
        Protected Overrides Sub OnContextMenuToolClicked(tool As Infragistics.Win.UltraWinToolbars.ToolBase)
            Select Case tool.Key
                Case "Configure"
                    ConfigureHardareIO(Me.SelectedResourceWrappers(0))
                Case "SetMode"
                    SetMode(Me.SelectedResourceWrappers(0))
            End Select
            MyBase.OnContextMenuToolClicked(tool)
        End Sub

        ''' <summary>
        ''' When the selection includes floating pairs, only the first pair found is searched for
        ''' block references. Otherwise the base search runs.
        ''' </summary>
        Protected Overrides Sub FindAllResourceReferences()
            If Me.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            Dim fios As List(Of Model.Configuration.NeuronChip.NeuronChipFloatingOutput) = GetSelectedFloatingPairs()
            If fios.Count > 0 Then
                Me.Application.SearchResultsPane.FindLimitedResourceBlockReferences(fios(0))
            Else
                MyBase.FindAllResourceReferences()
            End If
        End Sub

        ''' <summary>
        ''' Any row that is not a hardware input is handled as an output.
        ''' </summary>
        Private Sub ConfigureHardareIO(wrapper As ResourceWrapper)
            If wrapper.ResourceType Is GetType(Model.Configuration.NeuronChip.NeuronChipHardwareInput) Then
                ConfigureInput(wrapper)
            Else
                ConfigureOutput(wrapper)
            End If
        End Sub

        ''' <summary>
        ''' Fills the mode editor with the row's name, index, type, format and value field, then
        ''' opens it modally. Only an OK result triggers the refresh of the selected rows, after a
        ''' 200 ms pause. Exceptions from the editor are shown in a message box instead of being
        ''' passed on.
        ''' </summary>
        Private Sub SetMode(wrapper As ResourceWrapper)
            Dim modeEditor As New UIPlatforms.NeuronChip.ModeEditor()

            modeEditor.ResourceName = wrapper.Name
            modeEditor.ResourceIndex = wrapper.Index
            modeEditor.ResourceType = wrapper.ResourceType
            modeEditor.Application = Me.Application
            modeEditor.ResourceFormat = wrapper.Resource.ResourceFormat
            modeEditor.Field = CType(wrapper.Resource, Model.Configuration.NeuronChip.IModifyValue)

            Try
                modeEditor.ShowDialog()
                modeEditor.Dispose()
                If (modeEditor.DialogResult = DialogResult.OK) Then

                    System.Threading.Thread.Sleep(200)

                    Me.RefreshSelectedResources()

                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Opens the input configuration dialog modally, bound directly to the row's resource, and
        ''' disposes it on close.
        ''' </summary>
        Private Sub ConfigureInput(wrapper As ResourceWrapper)
            Dim dlgHardwareInput As New UIPlatforms.NeuronChip.HardwareInputConfiguration() With {
                .UIPlatform = CType(Me.Application.UIPlatform, UIPlatforms.NeuronChip.NeuronChipUIPlatform),
                .Resource = CType(wrapper.Resource, Model.Configuration.NeuronChip.NeuronChipHardwareInput)
            }
            dlgHardwareInput.ShowDialog()

            dlgHardwareInput.Dispose()
        End Sub

        Private Sub ConfigureOutput(wrapper As ResourceWrapper)
            Dim resource As ConfigurableResource = CType(wrapper.Resource, ConfigurableResource)

            ' Signal type 5 is the code labelled "Floating" in OnGetHardwareIOType.
            If CType(resource, Model.Configuration.NeuronChip.NeuronChipHardwareOutput).SignalType.Value = 5 Then ' Floating
                ' Lists all floating resources and opens a dialog for each one whose open or close
                ' output index equals this output's index. Normally that is one pair, but every
                ' match gets its own dialog in turn.
                Dim fios As List(Of Model.Configuration.ResourceUsageInfo) = Me.ResourceManager.GetResources(GetType(Model.Configuration.NeuronChip.NeuronChipFloatingOutput), True)
                For Each fio As Model.Configuration.NeuronChip.NeuronChipFloatingOutput In fios
                    If fio.OpenOutput.Value = resource.Index Or fio.CloseOutput.Value = resource.Index Then
                        Dim fioForm As New UIPlatforms.NeuronChip.FloatingHardwareOutputConfiguration() With {
                            .Resource = fio,
                            .UIPlatform = CType(Me.Application.UIPlatform, UIPlatforms.NeuronChip.NeuronChipUIPlatform)
                        }
                        fioForm.ShowDialog()
                        fioForm.Dispose()
                    End If
                Next
            Else
                ' For outputs that are not floating, a PWM period resource is created inactive at
                ' index 0 and attached to the output before the dialog opens, so the dialog can
                ' reach it through PwmPeriodResource.
                Dim pwmPeriod As Model.Configuration.NeuronChip.NeuronChipHardwareOutputPwm = CType(Me.ResourceManager.CreateInactiveResource(GetType(Model.Configuration.NeuronChip.NeuronChipHardwareOutputPwm), 0), Model.Configuration.NeuronChip.NeuronChipHardwareOutputPwm)
                If pwmPeriod Is Nothing Then
                    Me.Application.ProjectManager.Project.ResourceManager.AddResourceInfo(pwmPeriod)
                End If

                CType(resource, Model.Configuration.NeuronChip.NeuronChipHardwareOutput).PwmPeriodResource = pwmPeriod

                Dim portCfgForm As New UIPlatforms.NeuronChip.HardwareOutputConfiguration() With {
                    .Resource = CType(resource, Model.Configuration.NeuronChip.NeuronChipHardwareOutput),
                    .UIPlatform = CType(Me.Application.UIPlatform, UIPlatforms.NeuronChip.NeuronChipUIPlatform)
                }

                portCfgForm.ShowDialog()
                portCfgForm.Dispose()
            End If
        End Sub

        Protected Overrides Sub UpdateContextMenuToolsVisibility()
            ' Both items are shown only when exactly one row is selected, which keeps index 0
            ' valid in OnContextMenuToolClicked. The base method then sets visibility for its own
            ' items.
            GetContextMenuItem("Configure").SharedProps.Visible = (Me.SelectedRows.Count = 1)
            GetContextMenuItem("SetMode").SharedProps.Visible = (Me.SelectedRows.Count = 1)
            MyBase.UpdateContextMenuToolsVisibility()
        End Sub
    End Class
End Namespace
