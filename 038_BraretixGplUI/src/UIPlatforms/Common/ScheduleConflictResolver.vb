' Presents schedule and calendar conflicts between the project and the database one at a time, and
' lets the user choose which side wins by clicking one of two panels styled as buttons. On load,
' each panel's Tag is set to its ScheduleObjectSource, mouse handlers are wired on each panel and
' every nested child, and the first conflict is shown. The mouse handlers map whatever control was
' hit back to its enclosing UltraPanel to restyle it. A left-button release inside a panel passes
' that panel's tag to ResolveNextConflict, once or repeatedly. The form then closes when the
' manager's list is empty, or shows the next conflict. ConflictManager must be assigned before the
' form loads, because Load reads its Conflicts at once.
Imports Infragistics.Win
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.Common
Public Class ScheduleConflictResolver

    ''' <summary>
    ''' Backing field shared by Load, OnPanelMouseUp and DisplayNextConflict, all of which
    ''' dereference it without a null check.
    ''' </summary>
    Private m_ConflictManager As ScheduleConflictManager

#Region "Properties"

    Public Property ConflictManager As ScheduleConflictManager
        Get
            Return m_ConflictManager
        End Get
        Set(value As ScheduleConflictManager)
            m_ConflictManager = value
        End Set
    End Property

#End Region

