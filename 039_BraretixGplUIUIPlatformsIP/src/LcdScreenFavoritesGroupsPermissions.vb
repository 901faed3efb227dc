' Shows one grid row per favorites group of the LCD screen resource, with operator and guest
' read/write checkboxes, and writes every edit straight back into that group's access values. Load
' fills the rows from the stored access levels. UpdateGridViewPermissionsAndValues then enforces
' the dependencies between the boxes, locks the boxes that other boxes imply, and recomputes the
' stored values for all rows. Each later cell change runs the same pass again. Resource must be
' set before Load, since Load reads its groups, and its setter subscribes to the resource's user
' list changes, which are unhooked on disposal.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Collections

Public Class LcdScreenFavoritesGroupsPermissions
    Private PermissionWriteLockedToolTip As String = "Can't unckeck while write permission is enabled"
    Private PermissionGuestReadLockedToolTip As String = "Can't unckeck while guest read permission is enabled"
    Private PermissionGuestWriteLockedToolTip As String = "Can't unckeck while guest write permission is enabled"

    Private m_LcdResource As IPLcdScreenResource
    ''' <summary>
    ''' Style of an unlocked checkbox, copied before any locking is applied;
    ''' UpdateCheckBoxReadOnlyState clones it to restore a box once it is unlocked.
    ''' </summary>
    Private m_DefaultCheckBoxStyle As DataGridViewCellStyle
    Private Sub LcdScreenFavoritesGroupPermissions_Load() Handles MyBase.Load
        For Each favoritesGroup As Braretix.Gpl.Model.Configuration.IP.LcdScreenFavoriteGroupInfo In Resource.FavoritesGroups.Value
            ' Values are positional in the grid's column order: name, operator read, operator
            ' write, guest read, guest write; a right counts as granted to a role when the stored
            ' level is at or below that role's level.
            Dim row = dgvFavoritesGroupAccess.Rows.Add(favoritesGroup.Name.Value, _
                                    favoritesGroup.ReadOnlyAccess.Value <= LcdUserAccessRight.[Operator], _
                                    favoritesGroup.ReadWriteAccess.Value <= LcdUserAccessRight.[Operator], _
                                    favoritesGroup.ReadOnlyAccess.Value <= LcdUserAccessRight.Guest, _
                                    favoritesGroup.ReadWriteAccess.Value <= LcdUserAccessRight.Guest)
            ' Only the checkboxes stay editable; the group name is locked per cell.
            CType(dgvFavoritesGroupAccess.Rows(row).Cells("favoritesGroup"), DataGridViewTextBoxCell).ReadOnly = True
        Next
        ' With no groups there is no row to copy from and the field stays Nothing, but the update
        ' pass then has no rows to restyle either.
        If Resource.FavoritesGroups.Value.Count > 0 Then
            m_DefaultCheckBoxStyle = dgvFavoritesGroupAccess.Rows(0).Cells("guestRead").Style.Clone()
        End If
        UpdateGridViewPermissionsAndValues()
        UpdateEnabled()

        ' With more than seven groups the column captions move 18 pixels left; this happens only
        ' at load and is not reverted.
        If Resource.FavoritesGroups.Value.Count > 7 Then
            lblOperator.Location = New Point(lblOperator.Location.X - 18, lblOperator.Location.Y)
            lblGuest.Location = New Point(lblGuest.Location.X - 18, lblGuest.Location.Y)
        End If
    End Sub

    Private Sub dgvFavoritesGroupAccess_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvFavoritesGroupAccess.CellValueChanged
        ' A negative row index means the change is not on a data row, so there is nothing to
        ' recompute.
        If e.RowIndex < 0 Then
            Return
        Else
            UpdateGridViewPermissionsAndValues()
        End If
    End Sub

    ''' <summary>
    ''' Runs over every row, not just the edited one, so Load can reuse it. Implications cascade
    ''' from guestWrite, which forces guestRead and operatorWrite on, and either of those forces
    ''' operatorRead on; guestRead and operatorWrite are settled first so operatorRead sees their
    ''' final values in the same pass. For example, checking only guest write turns all four boxes
    ''' on, locks the other three and stores Guest + Guest as both access values.
    ''' </summary>
    Private Sub UpdateGridViewPermissionsAndValues()
        For rowIndex = 0 To dgvFavoritesGroupAccess.Rows.Count - 1
            With CType(dgvFavoritesGroupAccess.Rows(rowIndex), DataGridViewRow)
                ' OrElse can only set a box, so unchecking guestWrite unlocks guestRead but leaves
                ' it checked.
                .Cells("guestRead").Value = CBool(.Cells("guestRead").Value) OrElse CBool(.Cells("guestWrite").Value)
                .Cells("guestRead").ReadOnly = CBool(.Cells("guestWrite").Value)
                .Cells("guestRead").ToolTipText = If(.Cells("guestRead").ReadOnly, PermissionWriteLockedToolTip, String.Empty)

                .Cells("operatorWrite").Value = CBool(.Cells("operatorWrite").Value) OrElse CBool(.Cells("guestWrite").Value)
                .Cells("operatorWrite").ReadOnly = CBool(.Cells("guestWrite").Value)
                .Cells("operatorWrite").ToolTipText = If(CBool(.Cells("guestWrite").Value), PermissionGuestWriteLockedToolTip, String.Empty)

                .Cells("operatorRead").Value = CBool(.Cells("operatorRead").Value) OrElse _
                         CBool(.Cells("guestRead").Value) OrElse _
                         CBool(.Cells("operatorWrite").Value)
                .Cells("operatorRead").ReadOnly = CBool(.Cells("guestRead").Value) OrElse CBool(.Cells("operatorWrite").Value)
                ' When both locks apply, the guest-read reason is shown.
                If CBool(.Cells("guestRead").Value) Then
                    .Cells("operatorRead").ToolTipText = PermissionGuestReadLockedToolTip
                ElseIf CBool(.Cells("operatorWrite").Value) Then
                    .Cells("operatorRead").ToolTipText = PermissionWriteLockedToolTip
                Else
                    .Cells("operatorRead").ToolTipText = String.Empty
                End If
                UpdateCheckBoxReadOnlyState(CType(.Cells("guestRead"), DataGridViewCheckBoxCell))
                UpdateCheckBoxReadOnlyState(CType(.Cells("operatorRead"), DataGridViewCheckBoxCell))
                UpdateCheckBoxReadOnlyState(CType(.Cells("operatorWrite"), DataGridViewCheckBoxCell))

                ' Each access value is the sum of one term per role: Guest when that role's box is
                ' checked and Operator otherwise, so neither checked gives Operator + Operator.
                Resource.FavoritesGroups.Value(rowIndex).ReadWriteAccess.Value = If(CBool(.Cells("operatorWrite").Value), LcdUserAccessRight.Guest, LcdUserAccessRight.[Operator]) _
                     + If(CBool(.Cells("guestWrite").Value), LcdUserAccessRight.Guest, LcdUserAccessRight.[Operator])
                Resource.FavoritesGroups.Value(rowIndex).ReadOnlyAccess.Value = If(CBool(.Cells("operatorRead").Value), LcdUserAccessRight.Guest, LcdUserAccessRight.[Operator]) _
                     + If(CBool(.Cells("guestRead").Value), LcdUserAccessRight.Guest, LcdUserAccessRight.[Operator])
            End With
        Next
    End Sub

    ''' <summary>
    ''' Locked boxes get a flat, dimmed look; an unlocked box gets a fresh copy of the default
    ''' style, which also drops the dimmed fore color.
    ''' </summary>
    Private Sub UpdateCheckBoxReadOnlyState(ByVal chkBoxCell As DataGridViewCheckBoxCell)
        If chkBoxCell.ReadOnly Then
            chkBoxCell.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            chkBoxCell.Style.ForeColor = SystemColors.ControlDark
        Else
            chkBoxCell.FlatStyle = System.Windows.Forms.FlatStyle.Standard
            chkBoxCell.Style = m_DefaultCheckBoxStyle.Clone()
        End If
    End Sub

    Private Sub LcdScreenFavoritesGroupPermissions_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        If Not Me.Enabled Then
            dgvFavoritesGroupAccess.DefaultCellStyle.BackColor = SystemColors.Control
            dgvFavoritesGroupAccess.DefaultCellStyle.ForeColor = SystemColors.GrayText
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.GrayText
            ' Clearing the current cell removes the selection highlight while the grid looks
            ' disabled.
            dgvFavoritesGroupAccess.CurrentCell = Nothing
            dgvFavoritesGroupAccess.ReadOnly = True
        Else
            dgvFavoritesGroupAccess.DefaultCellStyle.BackColor = SystemColors.Window
            dgvFavoritesGroupAccess.DefaultCellStyle.ForeColor = SystemColors.ControlText
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Window
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.ControlText
            dgvFavoritesGroupAccess.ReadOnly = False
        End If
    End Sub

    Private Sub dgvFavoritesGroupAccess_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvFavoritesGroupAccess.CellMouseUp
        lblFavoritesGroups.Focus()
    End Sub


    ''' <summary>
    ''' Swapping the resource moves the Inserted and Removed subscriptions from the old user list to
    ''' the new one, so only the current resource's user list calls back into this control.
    ''' </summary>
    Public Property Resource As IPLcdScreenResource
        Get
            Return m_LcdResource
        End Get
        Set(ByVal value As IPLcdScreenResource)
            If m_LcdResource IsNot Nothing Then
                RemoveHandler m_LcdResource.Users.Value.Inserted, AddressOf OnUserInserted
                RemoveHandler m_LcdResource.Users.Value.Removed, AddressOf OnUserRemoved
            End If

            m_LcdResource = value
            If m_LcdResource IsNot Nothing Then
                AddHandler m_LcdResource.Users.Value.Inserted, AddressOf OnUserInserted
                AddHandler m_LcdResource.Users.Value.Removed, AddressOf OnUserRemoved
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any insertion into or removal from the user list re-evaluates the enabled state.
    ''' </summary>
    Private Sub OnUserInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of LcdScreenUserInfo))
        UpdateEnabled()
    End Sub

    Private Sub OnUserRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of LcdScreenUserInfo))
        UpdateEnabled()
    End Sub

    Private Sub LcdScreenFavoritesGroupPermissions_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Setting no resource unhooks the user list of the current one.
        Me.Resource = Nothing
    End Sub

    Private Sub UpdateEnabled()
    End Sub

End Class
