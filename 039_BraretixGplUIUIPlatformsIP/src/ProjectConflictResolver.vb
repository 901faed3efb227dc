Imports Infragistics.Win

Public Class ProjectConflictResolver

#Region " Private and Public Variables "

    Private m_ConflictManager As Gpl.Model.Platforms.IP.ProjectConflictManager

    ''' <summary>
    ''' Must be assigned before Show or ShowDialog. Both Load and the mouse-up path use it without a
    ''' null check.
    ''' </summary>
    Public Property ConflictManager() As Gpl.Model.Platforms.IP.ProjectConflictManager
        Get
            Return m_ConflictManager
        End Get

        Set(ByVal Value As Gpl.Model.Platforms.IP.ProjectConflictManager)
            m_ConflictManager = Value
        End Set
    End Property

#End Region

    Private Sub ProjectConflictResolver_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' DisplayConflict dereferences m_ConflictManager, so the designer must not run it. At run
        ' time, ConflictManager must be set before the form loads.
        If Not DesignMode Then

            ' Display the backup location
            lnkBackupLocation.Text = GetBackupLocation()

            ' Define the tags
            upnlDevice.Tag = "Device"
            ' OnPanelMouseUp compares the tag with "Database" exactly. Any other tag resolves the
            ' conflict in favour of the device.
            upnlDatabase.Tag = "Database"

            ' Connect the panel events
            HookPanelEvents(upnlDevice)
            ' Hooks only the controls that exist now, so the designer must have built the child
            ' tree first. Dispose unhooks the same two panels.
            HookPanelEvents(upnlDatabase)

            ' Display the conflict
            DisplayConflict()
        End If

    End Sub

    ''' <summary>
    ''' Gets the backup location
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBackupLocation() As String
        Dim sBackupLocation As String

        ' Get the backup location
        sBackupLocation = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Info.Odm.OdmInfo.CompanyName)
        sBackupLocation = IO.Path.Combine(sBackupLocation, Info.Odm.OdmInfo.ProductName)
        sBackupLocation = IO.Path.Combine(sBackupLocation, "Backup")

        Return sBackupLocation
    End Function

#Region " Form Controls "
    ''' <summary>
    ''' User clicked cancel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Close with a cancel dialog result
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ' Setting DialogResult already ends a modal ShowDialog. Close also ends a form shown with
        ' Show.
        Me.Close()
    End Sub

    ''' <summary>
    ''' User clicks the backup location
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lnkBackupLocation_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkBackupLocation.LinkClicked
        ' The folder is created first because Process.Start fails on a path that does not exist.
        ' Here it is opened in the shell.
        Dim sBackupLocation As String

        ' Get the backup location
        sBackupLocation = GetBackupLocation()

        ' Does the backup location exists ?
        If Not IO.Directory.Exists(sBackupLocation) Then
            ' No, so create it
            IO.Directory.CreateDirectory(sBackupLocation)
        End If

        ' Open the backup location
        System.Diagnostics.Process.Start(sBackupLocation)

    End Sub
#End Region

