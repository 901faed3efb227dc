' A dialog that lists resources taken from ResourceManager for each type in SelectableTypes, lets
' the user narrow the rows with a text filter, and copies the chosen rows into SelectedResources.
' The caller sets ResourceManager, SelectableTypes, MultipleSelect, any preselected items and an
' optional SelectionCallback before the form loads, because Load builds the grid and reads these
' values then. OK applies the selection and closes, and Cancel empties the list. When a callback
' is set, the Select button or Enter in the grid passes the current choice to it and leaves the
' form open.
Imports Braretix.Gpl.Model.IP.Configuration
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.Common.Configuration
Imports Braretix.Gpl.UI.Model.Configuration.Interfaces
Imports Braretix.Network.Win
Imports Braretix.Win.Controls
Imports Infragistics.Win

Public Class BacnetIPResourceSelectionForm

#Region "Nested Types"

    ''' <summary>
    ''' Grid that sorts any column whose Tag is set by type display name plus a zero-padded
    ''' one-based index rather than by cell text; rows whose Tag is not a ResourceUsageInfo fall
    ''' back to the default comparison.
    ''' </summary>
    Friend Class DataGridViewOverrideSortCompare
        Inherits DataGridView

        Protected Overrides Sub OnSortCompare(e As DataGridViewSortCompareEventArgs)
            If e.Column.Tag IsNot Nothing Then
                Dim resourceInstance1 As ResourceUsageInfo = TryCast(Me.Rows.Item(e.RowIndex1).Tag, ResourceUsageInfo)
                Dim resourceInstance2 As ResourceUsageInfo = TryCast(Me.Rows.Item(e.RowIndex2).Tag, ResourceUsageInfo)
                If resourceInstance1 IsNot Nothing AndAlso resourceInstance2 IsNot Nothing Then
                    Dim resourceName1 As String = ResourceManager.GetResourceDisplayName(resourceInstance1.GetType())
                    Dim resourceName2 As String = ResourceManager.GetResourceDisplayName(resourceInstance2.GetType())

                    ' Zero padding makes the string compare numeric: indexes 1 and 9 become "0002"
                    ' and "0010", so 2 sorts before 10, whereas unpadded "10" would sort before
                    ' "2".
                    Dim s1 As String = String.Format("{0} {1:0000}", resourceName1, resourceInstance1.Index + 1)
                    Dim s2 As String = String.Format("{0} {1:0000}", resourceName2, resourceInstance2.Index + 1)
                    e.SortResult = String.Compare(s1, s2)
                    e.Handled = True
                End If
            End If
            MyBase.OnSortCompare(e)
        End Sub

    End Class

#End Region

#Region "Overrides"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

    Private Sub Form_OnLoad(sender As Object, e As EventArgs) Handles Me.Load

        UltraPanel1.BorderStyle = CType(4, UIElementBorderStyle)
        UltraPanel1.Appearance.BorderColor = SystemColors.ActiveBorder

        dgvResources.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' Read once at load, so changing MultipleSelect after the form is shown does not affect
        ' the grid.
        dgvResources.MultiSelect = Me.MultipleSelect

        ' Any non-null Tag marks this column for the custom comparison in
        ' DataGridViewOverrideSortCompare.
        colResourceNumber.Tag = New Object()

        Me.FillResourcesGrid()

        ' Deferred until the load handler has returned, so the button choice and the filter focus
        ' are applied to the shown form, using the callback as it stands at that moment.
        Me.BeginInvoke(Sub()
                           If (MyClass.SelectionCallback IsNot Nothing) Then
                               btnSelect.Visible = True
                               Me.AcceptButton = btnSelect
                           Else
                               Me.AcceptButton = btnOk
                               btnSelect.Visible = False
                           End If
                           txtFilter.Focus()
                       End Sub)

    End Sub
    Private Sub Form_OnClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Clearing raises ValueChanged, which shows every row again, so a reused form opens
        ' unfiltered.
        txtFilter.Clear()

    End Sub

    Private Sub OnOkClick(sender As Object, e As EventArgs) Handles btnOk.Click
        ' The form stays open while any child control reports a binding error.
        If ObjectBindingHelper.IsChildInError(Me) = False Then
            Me.ApplyGridSelection()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub OnCancelClick(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' An empty list tells the caller that nothing was chosen.
        SelectedResources.Clear()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnSelectClick(sender As Object, e As EventArgs) Handles btnSelect.Click

        Me.ApplyGridSelection()

    End Sub

#Region "Filter"

    ''' <summary>
    ''' A row stays visible when any string cell contains the filter text, ignoring case; non-string
    ''' cells such as the image are skipped. For example, "ab" becomes the Like pattern "*ab*",
    ''' which matches "Label". Because the text is used as a Like pattern, characters such as [ ? #
    ''' act as wildcards, and a pattern that throws hides that row and every row after it.
    ''' </summary>
    Private Sub OnFilterValueChanged(sender As Object, e As EventArgs) Handles txtFilter.ValueChanged

        LayoutLogic.SuspendLayout(Me.dgvResources)
        Try

            Dim exitLoop As Boolean = False
            For Each row As DataGridViewRow In Me.dgvResources.Rows
                Dim makeVisible As Boolean = False
                If (String.IsNullOrEmpty(Me.txtFilter.Text) = True) Then

                    'Show all 
                    makeVisible = True

                ElseIf (exitLoop = True) Then

                    'No more processing
                    makeVisible = False

                Else

                    For Each cell As DataGridViewCell In row.Cells
                        If (TypeOf cell.Value Is String) Then
                            Try
                                If (cell.Value.ToLower Like ("*" + Me.txtFilter.Text + "*").ToLower) Then
                                    makeVisible = True
                                    Exit For
                                End If
                            Catch
                                exitLoop = True
                                makeVisible = False
                                Exit For
                            End Try
                        End If

                    Next

                End If

                'Apply
                row.Visible = makeVisible

            Next

        Finally

            LayoutLogic.ResumeLayout(Me.dgvResources)
            ' The clear button is shown only while there is filter text.
            Me.txtFilter.ButtonsRight(0).Visible = (String.IsNullOrEmpty(Me.txtFilter.Text) = False)

        End Try

    End Sub

    Private Sub OnFilterClearClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles txtFilter.EditorButtonClick

        txtFilter.Clear()
        txtFilter.Focus()

    End Sub

    ''' <summary>
    ''' With OnFilterKeyDown, lets the user move between the filter and the grid by keyboard: Down
    ''' enters the grid, and Up on the top row with no scroll offset returns to the filter.
    ''' </summary>
    Private Sub OnResourcesGridKeyDown(sender As Object, e As KeyEventArgs) Handles dgvResources.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter

                Me.ApplyGridSelection()
                e.SuppressKeyPress = True

            Case Keys.Tab

                CType(If(e.Shift = False, btnSelect, txtFilter), Control).Focus()

                e.SuppressKeyPress = True

            Case Keys.Up

                If (dgvResources.CurrentRow IsNot Nothing AndAlso dgvResources.CurrentRow.Index = dgvResources.FirstDisplayedScrollingRowIndex AndAlso dgvResources.VerticalScrollingOffset = 0) Then
                    txtFilter.Focus()
                    e.SuppressKeyPress = True
                End If

        End Select

    End Sub

    Private Sub OnFilterKeyDown(sender As Object, e As KeyEventArgs) Handles txtFilter.KeyDown

        Select Case e.KeyCode
            Case Keys.Down

                dgvResources.Focus()
                e.SuppressKeyPress = True

        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Builds one row per resource, in SelectableTypes order. The HashSet keeps a resource returned
    ''' for several types from appearing twice, and rows are preselected when they are already in
    ''' SelectedResources.
    ''' </summary>
    Private Sub FillResourcesGrid()

        dgvResources.Rows.Clear()

        If (Me.ResourceManager IsNot Nothing) Then

            LayoutLogic.SuspendLayout(dgvResources)

            Try

                Dim list As New HashSet(Of ResourceUsageInfo)
                For Each selectableType In Me.SelectableTypes
                    Dim instances As System.Collections.Generic.List(Of ResourceUsageInfo) = ResourceManager.GetResources(selectableType, True)
                    For Each resourceInstance In instances
                        If list.Contains(resourceInstance) = False Then
                            Dim row = New DataGridViewRow()
                            row.CreateCells(dgvResources, resourceInstance.GetImage(), resourceInstance.GetDefaultNameToDisplay(), resourceInstance.Name, resourceInstance.Description)
                            row.Tag = resourceInstance
                            dgvResources.Rows.Add(row)
                            ' The row must be added to the grid before its Selected flag can be
                            ' set.
                            row.Selected = SelectedResources.Contains(resourceInstance)
                            list.Add(resourceInstance)
                        End If
                    Next
                Next

                ' Sorting through the tagged column orders rows by type name and index, via
                ' DataGridViewOverrideSortCompare.
                dgvResources.Sort(colResourceNumber, System.ComponentModel.ListSortDirection.Ascending)

                If (Me.SelectedResources.Count = 0) Then
                    ' Removes the selection the grid gives its current row by default, so an empty
                    ' preselection shows no highlighted row.
                    dgvResources.ClearSelection()
                End If

            Finally
                LayoutLogic.ResumeLayout(dgvResources)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds SelectedResources from the selected rows that are still visible, so rows hidden by
    ''' the filter are dropped even if they were selected. It then clears the grid selection and
    ''' passes the list to the callback.
    ''' </summary>
    Private Sub ApplyGridSelection()

        Me.SelectedResources.Clear()

        For Each selectedRow As DataGridViewRow In dgvResources.SelectedRows

            'Apply
            If (TypeOf selectedRow.Tag Is ResourceUsageInfo) AndAlso (selectedRow.Visible = True) Then
                Me.SelectedResources.Add(CType(selectedRow.Tag, ResourceUsageInfo))
            End If

        Next

        dgvResources.ClearSelection()

        If (Me.m_SelectionCallback IsNot Nothing) Then
            ' The callback receives the form's own list instance, which the next apply or Cancel
            ' clears.
            Me.m_SelectionCallback.Invoke(Me.SelectedResources)
        End If


        txtFilter.Focus()

    End Sub

#Region "Properties"

    Private m_ResourceManager As ResourceManager
    ''' <summary>
    ''' Read-only and initially empty; the caller adds types to it, and with none the grid stays
    ''' empty.
    ''' </summary>
    Private m_SelectableTypes As New List(Of Type)
    Private m_MultiSelect As Boolean
    ''' <summary>
    ''' Serves as both input, for preselecting rows at load, and output, holding the result after
    ''' OK, Select or Cancel.
    ''' </summary>
    Private m_SelectedResources As New List(Of ResourceUsageInfo)
    Private m_SelectionCallback As Action(Of List(Of ResourceUsageInfo))

    Public Property ResourceManager As ResourceManager
        Get
            Return m_ResourceManager
        End Get
        Set(value As ResourceManager)
            m_ResourceManager = value
        End Set
    End Property

    Public ReadOnly Property SelectableTypes As List(Of Type)
        Get
            Return m_SelectableTypes
        End Get
    End Property

    Public Property MultipleSelect As Boolean
        Get
            Return m_MultiSelect
        End Get
        Set(value As Boolean)
            m_MultiSelect = value
        End Set
    End Property

    Public ReadOnly Property SelectedResources As List(Of ResourceUsageInfo)
        Get
            Return m_SelectedResources
        End Get
    End Property

    Public Property SelectionCallback As Action(Of List(Of ResourceUsageInfo))
        Get
            Return m_SelectionCallback
        End Get
        Set(value As Action(Of List(Of ResourceUsageInfo)))
            m_SelectionCallback = value
        End Set
    End Property

#End Region


End Class
