Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
''' <summary>
''' Displays a list of the Lcd screen permissions for each favorites group
''' </summary>
''' <remarks>Follows specifications defined in the DMS Ethernet Lcd screen functional specifications</remarks>
Public Class LcdScreenFavoritesGroupsPermissions
    Private PermissionWriteLockedToolTip As String = "Can't unckeck while write permission is enabled"
    Private PermissionGuestReadLockedToolTip As String = "Can't unckeck while guest read permission is enabled"
    Private PermissionGuestWriteLockedToolTip As String = "Can't unckeck while guest write permission is enabled"

    Private m_LcdResource As ShortStackLcdScreenResourceViewModel
    ''' <summary>
    ''' Lcd screen resource to display the permissions of
    ''' </summary>
    Public Property Resource() As ShortStackLcdScreenResourceViewModel
        Get
            Return m_LcdResource
        End Get
        Set(ByVal value As ShortStackLcdScreenResourceViewModel)
            ' Unhook the previous resource so its user list no longer calls into this control.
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
    ''' Load values and permissions
    ''' </summary>
    Private Sub LcdScreenFavoritesGroupPermissions_Load() Handles Me.Load
        ' Add a row for each favorites group and initialize values
        For Each favoritesGroupInfo As CommonLcdScreenFavoriteGroupInfo In Resource.FavoritesGroups.Value
            ' Resource must be set before the control loads. Access levels map onto ticks: 0 ticks
            ' both users, 1 ticks only operator, and 2 or more ticks neither. Example:
            ' ReadOnlyAccess 1 with ReadWriteAccess 2 ticks only operator R.
            Dim rowIndex As Integer = dgvFavoritesGroupAccess.Rows.Add(
                favoritesGroupInfo.Name.Value,                          ' favoritesGroup
                CInt(favoritesGroupInfo.ReadOnlyAccess.Value) <= 1,     ' operatorRead
                CInt(favoritesGroupInfo.ReadWriteAccess.Value) <= 1,    ' operatorWrite
                CInt(favoritesGroupInfo.ReadOnlyAccess.Value) <= 0,     ' guestRead
                CInt(favoritesGroupInfo.ReadWriteAccess.Value) <= 0     ' guestWrite
                )
            ' Prevent display of a pencil icon when editing a textbox cell
            CType(dgvFavoritesGroupAccess.Rows(rowIndex).Cells("favoritesGroup"), DataGridViewTextBoxCell).ReadOnly = True
        Next

        ' Use the default one before applying the modifications
        If Resource.FavoritesGroups.Value.Count > 0 Then
            ' This is captured from the first row before any cell gets the locked look, so it
            ' holds the untouched style. With no groups it stays Nothing, which is harmless
            ' because UpdateCheckBoxReadOnlyState only runs for existing rows.
            m_DefaultCheckBoxStyle = dgvFavoritesGroupAccess.Rows(0).Cells("guestRead").Style.Clone()
        End If

        ' When the form is initially loaded, apply GUI specific properties to the gridview cells (on CellValuechanged method
        ' This is conditionned by changes in the grid cells to respect standard behavior on grid initialization
        UpdateGridViewPermissionsAndValues()
        UpdateEnabled()

        ' If the datagrid has more than 7 favorites groups, it has a scrollbar
        ' To avoid cropping data, it's necessary to move items on the left to give room to the scroll bar
        If Resource.FavoritesGroups.Value.Count > 7 Then
            ' Both headers move 18 pixels left to stay above their columns once the scrollbar
            ' shows. Example: Operator moves from x 171 to 153.
            lblOperator.Location = New Point(lblOperator.Location.X - 18, lblOperator.Location.Y)
            lblGuest.Location = New Point(lblGuest.Location.X - 18, lblGuest.Location.Y)
        End If
    End Sub

    ''' <summary>
    ''' Update permissions of the cells when a value has changed
    ''' </summary>
    Private Sub dgvFavoritesGroupAccess_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvFavoritesGroupAccess.CellValueChanged
        ' Header changes are ignored. Any real edit recomputes every row, not only the edited one.
        If e.RowIndex < 0 Then
            Return
        End If
        UpdateGridViewPermissionsAndValues()
    End Sub

    ''' <summary>
    ''' Updates the gridview state to reflect the values
    ''' </summary>
    ''' <remarks>
    ''' Implements rules defined in the DMS Ethernet Lcd screen functional specifications
    ''' Updates the state of the permissions and values according to the specifications has to be locked.
    ''' Since Infragistics 6.2 had a lot of unacceptable issues with its control, we keep the automatic change of permission
    ''' (example: when guestwrite is checked, we automatically checks all the other permissions because guest W includes every other
    ''' permissions). 
    ''' For the values, we try to be consistent with the state of the LCD regarding to the configured access rights. This means checking
    ''' again the box of the disabled values to be consistent with the rights.
    ''' </remarks>
    Private Sub UpdateGridViewPermissionsAndValues()
        ' Row i is written back to FavoritesGroups(i), so rows must stay in list order, and users
        ' can't add or delete rows. The call made on load also writes back, so stored levels come
        ' out normalized. Example: ReadWriteAccess 0 with ReadOnlyAccess 2 is saved with
        ' ReadOnlyAccess 0.
        For i As Integer = 0 To dgvFavoritesGroupAccess.Rows.Count - 1
            ' Order matters because operator R reads the guest R and operator W values set just
            ' before it. Ticking only guest W therefore ticks all four boxes in one pass.
            Dim dataRow As DataGridViewRow = dgvFavoritesGroupAccess.Rows(i)
            ' Guest Read: checked or disabled because of W
            dataRow.Cells("guestRead").Value = CBool(dataRow.Cells("guestRead").Value) OrElse CBool(dataRow.Cells("guestWrite").Value)
            ' Guest W implies guest R, so guest R stays ticked and locked while guest W is ticked.
            dataRow.Cells("guestRead").ReadOnly = CBool(dataRow.Cells("guestWrite").Value)
            dataRow.Cells("guestRead").ToolTipText = If(dataRow.Cells("guestRead").ReadOnly, PermissionWriteLockedToolTip, String.Empty)
            ' Operator Write: checked or disabled because of guestW
            dataRow.Cells("operatorWrite").Value = CBool(dataRow.Cells("operatorWrite").Value) OrElse CBool(dataRow.Cells("guestWrite").Value)
            dataRow.Cells("operatorWrite").ReadOnly = CBool(dataRow.Cells("guestWrite").Value)
            dataRow.Cells("operatorWrite").ToolTipText = If(CBool(dataRow.Cells("guestWrite").Value), PermissionGuestWriteLockedToolTip, String.Empty)
            ' Operator Read: checked or disabled because of GuestW or OpeW or guestR
            dataRow.Cells("operatorRead").Value = CBool(dataRow.Cells("operatorRead").Value) OrElse CBool(dataRow.Cells("guestRead").Value) OrElse CBool(dataRow.Cells("operatorWrite").Value)
            dataRow.Cells("operatorRead").ReadOnly = CBool(dataRow.Cells("guestRead").Value) OrElse CBool(dataRow.Cells("operatorWrite").Value)
            ' When both locks apply, the tooltip gives the guest read reason.
            If CBool(dataRow.Cells("guestRead").Value) Then
                dataRow.Cells("operatorRead").ToolTipText = PermissionGuestReadLockedToolTip
            ElseIf CBool(dataRow.Cells("operatorWrite").Value) Then
                dataRow.Cells("operatorRead").ToolTipText = PermissionWriteLockedToolTip
            Else
                dataRow.Cells("operatorRead").ToolTipText = String.Empty
            End If

            ' GUI configuration end: make the combobox pretty
            UpdateCheckBoxReadOnlyState(dataRow.Cells("guestRead"))
            UpdateCheckBoxReadOnlyState(dataRow.Cells("operatorRead"))
            UpdateCheckBoxReadOnlyState(dataRow.Cells("operatorWrite"))

            ' Update access rights to be consistent with the gridview
            Resource.FavoritesGroups.Value(i).ReadWriteAccess.Value = CType(If(Not CBool(dataRow.Cells("operatorWrite").Value), 1, 0) + If(Not CBool(dataRow.Cells("guestWrite").Value), 1, 0), CommonLcdScreenUserInfo.LcdUserAccessRight)
            Resource.FavoritesGroups.Value(i).ReadOnlyAccess.Value = CType(If(Not CBool(dataRow.Cells("operatorRead").Value), 1, 0) + If(Not CBool(dataRow.Cells("guestRead").Value), 1, 0), CommonLcdScreenUserInfo.LcdUserAccessRight)
        Next
    End Sub

    ''' <summary>
    ''' The default DataGridViewCheckBoxCell flatstyle by default overlaps the form background, making the control too small
    ''' This will apply a flat effect to locked cells, similar to the infragistics control
    ''' </summary>
    ''' <param name="chkBoxCell">CheckBoxCell to change the state of</param>
    Private m_DefaultCheckBoxStyle As DataGridViewCellStyle
    Private Sub UpdateCheckBoxReadOnlyState(ByVal chkBoxCell As DataGridViewCheckBoxCell)
        ' Give a useful feedback to the user
        If chkBoxCell.ReadOnly Then
            chkBoxCell.FlatStyle = FlatStyle.Flat
            chkBoxCell.Style.ForeColor = SystemColors.ControlDark
            Return
        End If

        chkBoxCell.FlatStyle = FlatStyle.Standard
        ' The style is cloned per cell so no two cells share one style object.
        chkBoxCell.Style = m_DefaultCheckBoxStyle.Clone()
    End Sub

    ''' <summary>
    ''' When disabling the form, to avoid leaving the checkboxes with popular colors leading to confusion on the true state (given that
    ''' we experienced some issues on grayed out checkboxes), gray it out manually by setting the default cell style to control to make the
    ''' control like a transparent fill of the enclosing control with grey texts.
    ''' </summary>
    Private Sub LcdScreenFavoritesGroupPermissions_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        If Not Enabled Then
            dgvFavoritesGroupAccess.DefaultCellStyle.BackColor = SystemColors.Control
            dgvFavoritesGroupAccess.DefaultCellStyle.ForeColor = SystemColors.GrayText
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.GrayText
            ' Clearing the current cell keeps no selection highlight visible while the control is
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

    ''' <summary>
    ''' Manually removes the focus from a checkbox to avoid appearing checked when the user clicks outside of the cell
    ''' </summary>
    Private Sub dgvFavoritesGroupAccess_CellMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvFavoritesGroupAccess.CellMouseUp
        Me.lblFavoritesGroups.Focus()
    End Sub

    Private Sub OnUserInserted(ByVal sender As Object, ByVal e As [Shared].Collections.PowerListEventArgs(Of CommonLcdScreenUserInfo))
        UpdateEnabled()
    End Sub
    Private Sub OnUserRemoved(ByVal sender As Object, ByVal e As [Shared].Collections.PowerListEventArgs(Of CommonLcdScreenUserInfo))
        UpdateEnabled()
    End Sub

    Private Sub UpdateEnabled()
    End Sub

End Class
End Namespace