#Region " Hoover Effect "
    ''' <summary>
    ''' Hooks the panel events
    ''' </summary>
    ''' <param name="panelControl"></param>
    ''' <remarks></remarks>
    Private Sub HookPanelEvents(ByVal panelControl As Control)

        ' Is it the ultra panel itself?
        If TypeOf panelControl Is Misc.UltraPanel Then
            ' Yes, so connect to the events and the client area items
            AddHandler CType(panelControl, Misc.UltraPanel).MouseEnterClient, AddressOf OnPanelMouseEnter
            AddHandler CType(panelControl, Misc.UltraPanel).MouseLeaveClient, AddressOf OnPanelMouseLeave
            AddHandler CType(panelControl, Misc.UltraPanel).MouseDownClient, AddressOf OnPanelMouseDown
            AddHandler CType(panelControl, Misc.UltraPanel).MouseUpClient, AddressOf OnPanelMouseUp

            ' For each control in the panel, hook the panel event
            For Each ctrl As Control In CType(panelControl, Misc.UltraPanel).ClientArea.Controls
                ' Labels, picture boxes and table layouts raise their own mouse events, so every
                ' descendant gets the same handlers. GetParentPanel maps each one back to its
                ' panel. AddHandler adds a second copy if this runs twice on the same tree.
                HookPanelEvents(ctrl)
            Next
        Else
            ' No, so connect to the control directly and the inner controls
            AddHandler panelControl.MouseEnter, AddressOf OnPanelMouseEnter
            AddHandler panelControl.MouseLeave, AddressOf OnPanelMouseLeave
            AddHandler panelControl.MouseDown, AddressOf OnPanelMouseDown
            AddHandler panelControl.MouseUp, AddressOf OnPanelMouseUp

            ' For each control in the panel, hook the panel event
            For Each ctrl As Control In panelControl.Controls
                HookPanelEvents(ctrl)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Unhooks the panel events
    ''' </summary>
    ''' <param name="panelControl"></param>
    ''' <remarks></remarks>
    Private Sub UnhookPanelEvents(ByVal panelControl As Control)

        ' Is it the ultra panel itself?
        If TypeOf panelControl Is Misc.UltraPanel Then
            ' Yes, so disconnect to the events and the client area items
            RemoveHandler CType(panelControl, Misc.UltraPanel).MouseEnterClient, AddressOf OnPanelMouseEnter
            RemoveHandler CType(panelControl, Misc.UltraPanel).MouseLeaveClient, AddressOf OnPanelMouseLeave
            RemoveHandler CType(panelControl, Misc.UltraPanel).MouseDownClient, AddressOf OnPanelMouseDown
            RemoveHandler CType(panelControl, Misc.UltraPanel).MouseUpClient, AddressOf OnPanelMouseUp

            ' For each control in the panel, unhook the panel event
            For Each ctrl As Control In CType(panelControl, Misc.UltraPanel).ClientArea.Controls
                UnhookPanelEvents(ctrl)
            Next
        Else
            ' No, so disconnect to the control directly and the inner controls
            RemoveHandler panelControl.MouseEnter, AddressOf OnPanelMouseEnter
            RemoveHandler panelControl.MouseLeave, AddressOf OnPanelMouseLeave
            RemoveHandler panelControl.MouseDown, AddressOf OnPanelMouseDown
            RemoveHandler panelControl.MouseUp, AddressOf OnPanelMouseUp

            ' For each control in the panel, unhook the panel event
            For Each ctrl As Control In panelControl.Controls
                UnhookPanelEvents(ctrl)
            Next
        End If

    End Sub


    ''' <summary>
    ''' Gets the the parent control that is a panel
    ''' </summary>
    ''' <param name="control"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetParentPanel(ByVal control As Control) As Misc.UltraPanel

        ' Is the control an ultra panel?
        If TypeOf control Is Misc.UltraPanel Then
            ' Yes, so return it
            Return CType(control, Misc.UltraPanel)
        Else
            ' No, so get the parent, if any else return nothing
            If control.Parent Is Nothing Then
                Return Nothing
            Else
                ' Walks up to the nearest UltraPanel, counting the control itself. Returns Nothing
                ' when no ancestor is one, and the handlers then do nothing.
                Return GetParentPanel(control.Parent)
            End If
        End If

    End Function

    Private Sub OnPanelMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Get the parent panel
        Dim panel As Misc.UltraPanel = GetParentPanel(CType(sender, Control))

        ' Do we have a panel?
        If Not panel Is Nothing Then
            ' Yes so assign the hover appearance
            AssignHoverAppearance(panel)
        End If

    End Sub

    Private Sub OnPanelMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Get the parent panel
        Dim panel As Misc.UltraPanel = GetParentPanel(CType(sender, Control))

        ' Do we have a panel?
        If Not panel Is Nothing Then
            ' Yes so assign the normal appearance
            AssignNormalAppearance(panel)
        End If

    End Sub

    Private Sub OnPanelMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

        ' Other buttons leave the look unchanged, and only the left-button release in
        ' OnPanelMouseUp resolves.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Get the parent panel
            Dim panel As Misc.UltraPanel = GetParentPanel(CType(sender, Control))

            ' Do we have a panel?
            If Not panel Is Nothing Then
                ' Yes so assign the mouse down appearance
                AssignMouseDownAppearance(panel)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resolves only on a left-button release. A release outside the panel just restores the normal
    ''' look, so the press can be dropped like a button press. Panel.Bounds is in the parent's
    ''' coordinates, so the mouse position is converted to the parent's client coordinates before
    ''' the test.
    ''' </summary>
    Private Sub OnPanelMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Get the parent panel
            Dim panel As Misc.UltraPanel = GetParentPanel(CType(sender, Control))

            ' Do we have a panel?
            If Not panel Is Nothing Then

                ' Is the mouse still in the panel?
                If Not panel.Bounds.Contains(panel.Parent.PointToClient(Control.MousePosition)) Then
                    ' No, so back to normal
                    AssignNormalAppearance(panel)
                Else
                    ' Yes, so back to hover but resolve the conflict
                    AssignHoverAppearance(panel)

                    ' Get the backup location
                    Dim sBackupLocation As String = String.Empty
                    ' Same path as GetBackupLocation. It stays String.Empty when the box is
                    ' unchecked, and that empty value is passed to ResolveConflict.
                    If chkBackup.Checked Then
                        sBackupLocation = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Info.Odm.OdmInfo.CompanyName)
                        sBackupLocation = IO.Path.Combine(sBackupLocation, Info.Odm.OdmInfo.ProductName)
                        sBackupLocation = IO.Path.Combine(sBackupLocation, "Backup")
                    End If

                    ' Processes pending messages, including the repaint for the hover look, before
                    ' ResolveConflict holds the UI thread.
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    ' Resolve the conflict
                    If panel.Tag = "Database" Then
                        ' Database
                        m_ConflictManager.ResolveConflict(False, sBackupLocation)

                    Else
                        ' Device
                        m_ConflictManager.ResolveConflict(True, sBackupLocation)
                    End If

                    ' Close follows without setting DialogResult. A form shown with ShowDialog
                    ' then reports Cancel, the same result as the Cancel button.
                    Cursor.Current = Cursors.Default

                    ' Close this window
                    Close()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Assigns the hover appearance
    ''' </summary>
    ''' <param name="panel"></param>
    ''' <remarks></remarks>
    Private Sub AssignHoverAppearance(ByVal panel As Misc.UltraPanel)

        With panel.Appearance
            .BackColor = Color.White
            .BackColor2 = Color.FromArgb(237, 245, 255)
            .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
            .BorderColor = Color.FromArgb(185, 215, 252)
        End With
        panel.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid

        ' Reset the padding of the panel
        panel.ClientArea.Padding = Padding.Empty

    End Sub

    ''' <summary>
    ''' Assigns the mouse down appearance
    ''' </summary>
    ''' <param name="panel"></param>
    ''' <remarks></remarks>
    Private Sub AssignMouseDownAppearance(ByVal panel As Misc.UltraPanel)

        With panel.Appearance
            .BackColor = Color.FromArgb(221, 235, 253)
            .BackColor2 = Color.FromArgb(194, 220, 253)
            .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
            .BorderColor = Color.FromArgb(185, 215, 252)
        End With
        panel.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid

        ' Changed the internal padding of the panel
        panel.ClientArea.Padding = New Padding(1, 1, 0, 0)

    End Sub

    ''' <summary>
    ''' Assigns the normal appearance
    ''' </summary>
    ''' <param name="panel"></param>
    ''' <remarks></remarks>
    Private Sub AssignNormalAppearance(ByVal panel As Misc.UltraPanel)

        ' Reset clears the hover and pressed colours and gradient. The border goes back to white,
        ' as the designer sets it, so on the white Panel2 it cannot be seen.
        panel.Appearance.Reset()
        panel.Appearance.BorderColor = Color.White

        ' Reset the padding of the panel
        panel.ClientArea.Padding = Padding.Empty

    End Sub

#End Region

    Private Sub DisplayConflict()

        ' With no conflict, the designer's schedule wording and placeholder labels stay as they
        ' are.
        If m_ConflictManager.ConflictDetected Then

            ' Set the text
            lblTitle.Text = "The project in the database differs from the project in the device."
            lblQuestion.Text = "Select the project you want to use"
            lblDeviceChoice.Text = "Use the project in the device"
            lblDatabaseChoice.Text = "Use the project in the database"
            lblDeviceInfo.Text = "Replace the project in the database by the one stored in the device."
            lblDatabaseInfo.Text = "Replace the project in the device by the one stored in the database."

            ' Set the project properties.
            lblDatabaseDateModified.Text = m_ConflictManager.DatabaseProjectProperties.LastModificationDate.ToString
            lblDatabaseModifiedBy.Text = m_ConflictManager.DatabaseProjectProperties.LastModificationBy
            lblDatabaseComputerName.Text = m_ConflictManager.DatabaseProjectProperties.LastModificationComputerName

            lblDeviceDateModified.Text = m_ConflictManager.DeviceProjectProperties.LastModificationDate.ToString
            lblDeviceModifiedBy.Text = m_ConflictManager.DeviceProjectProperties.LastModificationBy
            lblDeviceComputerName.Text = m_ConflictManager.DeviceProjectProperties.LastModificationComputerName

        End If
    End Sub

End Class
