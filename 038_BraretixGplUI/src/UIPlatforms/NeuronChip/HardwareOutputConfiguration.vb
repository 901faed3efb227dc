' A dialog edits one hardware output resource of a NeuronChip device and pushes the result to the
' device. On load it titles itself from the resource index, listens for changes to the resource's
' signal type, binds the resource to objPanel and lays out the editors. Each signal type change
' lays them out again. OK saves the panel, sends the configuration asynchronously and flags the
' project as changed. Closing cancels the panel and drops the listener. Resource and UIPlatform
' must be set before the form loads, because Load and the enum filter read them without checks.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Configuration.ProtocolRules
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Shared.Properties
Imports Braretix.Shared.UI

Namespace UIPlatforms.NeuronChip
Public Class HardwareOutputConfiguration

    Private m_Resource As NeuronChipHardwareOutput
    Public Property Resource() As NeuronChipHardwareOutput
        Get
            Return m_Resource
        End Get
        Set(ByVal value As NeuronChipHardwareOutput)
            m_Resource = value
        End Set
    End Property

    Private m_UIPlatform As NeuronChipUIPlatform
    Public Property UIPlatform() As NeuronChipUIPlatform
        Get
            Return Me.m_UIPlatform
        End Get
        Set(ByVal value As NeuronChipUIPlatform)
            Me.m_UIPlatform = value
        End Set
    End Property

    ''' <summary>
    ''' Positions of the per-type support flags inside the device's output-signal-types property.
    ''' The order runs opposite to the signal type codes: code 1 maps to node 15 and code 4 maps to
    ''' node 12.
    ''' </summary>
    Private Enum NodeIndex As Integer
        Analog_4_20mA = 12
        Analog_0_10V = 13
        PWM = 14
        Digital = 15
    End Enum

#Region " Form Management "
    ''' <summary>
    ''' Index is zero-based, so Index 0 gives the title "Hardware Output 1 Configuration".
    ''' </summary>
    Private Sub HardwareInputConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        Me.Height = 250

        Me.Text = "Hardware Output " & (m_Resource.Index + 1) & " Configuration"

        ' This subscription must be removed in FormClosed, since the handler keeps the form
        ' reachable from the resource.
        AddHandler DirectCast(m_Resource.SignalType, ConfigurationProperty).RootFieldNode.ValueChanged, AddressOf OnSignalTypeChanged

        Me.objPanel.ObjectToBind = Me.m_Resource

        InitializeScreen()
    End Sub

    Private Sub HardwareInputConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' This runs on every close path, including after OK has already saved.
        Me.objPanel.Cancel()

        'Remove handler
        RemoveHandler DirectCast(m_Resource.SignalType, ConfigurationProperty).RootFieldNode.ValueChanged, AddressOf OnSignalTypeChanged
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' While the panel reports an error, OK does nothing and the dialog stays open.
        If ((Not (Me.objPanel.IsInError))) Then
            Try
                Me.Cursor = Cursors.WaitCursor

                ' Any exception from saving, sending or notifying skips the close below, so the
                ' user sees a message and can retry.
                objPanel.Save()

                ' Send the request to the device
                Me.m_Resource.ConfigureDeviceAsync(Me.m_Resource.DevicePlatform)

                ' Notify that the project has changed
                Me.m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Catch configEx As InvalidConfigurationException
                ' Configuration errors show their own message. Any other error is wrapped in the
                ' general configuration error text.
                MessageBox.Show(configEx.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, vbCrLf & ex.Message), [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnSignalTypeChanged(ByVal sender As Object, ByVal e As EventArgs)
        InitializeScreen()
    End Sub

    Private Sub InitializeScreen()
        ' The first raw byte of the signal type drives the layout. Code 0 hides GroupBox1, code 1
        ' hides the min and max editors, and code 2 also shows the PWM period. For example, code 3
        ' shows the group and min/max in volts but hides the period.
        Me.vePwmPeriod.ProgrammerVisible = (DirectCast(m_Resource.SignalType, ConfigurationProperty).RawValue(0) = 2)
        Me.vePwmPeriod.CustomUnits = "seconds"
        Me.GroupBox1.ProgrammerVisible = ((DirectCast(m_Resource.SignalType, ConfigurationProperty).RawValue(0)) <> 0)

        Me.veMaxValue.ProgrammerVisible = ((DirectCast(m_Resource.SignalType, ConfigurationProperty).RawValue(0) <> 1))
        Me.veMinValue.ProgrammerVisible = Me.veMaxValue.ProgrammerVisible

        ' Codes other than 2 to 4 leave the min and max editors with whatever scaling and range
        ' they last had.
        Select Case DirectCast(m_Resource.SignalType, ConfigurationProperty).RawValue(0)
            Case 2 ' PWM
                SetRangesForEditor(veMaxValue, 0.1, "0.##", 0, 100, "%")
                SetRangesForEditor(veMinValue, 0.1, "0.##", 0, 100, "%")
            Case 3 ' 0-10V
                SetRangesForEditor(veMaxValue, 0.01, "0.##", 0, 10, "Volts")
                SetRangesForEditor(veMinValue, 0.01, "0.##", 0, 10, "Volts")
            Case 4 ' 4-20mA.
                SetRangesForEditor(veMaxValue, 0.02, "0.##", 0, 20, "milliAmperes")
                SetRangesForEditor(veMinValue, 0.02, "0.##", 0, 20, "milliAmperes")
            Case Else
                ' Nothing to do
        End Select
    End Sub

    ''' <summary>
    ''' The limits are whole numbers in the displayed units, and the "0.##" format shows at most two
    ''' decimals.
    ''' </summary>
    Private Sub SetRangesForEditor(ByVal editor As Braretix.Network.Win.Lon.ValueEditor, ByVal scaling As Double, ByVal format As String, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal units As String)
        editor.NumericScaling = scaling
        editor.NumericFormat = format

        editor.MinimumValue = minValue
        editor.MaximumValue = maxValue

        editor.CustomUnits = units
    End Sub

    Private Sub veSignalType_AddingEnumMember(ByVal sender As Object, ByVal e As Network.Win.Lon.AddingEnumMemberEventArgs) Handles veSignalType.AddingEnumMember
        Dim hwOutputTypeProperty As IConfigurationProperty
        ' The query picks the device object HwOutput{n}, where n is one-based (Index 0 becomes
        ' HwOutput1), and the property whose TypeIndex is the platform's output-signal-types
        ' index.
        hwOutputTypeProperty = CType(DirectCast(m_UIPlatform.Application.DevicePlatform, NeuronChipPlatform).Device.GetEntityFromQuery(String.Format("LonMarkObjects:ProgrammaticName=HwOutput{0}/ConfigurationProperties:TypeIndex={1}", m_Resource.Index + 1, NeuronChipPlatform.PlatformInformation.OutputSignalTypesTypeIndex)), IConfigurationProperty)

        ' Each candidate code is kept only when its support node in the device property is
        ' nonzero; setting Cancel removes it from the list. Codes outside 1 to 4 are always kept.
        Select Case e.Item.NumericValue
            Case 1 ' Digital
                If hwOutputTypeProperty.RootFieldNode.Nodes(NodeIndex.Digital).Value = 0 Then
                    e.Cancel = True
                End If
            Case 2 ' PWM
                If hwOutputTypeProperty.RootFieldNode.Nodes(NodeIndex.PWM).Value = 0 Then
                    e.Cancel = True
                End If
            Case 3 ' Analog 0-10V
                If hwOutputTypeProperty.RootFieldNode.Nodes(NodeIndex.Analog_0_10V).Value = 0 Then
                    e.Cancel = True
                End If
            Case 4 ' Analog 4-20mA
                If hwOutputTypeProperty.RootFieldNode.Nodes(NodeIndex.Analog_4_20mA).Value = 0 Then
                    e.Cancel = True
                End If
            Case Else
                ' Nothing to do
        End Select
    End Sub

#End Region

End Class
End Namespace
