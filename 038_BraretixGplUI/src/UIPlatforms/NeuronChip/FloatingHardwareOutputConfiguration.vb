' Dialog that binds a floating output resource to a pair of adjacent hardware outputs, one for
' "open" and one for "close", and edits its timing settings. On load it builds an availability map
' of outputs and fills two combo boxes. The combo boxes are kept in step, so picking one side
' limits the other to the chosen output's immediate neighbours. UIPlatform and Resource must both
' be set before the form loads, because initialization reads the output count and the resource's
' current outputs. OK writes the chosen indexes back to the resource, saves it and configures the
' device.
Imports Braretix.Network.Win.Lon
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace UIPlatforms.NeuronChip
Public Class FloatingHardwareOutputConfiguration

    ''' <summary>
    ''' Maps each 0-based hardware output index to whether it may be offered in the combo boxes;
    ''' filled once in InitializeScreen and only read afterwards.
    ''' </summary>
    Private m_UnusedOutputs As New Dictionary(Of Integer, Boolean)
    Private m_NumberOfOutputs As Integer
    ''' <summary>
    ''' -1 means no output is chosen on that side; OK is refused while either index is -1.
    ''' </summary>
    Private m_CloseIndex As Integer = -1
    Private m_OpenIndex As Integer = -1
    Private m_Resource As NeuronChipFloatingOutput
    Private m_UIPlatform As NeuronChipUIPlatform
    ''' <summary>
    ''' Suppresses the SelectedIndexChanged handlers while items are rebuilt or reselected in code,
    ''' so programmatic changes do not re-enter ComboOpenChanged or ComboCloseChanged.
    ''' </summary>
    Private m_Locked As Boolean
    Private m_ResourceManager As ResourceManager


    Public Property UIPlatform() As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(ByVal value As NeuronChipUIPlatform)
            m_UIPlatform = value
            ' InitializeScreen reads indexes 0, 1 and Count - 2, so it needs this count to be at
            ' least two.
            m_NumberOfOutputs = m_UIPlatform.Application.DevicePlatform.GetMaximumNumberOfResource(GetType(NeuronChipHardwareOutput))
        End Set
    End Property

    Public Property Resource() As NeuronChipFloatingOutput
        Get
            Return Me.m_Resource
        End Get
        Set(ByVal value As NeuronChipFloatingOutput)
            Me.m_Resource = value
        End Set
    End Property

    Private Sub HardwareInputConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        Me.Height = 295
        InitializeScreen()
    End Sub

    ''' <summary>
    ''' objPanel.Cancel runs on every close, including after OK has saved.
    ''' </summary>
    Private Sub HardwareInputConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        objPanel.Cancel()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' OK does nothing while the bound panel reports an error or either side is still None.
        If objPanel.IsInError Or m_CloseIndex = -1 Or m_OpenIndex = -1 Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor

            ' The panel bound to the resource is saved first; then the chosen output indexes are
            ' written and the resource is persisted.
            objPanel.Save()
            SaveFloatingResource()

            m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()

            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As InvalidConfigurationException
            MessageBox.Show(ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, vbCrLf & ex.Message), [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub InitializeScreen()

        m_ResourceManager = m_UIPlatform.Application.ProjectManager.Project.ResourceManager

        For i = 0 To m_NumberOfOutputs - 1
            ' An output is a candidate if no other resource uses it or if it is one of this
            ' resource's own outputs. A candidate is accepted only when the field node at index 11
            ' of its signal-type configuration property, queried as HwOutput(i+1), equals 1.
            If Not m_ResourceManager.IsResourceIndexUsed(GetType(NeuronChipHardwareOutput), i) Or (i = m_Resource.CloseOutput.Value Or i = m_Resource.OpenOutput.Value) Then
                m_UnusedOutputs.Add(i, CType(CType(m_UIPlatform.Application.DevicePlatform, NeuronChipPlatform).Device.GetEntityFromQuery(String.Format("LonMarkObjects:ProgrammaticName=HwOutput{0}/ConfigurationProperties:TypeIndex={1}", i + 1, NeuronChipPlatform.PlatformInformation.OutputSignalTypesTypeIndex)), IConfigurationProperty).RootFieldNode.Nodes(11).Value = 1)
            Else
                m_UnusedOutputs.Add(i, False)
            End If
        Next

        ' An output with no available neighbour cannot form an adjacent pair, so it is cleared.
        ' For example, F,T,F at indexes 2,3,4 clears index 3, while T,T keeps both. The first and
        ' last indexes have one neighbour each and are checked below.
        For i = 1 To m_UnusedOutputs.Count - 2
            If Not m_UnusedOutputs.Item(i - 1) And m_UnusedOutputs.Item(i) And Not m_UnusedOutputs.Item(i + 1) Then
                m_UnusedOutputs.Item(i) = False
            End If
        Next

        If m_UnusedOutputs.Item(0) And Not m_UnusedOutputs.Item(1) Then m_UnusedOutputs.Item(0) = False
        If m_UnusedOutputs.Item(m_UnusedOutputs.Count - 1) And Not m_UnusedOutputs.Item(m_UnusedOutputs.Count - 2) Then m_UnusedOutputs.Item(m_UnusedOutputs.Count - 1) = False


        ' Both combo boxes start with every remaining output; lockEvents keeps the Clear and the
        ' None selection from firing the handlers.
        InitCombobox(cboOpen, True)
        InitCombobox(cboClose, True)

        ' Replaying the stored indexes through the handlers selects them and narrows each side, as
        ' if the user had picked them. Example: open 2 limits close to 1 and 3; close 3 then
        ' limits open to 2 and 4, and 2 stays selected.
        ComboOpenChanged(CInt(m_Resource.OpenOutput.Value))
        ComboCloseChanged(CInt(m_Resource.CloseOutput.Value))

        objPanel.ObjectToBind = m_Resource

        ' Pulse on and off times are limited to 0.5–25.5 and drive time to 10–600, each scaled by
        ' 0.1 and shown with up to two decimals.
        SetRangesForEditor(veMinPulseOn, 0.1, "0.##", 0.5, 25.5)
        SetRangesForEditor(veMinPulseOff, 0.1, "0.##", 0.5, 25.5)
        SetRangesForEditor(veDriveTime, 0.1, "0.##", 10, 600)
    End Sub

    Private Sub SetRangesForEditor(ByVal editor As Network.Win.Lon.ValueEditor, ByVal scaling As Double, ByVal format As String, ByVal minValue As Double, ByVal maxValue As Double)
        editor.NumericScaling = scaling
        editor.NumericFormat = format
        editor.MinimumValue = minValue
        editor.MaximumValue = maxValue
    End Sub

    ''' <summary>
    ''' Rebuilds the list as None (-1) plus every available output, labelled with a 1-based number.
    ''' It then restores the previous selection by value, or selects None if nothing was selected.
    ''' lockEvents sets m_Locked only for callers that don't already hold it.
    ''' </summary>
    Private Sub InitCombobox(ByVal combo As ComboBox, ByVal lockEvents As Boolean)
        Dim selectedItem As ValueEditorItem = DirectCast(combo.SelectedItem, ValueEditorItem)

        If lockEvents Then
            m_Locked = True
        End If

        combo.Items.Clear()

        Dim item As ValueEditorItem
        item = New ValueEditorItem(-1, "None")
        combo.Items.Add(item)

        For i = 0 To m_NumberOfOutputs - 1
            If m_UnusedOutputs.Item(i) Then
                item = New ValueEditorItem(i, "HwOutput" & (i + 1))
                combo.Items.Add(item)
            End If
        Next

        If selectedItem IsNot Nothing Then
            SetComboBoxItem(combo, CInt(selectedItem.NumericValue))
        Else
            combo.SelectedIndex = 0
        End If

        If lockEvents Then
            m_Locked = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list as None plus only the available outputs directly on either side of
    ''' numericValue, so the two sides always form an adjacent pair. Example: 3 offers index 2 as
    ''' HwOutput3 and index 4 as HwOutput5. Unlike InitCombobox, it does not fall back to None.
    ''' </summary>
    Private Sub SetCombobox(ByVal combo As ComboBox, ByVal numericValue As Integer)
        Dim selectedItem As ValueEditorItem = DirectCast(combo.SelectedItem, ValueEditorItem)

        combo.Items.Clear()

        Dim item As ValueEditorItem
        item = New ValueEditorItem(-1, "None")
        combo.Items.Add(item)

        ' Index 0 has no lower neighbour, and the upper check stops at the last index.
        If numericValue > 0 Then
            If m_UnusedOutputs.Item(numericValue - 1) Then
                item = New ValueEditorItem(numericValue - 1, "HwOutput" & numericValue)
                combo.Items.Add(item)
            End If
        End If

        If numericValue < m_NumberOfOutputs - 1 Then
            If m_UnusedOutputs.Item(numericValue + 1) Then
                item = New ValueEditorItem(numericValue + 1, "HwOutput" & (numericValue + 2))
                combo.Items.Add(item)
            End If
        End If

        If selectedItem IsNot Nothing Then
            SetComboBoxItem(combo, CInt(selectedItem.NumericValue))
        End If

    End Sub

    ''' <summary>
    ''' Selects the first item with a matching value; if none matches, the selection is left as it
    ''' was.
    ''' </summary>
    Private Sub SetComboBoxItem(ByVal combo As ComboBox, ByVal value As Integer)
        For Each item As ValueEditorItem In combo.Items
            If item.NumericValue = value Then
                combo.SelectedItem = item
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' User changes are passed on only while m_Locked is clear.
    ''' </summary>
    Private Sub cboOpen_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOpen.SelectedIndexChanged
        If m_Locked Then Exit Sub
        Dim selectedItem As ValueEditorItem = DirectCast(cboOpen.SelectedItem, ValueEditorItem)
        ComboOpenChanged(CInt(selectedItem.NumericValue))
    End Sub


    Private Sub cboClose_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboClose.SelectedIndexChanged
        If m_Locked Then Exit Sub
        Dim selectedItem As ValueEditorItem = DirectCast(cboClose.SelectedItem, ValueEditorItem)
        ComboCloseChanged(CInt(selectedItem.NumericValue))
    End Sub

    ''' <summary>
    ''' Choosing None restores both full lists and, if close is set, reselects it and narrows open
    ''' to close's neighbours. Otherwise close is narrowed to the new open output's neighbours.
    ''' ComboCloseChanged mirrors this with the roles swapped.
    ''' </summary>
    Private Sub ComboOpenChanged(ByVal numericValue As Integer)
        m_Locked = True
        m_OpenIndex = numericValue

        If m_OpenIndex = -1 Then
            InitCombobox(cboOpen, False)
            InitCombobox(cboClose, False)
            If m_CloseIndex <> -1 Then
                SetComboBoxItem(cboClose, m_CloseIndex)
                SetCombobox(cboOpen, m_CloseIndex)
            End If
        Else
            SetComboBoxItem(cboOpen, m_OpenIndex)
            SetCombobox(cboClose, m_OpenIndex)
        End If

        ' Settings are editable only once both outputs are chosen.
        pnlSettings.Enabled = IsSettingsEnabled()

        ' The lock is cleared unconditionally, so the handlers are active after InitializeScreen's
        ' replay.
        m_Locked = False
    End Sub


    Private Sub ComboCloseChanged(ByVal numericValue As Integer)
        m_Locked = True
        m_CloseIndex = numericValue

        If m_CloseIndex = -1 Then
            InitCombobox(cboClose, False)
            InitCombobox(cboOpen, False)
            If m_OpenIndex <> -1 Then
                SetComboBoxItem(cboOpen, m_OpenIndex)
                SetCombobox(cboClose, m_OpenIndex)
            End If
        Else
            SetComboBoxItem(cboClose, m_CloseIndex)
            SetCombobox(cboOpen, m_CloseIndex)
        End If

        pnlSettings.Enabled = IsSettingsEnabled()

        m_Locked = False
    End Sub

    Private Function IsSettingsEnabled() As Boolean
        If m_OpenIndex <> -1 And m_CloseIndex <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the chosen indexes into the resource, persists it, then calls ConfigureDeviceAsync
    ''' with the device platform.
    ''' </summary>
    Private Sub SaveFloatingResource()
        m_Resource.CloseOutput.Value = m_CloseIndex
        m_Resource.OpenOutput.Value = m_OpenIndex

        m_Resource.Save()
        m_Resource.ConfigureDeviceAsync(m_UIPlatform.Application.DevicePlatform)
    End Sub


End Class
End Namespace