#Region "Event handlers"

    Private Sub ScheduleConflictResolver_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The Tag is read back in OnPanelMouseUp and cast to ScheduleObjectSource as the argument
        ' to ResolveNextConflict, so each panel must carry its own source here.
        upnlProject.Tag = ScheduleObjectSource.Project
        upnlDatabase.Tag = ScheduleObjectSource.Database

        ' Hooking recursively means labels and pictures inside a panel also drive its hover and
        ' press styling; they would otherwise receive the mouse events themselves.
        HookPanelEvents(upnlProject)
        HookPanelEvents(upnlDatabase)

        chkRepeat.Visible = m_ConflictManager.Conflicts.Count > 1

        DisplayNextConflict()

        ' If the "Equerre" value is Nothing, picProject keeps whatever image it already had;
        ' DirectCast throws if the value is not a Bitmap.
        Dim bmp = DirectCast(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Equerre"), Drawing.Bitmap)
        If bmp IsNot Nothing Then picProject.Image = bmp

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Setting DialogResult lets a ShowDialog caller tell a cancel apart from the close in
        ' OnPanelMouseUp, which sets no result.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

#End Region

#Region "Helpers"

#Region "Panels"

    ''' <summary>
    ''' An UltraPanel hosts its children in ClientArea, so it uses the *Client mouse events and
    ''' recurses into ClientArea.Controls; any other control uses the standard events and its own
    ''' Controls.
    ''' </summary>
    Private Sub HookPanelEvents(panelControl As Control)

        If TypeOf panelControl Is Misc.UltraPanel Then

            AddHandler CType(panelControl, Misc.UltraPanel).MouseEnterClient, AddressOf OnPanelMouseEnter
            AddHandler CType(panelControl, Misc.UltraPanel).MouseLeaveClient, AddressOf OnPanelMouseLeave
            AddHandler CType(panelControl, Misc.UltraPanel).MouseDownClient, AddressOf OnPanelMouseDown
            AddHandler CType(panelControl, Misc.UltraPanel).MouseUpClient, AddressOf OnPanelMouseUp

            For Each control As Control In CType(panelControl, Misc.UltraPanel).ClientArea.Controls
                HookPanelEvents(control)
            Next

        Else

            AddHandler panelControl.MouseEnter, AddressOf OnPanelMouseEnter
            AddHandler panelControl.MouseLeave, AddressOf OnPanelMouseLeave
            AddHandler panelControl.MouseDown, AddressOf OnPanelMouseDown
            AddHandler panelControl.MouseUp, AddressOf OnPanelMouseUp

            For Each control As Control In panelControl.Controls
                HookPanelEvents(control)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Mirrors HookPanelEvents exactly: it removes the same four handlers, following the same
    ''' branches and the same recursion.
    ''' </summary>
    Private Sub UnhookPanelEvents(panelControl As Control)

        If TypeOf panelControl Is Misc.UltraPanel Then

            RemoveHandler CType(panelControl, Misc.UltraPanel).MouseEnterClient, AddressOf OnPanelMouseEnter
            RemoveHandler CType(panelControl, Misc.UltraPanel).MouseLeaveClient, AddressOf OnPanelMouseLeave
            RemoveHandler CType(panelControl, Misc.UltraPanel).MouseDownClient, AddressOf OnPanelMouseDown
            RemoveHandler CType(panelControl, Misc.UltraPanel).MouseUpClient, AddressOf OnPanelMouseUp

            For Each control As Control In CType(panelControl, Misc.UltraPanel).ClientArea.Controls
                UnhookPanelEvents(control)
            Next

        Else

            RemoveHandler panelControl.MouseEnter, AddressOf OnPanelMouseEnter
            RemoveHandler panelControl.MouseLeave, AddressOf OnPanelMouseLeave
            RemoveHandler panelControl.MouseDown, AddressOf OnPanelMouseDown
            RemoveHandler panelControl.MouseUp, AddressOf OnPanelMouseUp

            For Each control As Control In panelControl.Controls
                UnhookPanelEvents(control)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Walks up the Parent chain until it finds an UltraPanel, returning Nothing at the top; a
    ''' control that is itself an UltraPanel is returned as is.
    ''' </summary>
    Private Function GetParentPanel(control As Control) As Misc.UltraPanel

        If TypeOf control Is Misc.UltraPanel Then
            Return CType(control, Misc.UltraPanel)
        ElseIf control.Parent Is Nothing Then
            Return Nothing
        Else
            Return GetParentPanel(control.Parent)
        End If

    End Function

#End Region

#Region "Panel event handlers"

    Private Sub OnPanelMouseEnter(sender As Object, e As EventArgs)
        Dim panel = GetParentPanel(CType(sender, Control))
        If panel IsNot Nothing Then AssignHoverAppearance(panel)
    End Sub

    Private Sub OnPanelMouseLeave(sender As Object, e As EventArgs)
        Dim panel = GetParentPanel(CType(sender, Control))
        If panel IsNot Nothing Then AssignNormalAppearance(panel)
    End Sub

    ''' <summary>
    ''' Only the left button shows the pressed look, matching the left-only check in OnPanelMouseUp.
    ''' </summary>
    Private Sub OnPanelMouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim panel = GetParentPanel(CType(sender, Control))
            If panel IsNot Nothing Then AssignMouseDownAppearance(panel)
        End If
    End Sub

    Private Sub OnPanelMouseUp(sender As Object, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim panel = GetParentPanel(CType(sender, Control))
            If panel IsNot Nothing Then
                ' MousePosition is in screen coordinates and Bounds is relative to the panel's
                ' parent, hence the conversion; releasing outside the panel cancels the choice, as
                ' with a button.
                If Not panel.Bounds.Contains(panel.Parent.PointToClient(MousePosition)) Then
                    AssignNormalAppearance(panel)
                Else
                    AssignHoverAppearance(panel)

                    If chkRepeat.Checked Then
                        ' VB evaluates the upper bound once, so the call count equals the conflict
                        ' count at the moment of the click; with 3 conflicts the panel's source is
                        ' passed three times.
                        For i As Integer = 0 To m_ConflictManager.Conflicts.Count - 1
                            m_ConflictManager.ResolveNextConflict(CType(panel.Tag, ScheduleObjectSource))
                        Next
                    Else
                        m_ConflictManager.ResolveNextConflict(CType(panel.Tag, ScheduleObjectSource))
                    End If

                    ' Closing depends on the manager emptying its Conflicts list; otherwise the
                    ' labels are refreshed from the new first entry.
                    If m_ConflictManager.Conflicts.Count = 0 Then
                        Me.Close()
                    Else
                        DisplayNextConflict()
                    End If

                End If
            End If
        End If
    End Sub

#End Region

#Region "Panel appearances"

    ''' <summary>
    ''' Hover look: a white to light-blue vertical gradient with a solid blue border; the padding is
    ''' cleared to undo any pressed offset.
    ''' </summary>
    Private Sub AssignHoverAppearance(panel As Misc.UltraPanel)

        With panel.Appearance
            .BackColor = Color.White
            .BackColor2 = Color.FromArgb(237, 245, 255)
            .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
            .BorderColor = Color.FromArgb(185, 215, 252)
        End With

        panel.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        panel.ClientArea.Padding = Padding.Empty

    End Sub

    ''' <summary>
    ''' Pressed look: a darker gradient, and the content shifted one pixel right and down through
    ''' the client padding, to give a sunken effect.
    ''' </summary>
    Private Sub AssignMouseDownAppearance(panel As Misc.UltraPanel)

        With panel.Appearance
            .BackColor = Color.FromArgb(221, 235, 253)
            .BackColor2 = Color.FromArgb(194, 220, 253)
            .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
            .BorderColor = Color.FromArgb(185, 215, 252)
        End With

        panel.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        panel.ClientArea.Padding = New Padding(1, 1, 0, 0)

    End Sub

    ''' <summary>
    ''' Reset drops the gradient colours, but BorderStyle is left as last set, so the border stays
    ''' Solid, now drawn in white.
    ''' </summary>
    Private Sub AssignNormalAppearance(panel As Misc.UltraPanel)

        panel.Appearance.Reset()
        panel.Appearance.BorderColor = Color.White
        panel.ClientArea.Padding = Padding.Empty

    End Sub

#End Region

    Private Sub DisplayNextConflict()

        ' With no conflicts the labels keep their previous text.
        If m_ConflictManager.Conflicts.Count = 0 Then Exit Sub

        ' Only the first entry is shown; OnPanelMouseUp calls this again after each resolution.
        Dim conflict = m_ConflictManager.Conflicts(0)

        ' Any object type other than Schedule gets the calendar wording.
        If conflict.ProjectFile.ObjectType = ScheduleObjectType.Schedule Then
            ' ObjectIndex is shown plus one, so index 0 reads "schedule 1"; the index comes from
            ' DatabaseFile, while the type test uses ProjectFile.
            lblTitle.Text = "The schedule " & conflict.DatabaseFile.ObjectIndex + 1 & " in the project is not the same as the one that is stored in the database."
            lblQuestion.Text = "Select the schedule you want to use"
            lblProjectChoice.Text = "Use the schedule in the project"
            lblDatabaseChoice.Text = "Use the schedule in the database"
            lblProjectInfo.Text = "Replace the schedule in the database by the one stored in the project."
            lblDatabaseInfo.Text = "Replace the schedule in the project by the one stored in the database."
        Else
            lblTitle.Text = "The calendar " & conflict.DatabaseFile.ObjectIndex + 1 & " in the project is not the same as the one that is stored in the database."
            lblQuestion.Text = "Select the calendar you want to use"
            lblProjectChoice.Text = "Use the calendar in the project"
            lblDatabaseChoice.Text = "Use the calendar in the database"
            lblProjectInfo.Text = "Replace the calendar in the database by the one stored in the project."
            lblDatabaseInfo.Text = "Replace the calendar in the project by the one stored in the database."
        End If

        lblProjectDateModified.Text = conflict.ProjectFile.FormattedDateModified
        lblProjectVersion.Text = conflict.ProjectFile.Version
        lblProjectFileSize.Text = conflict.ProjectFile.FormattedFileSize

        lblDatabaseDateModified.Text = conflict.DatabaseFile.FormattedDateModified
        lblDatabaseVersion.Text = conflict.DatabaseFile.Version
        lblDatabaseFileSize.Text = conflict.DatabaseFile.FormattedFileSize

        ' Re-evaluated on every display, so the checkbox hides once only one conflict remains.
        chkRepeat.Visible = m_ConflictManager.Conflicts.Count > 1

        ' The count includes the conflict now displayed, so "next" is count minus one: 2 gives the
        ' singular "1 conflict", 4 gives "next 3 conflicts".
        If m_ConflictManager.Conflicts.Count = 2 Then
            chkRepeat.Text = "Do this for the next 1 conflict"
        Else
            chkRepeat.Text = "Do this for the next " & m_ConflictManager.Conflicts.Count - 1 & " conflicts"
        End If

    End Sub

#End Region

End Class
End Namespace
