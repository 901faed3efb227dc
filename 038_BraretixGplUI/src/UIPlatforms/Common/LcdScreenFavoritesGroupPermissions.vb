' Edits access rights for LCD screen favorite groups in a grid with one row per group and
' checkboxes for operator read, operator write, guest read and guest write. Rows are built only at
' Load, from FavoriteGroups. After that, each committed cell change reruns one pass over all rows.
' That pass enforces the implied permissions, locks and greys the implied boxes, and writes the
' four flags back into the list entry that has the same index. Enabling or disabling the control
' restyles the grid and switches it between read-only and editable.
Namespace UIPlatforms.Common
Public Class LcdScreenFavoritesGroupPermissions
    Private PermissionWriteLockedToolTip As String = "Can't unckeck while write permission is enabled"
    Private PermissionGuestReadLockedToolTip As String = "Can't unckeck while guest read permission is enabled"
    Private PermissionGuestWriteLockedToolTip As String = "Can't unckeck while guest write permission is enabled"

    ''' <summary>
    ''' Rows map to this list by position, and its entries are updated in place as the boxes change.
    ''' </summary>
    Private m_FavoriteGroups As List(Of Model.Configuration.Common.LcdScreenFavoriteGroupInfo) = New List(Of Model.Configuration.Common.LcdScreenFavoriteGroupInfo)

    ''' <summary>
    ''' Captured from an unlocked checkbox at load and cloned back onto cells when they unlock; it
    ''' stays Nothing when there are no groups, and then no cell ever uses it.
    ''' </summary>
    Private m_DefaultCheckBoxStyle As DataGridViewCellStyle

    Public Property FavoriteGroups As List(Of Model.Configuration.Common.LcdScreenFavoriteGroupInfo)
        Get
            Return m_FavoriteGroups
        End Get
        Set(value As List(Of Model.Configuration.Common.LcdScreenFavoriteGroupInfo))
            m_FavoriteGroups = value
        End Set
    End Property

    Private Sub LcdScreenFavoritesGroupPermissions_Load() Handles MyClass.Load
        For Each fvGroup As Model.Configuration.Common.LcdScreenFavoriteGroupInfo In Me.FavoriteGroups
            Dim indexRow As Integer = dgvFavoritesGroupAccess.Rows.Add(fvGroup.GroupName, fvGroup.OperatorReadAccess, fvGroup.OperatorWriteAccess, fvGroup.GuestReadAccess, fvGroup.GuestWriteAccess)
            ' Only the name column is locked here; UpdateGridViewPermissionsAndValues sets the
            ' checkbox locks.
            dgvFavoritesGroupAccess.Rows(indexRow).Cells("favoritesGroup").ReadOnly = True
        Next

        If FavoriteGroups.Count > 0 Then
            ' Taken before the first update pass, while guestRead still has its untouched style.
            m_DefaultCheckBoxStyle = dgvFavoritesGroupAccess.Rows(0).Cells("guestRead").Style.Clone()
        End If

        ' Applies the rules to the stored flags and writes the result back at once; a group with
        ' only guest write comes out with all four flags set.
        Me.UpdateGridViewPermissionsAndValues()

        ' With more than seven groups, for example eight, both header labels move 18 px to the
        ' left.
        If FavoriteGroups.Count > 7 Then
            lblOperator.Location = New Point(lblOperator.Location.X - 18, lblOperator.Location.Y)
            lblGuest.Location = New Point(lblGuest.Location.X - 18, lblGuest.Location.Y)
        End If
    End Sub

    Private Sub dgvFavoritesGroupAccess_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvFavoritesGroupAccess.CellValueChanged
        ' A negative row index is a header cell, which holds no permission.
        If e.RowIndex < 0 Then
            Return
        End If

        Me.UpdateGridViewPermissionsAndValues()
    End Sub

    Private Sub UpdateGridViewPermissionsAndValues()
        ' Row i is treated as FavoriteGroups(i), so rows must stay in step with the list in count
        ' and order.
        For iIndexRow As Integer = 0 To dgvFavoritesGroupAccess.Rows.Count - 1
            Dim rowView As DataGridViewRow = dgvFavoritesGroupAccess.Rows(iIndexRow)
            ' Order matters: guestRead and operatorWrite come from guestWrite first, and
            ' operatorRead is then derived from those new values, so one pass covers the whole
            ' chain. CBool turns an unset cell value into False.
            rowView.Cells("guestRead").Value = CBool(rowView.Cells("guestRead").Value) OrElse CBool(rowView.Cells("guestWrite").Value)
            rowView.Cells("guestRead").ReadOnly = CBool(rowView.Cells("guestWrite").Value)
            rowView.Cells("guestRead").ToolTipText = If(rowView.Cells("guestRead").ReadOnly, PermissionWriteLockedToolTip, String.Empty)

            rowView.Cells("operatorWrite").Value = CBool(rowView.Cells("operatorWrite").Value) OrElse CBool(rowView.Cells("guestWrite").Value)
            rowView.Cells("operatorWrite").ReadOnly = CBool(rowView.Cells("guestWrite").Value)
            rowView.Cells("operatorWrite").ToolTipText = If(CBool(rowView.Cells("guestWrite").Value), PermissionGuestWriteLockedToolTip, String.Empty)

            rowView.Cells("operatorRead").Value = CBool(rowView.Cells("operatorRead").Value) OrElse CBool(rowView.Cells("guestRead").Value) OrElse CBool(rowView.Cells("operatorWrite").Value)
            rowView.Cells("operatorRead").ReadOnly = CBool(CBool(rowView.Cells("guestRead").Value) OrElse CBool(rowView.Cells("operatorWrite").Value))
            ' When guest read and operator write are both on, the tooltip names guest read.
            If CBool(rowView.Cells("guestRead").Value) Then
                rowView.Cells("operatorRead").ToolTipText = PermissionGuestReadLockedToolTip
            ElseIf CBool(rowView.Cells("operatorWrite").Value) Then
                rowView.Cells("operatorRead").ToolTipText = PermissionWriteLockedToolTip
            Else
                rowView.Cells("operatorRead").ToolTipText = String.Empty
            End If

            ' Restyles only after every ReadOnly flag in the row is final.
            UpdateCheckBoxReadOnlyState(CType(rowView.Cells("guestRead"), DataGridViewCheckBoxCell))
            UpdateCheckBoxReadOnlyState(CType(rowView.Cells("operatorRead"), DataGridViewCheckBoxCell))
            UpdateCheckBoxReadOnlyState(CType(rowView.Cells("operatorWrite"), DataGridViewCheckBoxCell))

            ' All four flags are copied back for every row, not only for the row that changed.
            FavoriteGroups(iIndexRow).OperatorWriteAccess = CBool(rowView.Cells("operatorWrite").Value)
            FavoriteGroups(iIndexRow).OperatorReadAccess = CBool(rowView.Cells("operatorRead").Value)
            FavoriteGroups(iIndexRow).GuestReadAccess = CBool(rowView.Cells("guestRead").Value)
            FavoriteGroups(iIndexRow).GuestWriteAccess = CBool(rowView.Cells("guestWrite").Value)
        Next
    End Sub

    Private Sub UpdateCheckBoxReadOnlyState(chkBoxCell As DataGridViewCheckBoxCell)
        ' Locked cells look flat and dim; unlocked cells get a fresh clone of the stored style, so
        ' no two cells share one style object.
        If chkBoxCell.ReadOnly Then
            chkBoxCell.FlatStyle = FlatStyle.Flat
            chkBoxCell.Style.ForeColor = SystemColors.ControlDark
        Else
            chkBoxCell.FlatStyle = FlatStyle.Standard
            chkBoxCell.Style = m_DefaultCheckBoxStyle.Clone()
        End If
    End Sub

    Private Sub LcdScreenFavoritesGroupPermissions_EnabledChanged(sender As Object, e As EventArgs) Handles MyClass.EnabledChanged
        If Not Enabled Then
            dgvFavoritesGroupAccess.DefaultCellStyle.BackColor = SystemColors.Control
            dgvFavoritesGroupAccess.DefaultCellStyle.ForeColor = SystemColors.GrayText
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.GrayText
            ' Clearing CurrentCell ends any active edit before the grid becomes read-only.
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
        ' Moving focus off the grid ends the checkbox edit, so its value is committed and
        ' CellValueChanged runs right after the click.
        lblFavoritesGroups.Focus()
    End Sub
End Class
End Namespace
