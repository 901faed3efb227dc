' Edits a smart sensor module resource in a dialog. On load it fills the module type list, opens
' an update session on the resource, binds the controls to it and mirrors display flag bits into a
' checklist. OK writes the UI back, starts device configuration and marks the project changed.
' Closing the form cancels pending panel and resource edits and ends the update session. Resource
' and UIPlatform must be set before the form loads, because both handlers use them unchecked. The
' checkbox handlers keep the home page flags in line with the display flags, and m_Loading makes
' them ignore changes they cause themselves.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.UI.UIPlatforms.NeuronChip
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.NeuronChip
Partial Public Class SmartSensorModuleConfiguration
    Inherits Network.Win.ObjectForm

#Region " Properties "

    Public Property Resource As NeuronChipSmartSensorModuleResource
        Get
            Return m_Resource
        End Get
        Set(value As NeuronChipSmartSensorModuleResource)
            m_Resource = value
        End Set
    End Property

    Public Property UIPlatform As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(value As NeuronChipUIPlatform)
            m_UIPlatform = value
        End Set
    End Property

#End Region

#Region " Event handlers "

    Private Sub SmartSensorModuleConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()


        ' Fills veModuleType's items before the resource is bound to the form.
        CreatModuleTypeList()

        ' Module type
        veModuleType.Enabled = Not m_UIPlatform.Application.DebugActive

        ' Begin the update of the resource
        m_Resource.BeginUpdate()


        ' Intitialize the screen
        InitializeScreen()

        ' Update the UI with the resource values
        Me.ObjectToBind = m_Resource

        ' bfeHomePageFlag9 gets its own binding to the same resource, apart from the form-level
        ' ObjectToBind.
        bfeHomePageFlag9.ObjectToBind = CType(m_Resource, NeuronChipSmartSensorModuleResource)

        'CB 2260: Add option to removing both "LIVE DATA" and "My Favorites" pages from screen display scroll sequence
        Dim i As Integer = 0
        ' Runs five times (i = 0 to 4) and maps checklist item i to DisplayFlag node 6 - i, so
        ' item 0 shows node 6 and item 4 shows node 2. A node value of 1 checks the item. The
        ' checklist needs at least five items and the flag at least seven nodes.
        Do
            If m_Resource.DisplayFlag.RootFieldNode.Nodes(6 - i).Value = 1 Then
                chklstCustom.SetItemChecked(i, True)
            Else
                chklstCustom.SetItemChecked(i, False)
            End If
            i += 1
        Loop While (i <= 4) 'Loop through all the pages on screen
        chklstCustom.SetSelected(0, True)
        ' The bit 0 editor is visible to the programmer only while node 0 is set.
        bfeDisplayFlag0.ProgrammerVisible = (m_Resource.DisplayFlag.RootFieldNode.Nodes(0).Value = 1)

        UpdateImages()
    End Sub

    ''' <summary>
    ''' When a customized "HvacMode" image is registered for this form type, both buttons take that
    ''' value. Their previous bitmaps are collected for disposal.
    ''' </summary>
    Private Sub UpdateImages()
        Dim ImagesToDispose As New List(Of Bitmap)

        If (CustomizablePropertyManager.Exists(Me.GetType(), "HvacMode")) Then
            If btnFanSpeed.Image IsNot Nothing Then
                ImagesToDispose.Add(CType(btnFanSpeed.Image, Bitmap))
            End If
            btnFanSpeed.Image = CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "HvacMode"), Image)
            If btnHvacMode.Image IsNot Nothing Then
                ImagesToDispose.Add(CType(btnHvacMode.Image, Bitmap))
            End If
            btnHvacMode.Image = CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "HvacMode"), Image)
        End If

        ' Disposal comes after the new images are assigned, so no button still points at a
        ' disposed bitmap. With no customization the list is empty.
        CustomizablePropertyManager.DisposeImages(ImagesToDispose.ToArray())
    End Sub

    ''' <summary>
    ''' Each non-empty ODM entry has the form "name;type". For example, "Sensor;3" adds an item with
    ''' value 3 shown as "Sensor". An entry without ";" or with a non-numeric type throws.
    ''' </summary>
    Private Sub CreatModuleTypeList()
        Dim moduleTypeList As New List(Of String)
        ' Clearing first keeps a repeated call from duplicating items.
        veModuleType.CustomEnumItems.Clear()

        If (Info.Odm.OdmInfo.ECSmartSensor100 <> String.Empty) Then
            moduleTypeList.Add(Info.Odm.OdmInfo.ECSmartSensor100)
        End If

        If (Info.Odm.OdmInfo.ECSmartSensor200 <> String.Empty) Then
            moduleTypeList.Add(Info.Odm.OdmInfo.ECSmartSensor200)
        End If

        If (Info.Odm.OdmInfo.ECSmartSensorFC <> String.Empty) Then
            moduleTypeList.Add(Info.Odm.OdmInfo.ECSmartSensorFC)
        End If

        If (Info.Odm.OdmInfo.ECSmartSensorFCCF <> String.Empty) Then
            moduleTypeList.Add(Info.Odm.OdmInfo.ECSmartSensorFCCF)
        End If

        If (Info.Odm.OdmInfo.ECSmartSensorVAV <> String.Empty) Then
            moduleTypeList.Add(Info.Odm.OdmInfo.ECSmartSensorVAV)
        End If

        Dim moduleDisplayName As String
        Dim moduleType As Integer

        For Each item As String In moduleTypeList
            moduleDisplayName = Split(item, ";")(0)
            moduleType = CInt(Split(item, ";")(1))
            veModuleType.CustomEnumItems.Add(New Network.Win.Lon.ValueEditorItem(moduleType, moduleDisplayName))
        Next

        veModuleType.Update()

    End Sub

    Private Sub SmartSensorModuleConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Cancel the configuration to reset original CP values and clean temp properties
        Me.objPanel.Cancel()

        ' Reverts the resource's temporary edits before its update session is ended below.
        m_Resource.Cancel()

        ' End the update of the resource and prevent config changed event
        If (m_UIPlatform.Application.ProjectManager.ActiveDocument IsNot Nothing) Then
            ' Begin and finish are each guarded by their own null check on the active document.
            m_UIPlatform.Application.ProjectManager.ActiveDocument.BeginBatchUpdate()
        End If

        m_Resource.EndUpdate()

        If (m_UIPlatform.Application.ProjectManager.ActiveDocument IsNot Nothing) Then
            m_UIPlatform.Application.ProjectManager.ActiveDocument.FinishBatchUpdate()
        End If

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' While the form reports an error, OK does nothing and the dialog stays open.
        If Not Me.IsInError Then
            Try
                Cursor = Cursors.WaitCursor

                ' Save the UI values in the resource temp properties
                Me.SaveValues()

                ' Save the values in the temporary CP
                Me.Save()

                ' Apply change to the resource
                m_Resource.ConfigureDeviceAsync(m_Resource.DevicePlatform)

                ' Ensure that the project will be dirty to enable project saving
                m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()

                ' Reached only when saving raised no exception. On failure the error is shown and
                ' the dialog stays open.
                Me.DialogResult = DialogResult.OK
                Me.Close()

            Catch ex As InvalidConfigurationException
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                ' Any other exception is wrapped in the general configuration message, with its
                ' text on a new line.
                MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, Chr(13) & Chr(10) & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor = Cursors.Default
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Reverting needs no code here, because the FormClosed handler cancels the edits on every
    ''' close.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed, so a failure leaves the checkboxes as they are with no message.
    ''' </summary>
    Private Sub bfeHomePageFlag_CheckedChanged(sender As Object, e As EventArgs) Handles bfeHomePageFlag15.CheckedChanged, bfeHomePageFlag14.CheckedChanged, bfeHomePageFlag10.CheckedChanged
        Try
            If (m_Loading) Then
                Return
            End If

            SelectHomePageOptions(CType(sender, Control))
        Catch ex As Exception
            'Dont't care and do nothing
        End Try
    End Sub

    Private Sub bfeDisplayFlag_CheckedChanged(sender As Object, e As EventArgs) Handles bfeDisplayFlag15.CheckedChanged, bfeDisplayFlag14.CheckedChanged, bfeDisplayFlag7.CheckedChanged, bfeDisplayFlag8.CheckedChanged, bfeDisplayFlag9.CheckedChanged
        Try
            If (m_Loading) Then
                Return
            End If

            ' Any change to these display flags re-applies the home page rule.
            ForceHomePageFlag()
        Catch ex As Exception
            'Dont't care and do nothing
        End Try
    End Sub

    Private Sub bfeDisplayFlag0_CheckedChanged(sender As Object, e As EventArgs) Handles bfeDisplayFlag0.CheckedChanged
        Try
            If (m_Loading) Then
                Return
            End If

            ' Only checking bit 0 re-applies the rule. Unchecking it leaves the home page flags as
            ' they are.
            If (bfeDisplayFlag0.Checked) Then
                ForceHomePageFlag()
            End If
        Catch ex As Exception
            'Dont't care and do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Display flag 15 takes precedence over 14, and either makes its matching home page flag the
    ''' only one checked among 15, 14 and 10. If neither is checked, nothing changes. m_Loading is
    ''' raised so the CheckedChanged events fired by these assignments return at once.
    ''' </summary>
    Private Sub ForceHomePageFlag()
        m_Loading = True

        If (bfeDisplayFlag15.Checked) Then
            bfeHomePageFlag15.Checked = True
            bfeHomePageFlag14.Checked = False
            bfeHomePageFlag10.Checked = False
        ElseIf (bfeDisplayFlag14.Checked) Then
            bfeHomePageFlag15.Checked = False
            bfeHomePageFlag14.Checked = True
            bfeHomePageFlag10.Checked = False
        End If

        m_Loading = False
    End Sub

#End Region

End Class
End Namespace
