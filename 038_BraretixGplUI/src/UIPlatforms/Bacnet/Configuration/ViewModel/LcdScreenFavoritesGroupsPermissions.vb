Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Collections

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
Public Class LcdScreenFavoritesGroupsPermissions

    Dim PermissionWriteLockedToolTip As String = "Can't unckeck while write permission is enabled"
    Dim PermissionGuestReadLockedToolTip As String = "Can't unckeck while guest read permission is enabled"
    Dim PermissionGuestWriteLockedToolTip As String = "Can't unckeck while guest write permission is enabled"

#Region " Fields "

    Private m_LcdResource As BacnetLcdScreenResourceViewModel
    Private m_DefaultCheckBoxStyle As DataGridViewCellStyle

#End Region '  Fields 

#Region " Public Methods "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region '  Public Methods 

#Region " Events "

    ''' <summary>
    ''' Resource must be set before the control loads. The grid is filled once from
    ''' Resource.FavoritesGroups, with one row per group in list order.
    ''' </summary>
    Private Sub LcdScreenFavoritesGroupPermissions_Load() Handles MyBase.Load

        For Each favoritesGroup As CommonLcdScreenFavoriteGroupInfo In Resource.FavoritesGroups.Value
            ' Access values count the roles denied: 0 grants operator and guest, 1 grants operator
            ' only, 2 grants neither. So the operator has the right at 1 or less, and the guest
            ' only at 0.
            Dim rowNumber As Integer = dgvFavoritesGroupAccess.Rows.Add(favoritesGroup.Name.Value, CInt(favoritesGroup.ReadOnlyAccess.Value) <= 1, CInt(favoritesGroup.ReadWriteAccess.Value) <= 1, CInt(favoritesGroup.ReadOnlyAccess.Value) <= 0, CInt(favoritesGroup.ReadWriteAccess.Value) <= 0)

            ' Lock the row name cell
            CType(dgvFavoritesGroupAccess.Rows(rowNumber).Cells("favoritesGroup"), DataGridViewTextBoxCell).ReadOnly = True
        Next

        If Resource.FavoritesGroups.Value.Count > 0 Then
            ' This is captured before any cell is restyled as locked, so it holds the unlocked
            ' look that is restored later. With no groups there are no rows, so no check box is
            ' ever restyled.
            m_DefaultCheckBoxStyle = dgvFavoritesGroupAccess.Rows(0).Cells("guestRead").Style.Clone()
        End If

        ' Update the state of the grid datas
        UpdateGridViewPermissionsAndValues()

        ' Update the enabled state according to the number of PanelUsers
        UpdateEnabled()

        ' Beyond 7 rows the vertical scroll bar narrows the grid and the Fill name column absorbs
        ' it. The check box columns then sit 18 pixels further left, and the headings follow them.
        If (Resource.FavoritesGroups.Value.Count > 7) Then
            ' Update grid header locations
            lblOperator.Location = New Point(lblOperator.Location.X - 18, lblOperator.Location.Y)
            lblGuest.Location = New Point(lblGuest.Location.X - 18, lblGuest.Location.Y)
        End If
    End Sub

    Private Sub dgvFavoritesGroupAccess_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvFavoritesGroupAccess.CellValueChanged
        ' Without row selected, do nothing.
        If (e.RowIndex < 0) Then
            Return
        End If

        ' Every row is recomputed, not just the edited one, and the model is rewritten from the
        ' grid.
        UpdateGridViewPermissionsAndValues()
    End Sub

    ''' <summary>
    ''' Enforces two rules: guest write implies guest read and operator write, and guest read or
    ''' operator write implies operator read. The result is then written to the model. The operator
    ''' read step must come last because it depends on the updated values of the other two.
    ''' </summary>
    Private Sub UpdateGridViewPermissionsAndValues()
        ' Update the permissions according to the access given for the row
        For rowIndex As Integer = 0 To dgvFavoritesGroupAccess.Rows.Count - 1
            Dim row As DataGridViewRow = dgvFavoritesGroupAccess.Rows(rowIndex)

            ' If the guest is able to write, grant read
            row.Cells("guestRead").Value = (CType(row.Cells("guestRead").Value, Boolean) OrElse (CType(row.Cells("guestWrite").Value, Boolean)))
            ' Locking the cell keeps an implied permission from being unchecked while its source
            ' is on. Unchecking guest write unlocks it but leaves it checked.
            row.Cells("guestRead").ReadOnly = CType(row.Cells("guestWrite").Value, Boolean)
            row.Cells("guestRead").ToolTipText = If(row.Cells("guestRead").ReadOnly, PermissionWriteLockedToolTip, String.Empty)

            ' If the guest is able to write, grant operator write
            row.Cells("operatorWrite").Value = (CType(row.Cells("operatorWrite").Value, Boolean) OrElse (CType(row.Cells("guestWrite").Value, Boolean)))
            row.Cells("operatorWrite").ReadOnly = CType(row.Cells("guestWrite").Value, Boolean)
            row.Cells("operatorWrite").ToolTipText = If(CType(row.Cells("guestWrite").Value, Boolean), PermissionGuestWriteLockedToolTip, String.Empty)

            ' If the guest or operator is able to read, grant operator to read
            row.Cells("operatorRead").Value = (CType(row.Cells("operatorRead").Value, Boolean) OrElse CType(row.Cells("guestRead").Value, Boolean)) OrElse CType(row.Cells("operatorWrite").Value, Boolean)
            row.Cells("operatorRead").ReadOnly = (CType(row.Cells("guestRead").Value, Boolean) OrElse CType(row.Cells("operatorWrite").Value, Boolean))
            If CType(row.Cells("guestRead").Value, Boolean) Then
                row.Cells("operatorRead").ToolTipText = PermissionGuestReadLockedToolTip
            ElseIf CType(row.Cells("operatorWrite").Value, Boolean) Then
                row.Cells("operatorRead").ToolTipText = PermissionWriteLockedToolTip
            Else
                row.Cells("operatorRead").ToolTipText = String.Empty
            End If

            ' Update the state of the checkBoxes.
            UpdateCheckBoxReadOnlyState(CType(row.Cells("guestRead"), DataGridViewCheckBoxCell))
            UpdateCheckBoxReadOnlyState(CType(row.Cells("operatorRead"), DataGridViewCheckBoxCell))
            UpdateCheckBoxReadOnlyState(CType(row.Cells("operatorWrite"), DataGridViewCheckBoxCell))

            ' Finally, Update the values in the resource model from the module
            Resource.FavoritesGroups.Value(rowIndex).ReadWriteAccess.Value = CType((If(CType(row.Cells("operatorWrite").Value, Boolean), 0, 1) + If(CType(row.Cells("guestWrite").Value, Boolean), 0, 1)), CommonLcdScreenUserInfo.LcdUserAccessRight)
            Resource.FavoritesGroups.Value(rowIndex).ReadOnlyAccess.Value = CType((If(CType(row.Cells("operatorRead").Value, Boolean), 0, 1) + If(CType(row.Cells("guestRead").Value, Boolean), 0, 1)), CommonLcdScreenUserInfo.LcdUserAccessRight)

        Next '  rowIndex 

    End Sub

    ''' <summary>
    ''' Update the state of the checkBox according to their ReadOnly state.
    ''' </summary>
    ''' <param name="chkBoxCell">the checkbox concerned</param>
    Private Sub UpdateCheckBoxReadOnlyState(ByVal chkBoxCell As DataGridViewCheckBoxCell)
        If chkBoxCell.ReadOnly Then
            chkBoxCell.FlatStyle = FlatStyle.Flat
            chkBoxCell.Style.ForeColor = SystemColors.ControlDark

        Else
            chkBoxCell.FlatStyle = FlatStyle.Standard
            ' Each cell gets a fresh clone, because a shared style instance would let a later
            ' ForeColor change on one cell affect every cell using it. This is only reached from
            ' the row loop, so m_DefaultCheckBoxStyle has been set.
            chkBoxCell.Style = m_DefaultCheckBoxStyle.Clone()

        End If
    End Sub

    Private Sub LcdScreenFavoritesGroupPermissions_EnabledChanged(sender As Object, e As EventArgs) Handles MyBase.EnabledChanged
        If Not Me.Enabled Then
            dgvFavoritesGroupAccess.DefaultCellStyle.BackColor = SystemColors.Control
            dgvFavoritesGroupAccess.DefaultCellStyle.ForeColor = SystemColors.GrayText
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
            dgvFavoritesGroupAccess.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.GrayText
            ' Clearing the current cell removes the selection highlight while the grid is shown as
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

    Private Sub dgvFavoritesGroupAccess_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvFavoritesGroupAccess.CellMouseUp
        ' Set focus to avoid display readOnly check box as highlighted after clicking on it
        lblFavoritesGroups.Focus()
    End Sub

    Private Sub OnUserInserted(sender As Object, e As PowerListEventArgs(Of CommonLcdScreenUserInfo))

        ' Update the enabled state according to the number of PanelUsers
        UpdateEnabled()
    End Sub

    Private Sub OnUserRemoved(sender As Object, e As PowerListEventArgs(Of CommonLcdScreenUserInfo))

        ' Update the enabled state according to the number of PanelUsers
        UpdateEnabled()
    End Sub

#End Region '  Events 

#Region " Properties "

    Public Property Resource As BacnetLcdScreenResourceViewModel
        Get
            Return m_LcdResource
        End Get
        Set(value As BacnetLcdScreenResourceViewModel)
            ' Handlers move from the old users list to the new one, so a replaced resource no
            ' longer notifies this control.
            If (m_LcdResource IsNot Nothing) Then
                RemoveHandler m_LcdResource.Users.Value.Inserted, AddressOf OnUserInserted
                RemoveHandler m_LcdResource.Users.Value.Removed, AddressOf OnUserRemoved
            End If

            m_LcdResource = value

            If (m_LcdResource IsNot Nothing) Then
                AddHandler m_LcdResource.Users.Value.Inserted, AddressOf OnUserInserted
                AddHandler m_LcdResource.Users.Value.Removed, AddressOf OnUserRemoved
            End If
        End Set
    End Property

#End Region '  Properties

#Region " Private Methods "

    Private Sub UpdateEnabled()
    End Sub

#End Region '  Private Methods 


End Class
End Namespace
