' A modal dialog for editing one hardware input resource. It displays fields according to the
' input's signal interpretation and sets the limits of the input range editors according to its
' signal type. On Load it binds the panel to the resource, subscribes to ValueChanged on the
' interpretation and signal-type root field nodes, and draws the first layout; later changes to
' either value rerun the matching helper. OK saves the resource, pushes it to the device, notifies
' the project and closes. Every close, OK included, calls Cancel on the resource and removes both
' handlers. Resource and UIPlatform must be assigned before the form is shown.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.NeuronChip
Public Class HardwareInputConfiguration

#Region " Member Fields "
    ''' <summary>
    ''' The resource being edited and shared with the translation table dialog. Load dereferences it
    ''' without a check, so it must be set before Show or ShowDialog.
    ''' </summary>
    Private m_Resource As NeuronChipHardwareInput
    ''' <summary>
    ''' Used only on OK, to reach the current project and raise its change notification.
    ''' </summary>
    Private m_UIPlatform As NeuronChipUIPlatform
#End Region


#Region " Properties "
    Public Property Resource() As NeuronChipHardwareInput
        Get
            Return Me.m_Resource
        End Get
        Set(ByVal value As NeuronChipHardwareInput)
            Me.m_Resource = value
        End Set
    End Property

    Public Property UIPlatform() As NeuronChipUIPlatform
        Get
            Return Me.m_UIPlatform
        End Get
        Set(ByVal value As NeuronChipUIPlatform)
            Me.m_UIPlatform = value
        End Set
    End Property
#End Region


#Region " Form Event Handlers "
    ''' <summary>
    ''' Load runs once per form instance, so the subscriptions added here are paired with the
    ''' removals in FormClosed.
    ''' </summary>
    Private Sub HardwareInputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        Me.Height = 325
        ' In VB, + binds tighter than &, so the sum is computed first: Index 0 gives "Hardware
        ' Input 1 Configuration".
        Me.Text = "Hardware Input " & Me.m_Resource.Index + 1 & " Configuration"

        ' These events belong to the resource, which outlives the form. Without the RemoveHandler
        ' calls in FormClosed, a closed form would still be referenced and would keep reacting to
        ' changes.
        AddHandler Me.m_Resource.SignalInterpretation.RootFieldNode.ValueChanged, AddressOf Me.OnSignalInterpretationChanged
        AddHandler Me.m_Resource.SignalType.RootFieldNode.ValueChanged, AddressOf Me.OnSignalTypeChanged
        ' Binding the panel lets objPanel.IsInError report validation errors when OK is clicked.
        Me.objPanel.ObjectToBind = m_Resource
        ' ValueChanged fires only on later edits, so the initial layout and ranges are applied
        ' here explicitly.
        Me.DisplayInterfaceForSignalInterpretation()
        Me.ConfigureRangesFromSignalType()
    End Sub

    Private Sub HardwareInputConfiguration_FormClosed(ByVal sender As Object, _
                                                    ByVal e As System.Windows.Forms.FormClosedEventArgs) _
                                                    Handles Me.FormClosed
        ' This runs on every close path, including after OK has already called Save.
        Me.m_Resource.Cancel()
        RemoveHandler Me.m_Resource.SignalInterpretation.RootFieldNode.ValueChanged, AddressOf Me.OnSignalInterpretationChanged
        RemoveHandler Me.m_Resource.SignalType.RootFieldNode.ValueChanged, AddressOf Me.OnSignalTypeChanged
    End Sub
#End Region


#Region " Control Event Handlers "
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' If the bound panel reports an error, the click does nothing and the dialog stays open.
        If Not Me.objPanel.IsInError Then
            Try
                Me.Cursor = Cursors.WaitCursor
                ' Only Linear, Trans_table and STD_thermistor show veUseFilter, so any other
                ' interpretation has the filter cleared before saving. For example, Digital (raw
                ' value 3) is not in the list, so UseFilter becomes 0.
                If (Not Me.IsInRange(Me.m_Resource.SignalInterpretation.RawValue(0), _
                                    SignalTInterpretation.Linear, _
                                    SignalTInterpretation.Trans_table, _
                                    SignalTInterpretation.STD_thermistor)) Then

                    Me.m_Resource.UseFilter.Value = 0
                End If

                ' The order is save, configure the device, notify the project, then close. If Save
                ' or the device call throws, the later steps are skipped and the dialog stays open
                ' after the message box.
                Me.m_Resource.Save()
                Me.m_Resource.ConfigureDeviceAsync(Me.m_Resource.DevicePlatform)
                Me.m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Catch confEx As InvalidConfigurationException
                MessageBox.Show(confEx.Message, _
                                ApplicationInformation.ApplicationName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, _
                                              ControlChars.NewLine & ex.Message), _
                                ApplicationInformation.ApplicationName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Restores the cursor whether the save succeeded or failed.
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closing raises FormClosed, which cancels pending edits on the resource.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs for each candidate entry of the signal-type editor. For Digital, STD_thermistor and
    ''' Setpoint_Offset, it cancels every entry whose NumericValue is above 0, so only entries at 0
    ''' or below remain. OnSignalInterpretationChanged reloads veSignalType so that the editor
    ''' reloads after this rule changes.
    ''' </summary>
    Private Sub veSignalType_AddingEnumMember(ByVal sender As Object, ByVal e As Network.Win.Lon.AddingEnumMemberEventArgs) Handles veSignalType.AddingEnumMember
        ' The first raw value is compared against the numeric values of the SignalTInterpretation
        ' enum.
        Dim SignalInterpValue As Integer = Me.m_Resource.SignalInterpretation.RawValue(0)
        If (SignalInterpValue = SignalTInterpretation.Digital OrElse _
            SignalInterpValue = SignalTInterpretation.STD_thermistor OrElse _
            SignalInterpValue = SignalTInterpretation.Setpoint_Offset) Then

            'Only 0V, 0mA and Disconnected are supported for theses interpretations
            If (e.Item.NumericValue > 0) Then e.Cancel = True
        End If
    End Sub

    Private Sub btnTransTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransTable.Click
        ' The child dialog receives the same resource object, so its edits act on the resource
        ' this form saves or cancels.
        Dim transTableDlg As New TranstableConfiguration()
        transTableDlg.Resource = Me.m_Resource
        transTableDlg.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' explicitly.
        transTableDlg.Dispose()
    End Sub

    Private Sub rbtnNormalDigital_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.m_Resource IsNot Nothing Then
            Me.DisplayInterfaceForSignalInterpretation()
        End If
    End Sub

    ''' <summary>
    ''' The input-type checkbox changes what the Digital layout shows, so the full layout is rebuilt
    ''' whenever it toggles.
    ''' </summary>
    Private Sub bfeInputType_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bfeInputType.CheckedChanged
        If Me.m_Resource IsNot Nothing Then
            Me.DisplayInterfaceForSignalInterpretation()
        End If
    End Sub

    Private Sub bfeReverse_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bfeReverse.CheckedChanged
        If Me.m_Resource IsNot Nothing Then
            Me.DisplayInterfaceForSignalInterpretation()
        End If
    End Sub
#End Region


#Region " Configuration Property Changed Handlers "
    ''' <summary>
    ''' Rebuilds the layout and then reloads the signal-type editor so its AddingEnumMember filter
    ''' is applied for the new interpretation.
    ''' </summary>
    Private Sub OnSignalInterpretationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DisplayInterfaceForSignalInterpretation()
        Me.veSignalType.ReloadValue()
    End Sub

    Private Sub OnSignalTypeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ConfigureRangesFromSignalType()
    End Sub

#End Region


#Region " Helper Methods "
    ''' <summary>
    ''' Maps signal type 0, 1 and 2 to units, scaling, format and limits, and gives the min and max
    ''' input editors identical settings. Any other value leaves both editors as they were. For
    ''' example, type 2 sets milliAmps with limits 4 to 20 and format "0.##".
    ''' </summary>
    Private Sub ConfigureRangesFromSignalType()
        Dim SignalTypeValue As Integer = Me.m_Resource.SignalType.RawValue(0)
        Select Case (SignalTypeValue)
            Case 0 ' Resistance:
                Me.SetRangesForEditor(Me.veInputMin, 0.001, "0", 0, 650, "kOhms")
                Me.SetRangesForEditor(Me.veInputMax, 0.001, "0", 0, 650, "kOhms")
            Case 1 ' Voltage:
                Me.SetRangesForEditor(Me.veInputMin, 0.01, "0.##", 0, 10, "Volts")
                Me.SetRangesForEditor(Me.veInputMax, 0.01, "0.##", 0, 10, "Volts")
            Case 2 ' Current:
                Me.SetRangesForEditor(Me.veInputMin, 0.01, "0.##", 4, 20, "milliAmps")
                Me.SetRangesForEditor(Me.veInputMax, 0.01, "0.##", 4, 20, "milliAmps")
        End Select
    End Sub

    ''' <summary>
    ''' Applies the five settings in a fixed order. Because minValue and maxValue are Integers,
    ''' limits can only be whole numbers such as 4 and 20.
    ''' </summary>
    Private Sub SetRangesForEditor(ByVal editor As Network.Win.Lon.ValueEditor, _
                                    ByVal scaling As Double, _
                                    ByVal format As String, _
                                    ByVal minValue As Integer, _
                                    ByVal maxValue As Integer, _
                                    ByVal customUnits As String)
        editor.CustomUnits = customUnits
        editor.NumericScaling = scaling
        editor.NumericFormat = format
        editor.MinimumValue = minValue
        editor.MaximumValue = maxValue
    End Sub


    ''' <summary>
    ''' SuspendLayout and ResumeLayout batch the many visibility changes below into a single layout
    ''' pass. Any value above 6 falls into Case Else and gets the disconnected layout, but GroupBox1
    ''' stays visible because the value is above 0. For example, raw value 7 leaves the group box
    ''' shown with every field hidden.
    ''' </summary>
    Private Sub DisplayInterfaceForSignalInterpretation()
        Dim SignalInterpretationValue As Integer = Me.m_Resource.SignalInterpretation.RawValue(0)
        Me.SuspendLayout()

        'Hide the whole screen in 'disconnected' mode
        Me.GroupBox1.ProgrammerVisible = SignalInterpretationValue > 0

        Select Case (SignalInterpretationValue)
            Case SignalTInterpretation.Linear
                Me.DisplayInterfaceForLinear()

            Case SignalTInterpretation.Trans_table
                Me.DisplayInterfaceForTransTable()

            Case SignalTInterpretation.Digital
                Me.DisplayInterfaceForDigital()

            Case SignalTInterpretation.multi_level
                Me.DisplayInterfaceForMultiLeVel()

            Case SignalTInterpretation.STD_thermistor
                Me.DisplayInterfaceForThermistor()

            Case SignalTInterpretation.Setpoint_Offset
                Me.DisplayInterfaceForSetpointOffset()

            Case Else 'disconnected
                Me.DisplayInterfaceForDisconnected()
        End Select

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Each layout helper sets the visibility of the same twelve controls, so the result never
    ''' depends on the previous layout. A new control must be handled in every helper.
    ''' </summary>
    Private Sub DisplayInterfaceForDisconnected()
        Me.veOffset.ProgrammerVisible = False
        Me.veMinValue.ProgrammerVisible = False
        Me.veMaxValue.ProgrammerVisible = False
        Me.veInputMin.ProgrammerVisible = False
        Me.veInputMax.ProgrammerVisible = False
        Me.veThermistorType.ProgrammerVisible = False
        Me.pnlTransTable.ProgrammerVisible = False
        Me.pnlDigitalType.ProgrammerVisible = False
        Me.veUseFilter.ProgrammerVisible = False
        Me.veRisingIncrement.ProgrammerVisible = False
        Me.veFallingIncrement.ProgrammerVisible = False
        Me.bfeReverse.ProgrammerVisible = False
    End Sub

    ''' <summary>
    ''' Linear shows an unscaled-unit offset, min and max output values over the full Integer range,
    ''' the input range editors and the filter option.
    ''' </summary>
    Private Sub DisplayInterfaceForLinear()
        Me.veOffset.ProgrammerVisible = True
        Me.veOffset.UnitsVisible = False
        Me.veOffset.NumericScaling = 0.01
        ' The format is changed before ReloadValue so the editor reads the value under the new
        ' format.
        Me.m_Resource.Offset.ChangeFormat(New Network.Data.Lon.TypeFormatInfo(Network.Data.Lon.Drf.NodeType.UnsignedShort))
        Me.veOffset.ReloadValue()

        Me.veMinValue.FieldName = "Min value:"
        Me.veMinValue.ProgrammerVisible = True
        Me.veMinValue.MinimumValue = Integer.MinValue
        Me.veMinValue.MaximumValue = Integer.MaxValue
        Me.veMinValue.UnitsVisible = False
        ' The Digital layout sets this left margin to 22, so each layout resets it to 3
        ' explicitly.
        Me.veMinValue.Margin = New System.Windows.Forms.Padding(3, Me.veMinValue.Margin.Top, _
                                                                Me.veMinValue.Margin.Right, _
                                                                Me.veMinValue.Margin.Bottom)
        Me.m_Resource.MinValue.ChangeFormat(New Network.Data.Lon.TypeFormatInfo(Network.Data.Lon.Drf.NodeType.SignedLong))
        Me.veMinValue.ReloadValue()

        Me.veMaxValue.FieldName = "Max value:"
        Me.veMaxValue.ProgrammerVisible = True
        Me.veMaxValue.MinimumValue = Integer.MinValue
        Me.veMaxValue.MaximumValue = Integer.MaxValue
        Me.veMaxValue.UnitsVisible = False
        Me.veMaxValue.Margin = New System.Windows.Forms.Padding(3, Me.veMaxValue.Margin.Top, _
                                                                Me.veMaxValue.Margin.Right, _
                                                                Me.veMaxValue.Margin.Bottom)
        Me.m_Resource.MaxValue.ChangeFormat(New Network.Data.Lon.TypeFormatInfo(Network.Data.Lon.Drf.NodeType.SignedLong))
        Me.veMaxValue.ReloadValue()

        Me.veInputMin.ProgrammerVisible = True
        Me.veInputMax.ProgrammerVisible = True
        ' The input editors become visible here and their limits may have been changed by
        ' ConfigureRangesFromSignalType, so their current values are re-checked.
        Me.veInputMin.ValidateValue()
        Me.veInputMax.ValidateValue()

        Me.veThermistorType.ProgrammerVisible = False
        Me.pnlTransTable.ProgrammerVisible = False
        Me.pnlDigitalType.ProgrammerVisible = False
        Me.veUseFilter.ProgrammerVisible = True

        Me.veRisingIncrement.ProgrammerVisible = False
        Me.veFallingIncrement.ProgrammerVisible = False
        Me.bfeReverse.ProgrammerVisible = False
    End Sub


    ''' <summary>
    ''' Shows the same offset setup as Linear, plus the translation table panel and the filter,
    ''' while hiding the min, max and input range editors.
    ''' </summary>
    Private Sub DisplayInterfaceForTransTable()
        Me.veOffset.ProgrammerVisible = True
        Me.veOffset.UnitsVisible = False
        Me.veOffset.NumericScaling = 0.01
        Me.m_Resource.Offset.ChangeFormat(New Network.Data.Lon.TypeFormatInfo(Network.Data.Lon.Drf.NodeType.UnsignedShort))
        Me.veOffset.ReloadValue()

        Me.veMinValue.ProgrammerVisible = False
        Me.veMaxValue.ProgrammerVisible = False
        Me.veInputMin.ProgrammerVisible = False
        Me.veInputMax.ProgrammerVisible = False

        Me.veThermistorType.ProgrammerVisible = False
        Me.pnlTransTable.ProgrammerVisible = True
        Me.pnlDigitalType.ProgrammerVisible = False
        Me.veUseFilter.ProgrammerVisible = True

        Me.veRisingIncrement.ProgrammerVisible = False
        Me.veFallingIncrement.ProgrammerVisible = False
        Me.bfeReverse.ProgrammerVisible = False
    End Sub

    ''' <summary>
    ''' bfeInputType.Checked chooses between two mutually exclusive sets: when checked, the OFF and
    ''' ON values and Reverse are shown; when unchecked, the rising and falling increments are
    ''' shown. The min and max editors are relabelled here and relabelled back by the Linear,
    ''' Thermistor and Setpoint layouts.
    ''' </summary>
    Private Sub DisplayInterfaceForDigital()
        Me.veOffset.ProgrammerVisible = False

        Me.veMinValue.FieldName = "OFF value:"
        Me.veMinValue.ProgrammerVisible = Me.bfeInputType.Checked
        Me.veMinValue.MinimumValue = Integer.MinValue
        Me.veMinValue.MaximumValue = Integer.MaxValue
        Me.veMinValue.UnitsVisible = False
        ' A left margin of 22, compared with 3 in the other layouts, shifts the OFF value editor
        ' to the right.
        Me.veMinValue.Margin = New System.Windows.Forms.Padding(22, Me.veMinValue.Margin.Top, _
                                                                Me.veMinValue.Margin.Right, _
                                                                Me.veMinValue.Margin.Bottom)
        Me.m_Resource.MinValue.ChangeFormat(New Network.Data.Lon.TypeFormatInfo(Network.Data.Lon.Drf.NodeType.SignedLong))
        Me.veMinValue.ReloadValue()

        Me.veMaxValue.FieldName = "ON value:"
        Me.veMaxValue.ProgrammerVisible = Me.bfeInputType.Checked
        Me.veMaxValue.MinimumValue = Integer.MinValue
        Me.veMaxValue.MaximumValue = Integer.MaxValue
        Me.veMaxValue.UnitsVisible = False
        Me.veMaxValue.Margin = New System.Windows.Forms.Padding(22, Me.veMaxValue.Margin.Top, _
                                                                Me.veMaxValue.Margin.Right, _
                                                                Me.veMaxValue.Margin.Bottom)

        Me.m_Resource.MaxValue.ChangeFormat(New Network.Data.Lon.TypeFormatInfo(Network.Data.Lon.Drf.NodeType.SignedLong))
        Me.veMaxValue.ReloadValue()

        Me.veInputMin.ProgrammerVisible = False
        Me.veInputMax.ProgrammerVisible = False
        Me.veThermistorType.ProgrammerVisible = False
        Me.pnlTransTable.ProgrammerVisible = False
        Me.pnlDigitalType.ProgrammerVisible = True
        Me.veUseFilter.ProgrammerVisible = False

        ' Shares the checkbox test with the OFF and ON editors, negated, so exactly one of the two
        ' sets is visible.
        Me.veRisingIncrement.ProgrammerVisible = Not Me.bfeInputType.Checked
        Me.veRisingIncrement.MinimumValue = Integer.MinValue
        Me.veRisingIncrement.MaximumValue = Integer.MaxValue
        Me.veRisingIncrement.ReloadValue()

        Me.veFallingIncrement.ProgrammerVisible = Not Me.bfeInputType.Checked
        Me.veFallingIncrement.MinimumValue = Integer.MinValue
        Me.veFallingIncrement.MaximumValue = Integer.MaxValue
        Me.veFallingIncrement.ReloadValue()

        Me.bfeReverse.ProgrammerVisible = Me.bfeInputType.Checked

    End Sub


    ''' <summary>
    ''' Multi-level reuses the translation table panel and hides everything else. Because the filter
    ''' is hidden, OK forces UseFilter to 0.
    ''' </summary>
    Private Sub DisplayInterfaceForMultiLeVel()
        Me.veOffset.ProgrammerVisible = False
        Me.veMinValue.ProgrammerVisible = False
        Me.veMaxValue.ProgrammerVisible = False
        Me.veInputMin.ProgrammerVisible = False
        Me.veInputMax.ProgrammerVisible = False
        Me.veThermistorType.ProgrammerVisible = False
        Me.pnlTransTable.ProgrammerVisible = True
        Me.pnlDigitalType.ProgrammerVisible = False
        Me.veUseFilter.ProgrammerVisible = False

        Me.veRisingIncrement.ProgrammerVisible = False
        Me.veFallingIncrement.ProgrammerVisible = False
        Me.bfeReverse.ProgrammerVisible = False
    End Sub

    ''' <summary>
    ''' Switches the offset to a temperature-difference format and the min and max values to a
    ''' temperature format, with units shown and scaling 1. All three are reloaded only after the
    ''' measurement system has been applied, so they display in the project's system.
    ''' </summary>
    Private Sub DisplayInterfaceForThermistor()
        Me.veOffset.ProgrammerVisible = True
        Me.veOffset.UnitsVisible = True
        Me.veOffset.NumericScaling = 1
        Me.m_Resource.Offset.ChangeFormat(New Network.Data.Lon.TypeFormatInfo("SNVT_temp_diff_p"))

        Me.veMinValue.FieldName = "Min value:"
        Me.veMinValue.ProgrammerVisible = True
        Me.veMinValue.UnitsVisible = True
        Me.veMinValue.Margin = New System.Windows.Forms.Padding(3, Me.veMinValue.Margin.Top, _
                                                                Me.veMinValue.Margin.Right, _
                                                                Me.veMinValue.Margin.Bottom)
        ' Both the min and max values are limited to -40 through 150 in this layout.
        Me.veMinValue.MinimumValue = -40
        Me.veMinValue.MaximumValue = 150
        Me.m_Resource.MinValue.ChangeFormat(New Network.Data.Lon.TypeFormatInfo("SNVT_temp_p"))

        Me.veMaxValue.FieldName = "Max value:"
        Me.veMaxValue.ProgrammerVisible = True
        Me.veMaxValue.UnitsVisible = True
        Me.veMaxValue.Margin = New System.Windows.Forms.Padding(3, Me.veMaxValue.Margin.Top, _
                                                                Me.veMaxValue.Margin.Right, _
                                                                Me.veMaxValue.Margin.Bottom)
        Me.veMaxValue.MinimumValue = -40
        Me.veMaxValue.MaximumValue = 150
        Me.m_Resource.MaxValue.ChangeFormat(New Network.Data.Lon.TypeFormatInfo("SNVT_temp_p"))

        ' Called after every format change and before the reloads. Moving it after ReloadValue
        ' would show values in the old system.
        Me.m_Resource.ChangeMeasurementSystem(Me.m_Resource.ResourceManager.Project.MeasurementSystem)

        Me.veOffset.ReloadValue()
        Me.veMinValue.ReloadValue()
        Me.veMaxValue.ReloadValue()

        Me.veInputMin.ProgrammerVisible = False
        Me.veInputMax.ProgrammerVisible = False
        Me.veThermistorType.ProgrammerVisible = True
        Me.pnlTransTable.ProgrammerVisible = False
        Me.pnlDigitalType.ProgrammerVisible = False
        Me.veUseFilter.ProgrammerVisible = True
        Me.veRisingIncrement.ProgrammerVisible = False
        Me.veFallingIncrement.ProgrammerVisible = False
        Me.bfeReverse.ProgrammerVisible = False
    End Sub

    ''' <summary>
    ''' Setpoint offset keeps the min value at or below 0 and the max value at or above 0, both as
    ''' temperature differences, while hiding the offset and filter. For example, the min editor
    ''' accepts -5 but rejects 1.
    ''' </summary>
    Private Sub DisplayInterfaceForSetpointOffset()
        Me.veOffset.ProgrammerVisible = False
        Me.veMinValue.FieldName = "Min value:"
        Me.veMinValue.ProgrammerVisible = True
        Me.veMinValue.MinimumValue = Integer.MinValue
        Me.veMinValue.MaximumValue = 0
        Me.veMinValue.UnitsVisible = True
        Me.veMinValue.Margin = New System.Windows.Forms.Padding(3, Me.veMinValue.Margin.Top, _
                                                                Me.veMinValue.Margin.Right, _
                                                                Me.veMinValue.Margin.Bottom)
        Me.m_Resource.MinValue.ChangeFormat(New Network.Data.Lon.TypeFormatInfo("SNVT_temp_diff_p"))

        Me.veMaxValue.FieldName = "Max value:"
        Me.veMaxValue.ProgrammerVisible = True
        Me.veMaxValue.MinimumValue = 0
        Me.veMaxValue.MaximumValue = Integer.MaxValue
        Me.veMaxValue.UnitsVisible = True
        Me.veMaxValue.Margin = New System.Windows.Forms.Padding(3, Me.veMaxValue.Margin.Top, _
                                                                Me.veMaxValue.Margin.Right, _
                                                                Me.veMaxValue.Margin.Bottom)
        Me.m_Resource.MaxValue.ChangeFormat(New Network.Data.Lon.TypeFormatInfo("SNVT_temp_diff_p"))

        Me.m_Resource.ChangeMeasurementSystem(Me.m_Resource.ResourceManager.Project.MeasurementSystem)

        Me.veMinValue.ReloadValue()
        Me.veMaxValue.ReloadValue()

        ' The input range editors stay visible here, using the limits set by
        ' ConfigureRangesFromSignalType.
        Me.veInputMin.ProgrammerVisible = True
        Me.veInputMax.ProgrammerVisible = True
        Me.veThermistorType.ProgrammerVisible = False
        Me.pnlTransTable.ProgrammerVisible = False
        Me.pnlDigitalType.ProgrammerVisible = False
        Me.veUseFilter.ProgrammerVisible = False
        Me.veRisingIncrement.ProgrammerVisible = False
        Me.veFallingIncrement.ProgrammerVisible = False
        Me.bfeReverse.ProgrammerVisible = False
    End Sub

    ''' <summary>
    ''' Returns True on the first member equal to value, and False for an empty list. The = between
    ''' two Object values is resolved at run time, so an Integer raw value matches an enum member
    ''' with the same number: raw value 5 matches STD_thermistor.
    ''' </summary>
    Private Function IsInRange(ByVal value As Object, ByVal ParamArray range As Object()) As Boolean
        For Each member As Object In range
            If (member = value) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

    ''' <summary>
    ''' The members take the implicit values 0 through 6 and are compared with RawValue(0).
    ''' Reordering or inserting a member would shift every later value and break that mapping.
    ''' </summary>
    Private Enum SignalTInterpretation
        Disconnected = 0
        Linear
        Trans_table
        Digital
        multi_level
        STD_thermistor
        Setpoint_Offset
    End Enum

End Class
End Namespace
