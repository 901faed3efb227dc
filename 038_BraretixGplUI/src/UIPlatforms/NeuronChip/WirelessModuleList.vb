' Lets the user pick, add or delete the wireless module resources of the current project, and
' reports the choice back to the caller. The caller sets Application and
' SelectedModuleResourceIndex, then calls LoadWirelessModules, which fills the grid from the
' resource manager and preselects the matching row. Clicking a row or pressing Enter stores that
' module's index, sets SelectionDone and closes the host form, so the caller reads both properties
' after the form closes. A type converter at the end shows a wireless module block as "Not Set" or
' as its one-based module name.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon

Namespace UIPlatforms.NeuronChip
Public Class WirelessModuleList

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property
    Private m_Application As GplApplication

    ''' <summary>
    ''' Serves as both input and output: on load it picks the row to preselect, and after a
    ''' selection or a successful add it holds the chosen resource's index.
    ''' </summary>
    Public Property SelectedModuleResourceIndex() As Integer
        Get
            Return m_SelectedModuleResourceIndex
        End Get
        Set(ByVal value As Integer)
            m_SelectedModuleResourceIndex = value
        End Set
    End Property
    Private m_SelectedModuleResourceIndex As Integer

    Public Property WirelessModule() As WirelessModule
        Get
            Return m_WirelessModule
        End Get
        Set(ByVal value As WirelessModule)
            m_WirelessModule = value
        End Set
    End Property
    Private m_WirelessModule As WirelessModule

    Public ReadOnly Property SelectionDone() As Boolean
        Get
            Return m_SelectionDone
        End Get
    End Property

    ''' <summary>
    ''' Rows are filled in the order the resource manager returns them and sorted afterwards, so the
    ''' row index used here says nothing about the final display order.
    ''' </summary>
    Public Sub LoadWirelessModules()
        Dim wirelessModules As List(Of ResourceUsageInfo) = m_Application.ProjectManager.Project.ResourceManager.GetResources _
        (GetType(NeuronChipWirelessModuleResource), True)

        m_Loading = True
        DataGridView1.RowCount = wirelessModules.Count
        m_RowToSelect = Nothing

        Dim rowIndex As Integer

        For Each moduleResource As NeuronChipWirelessModuleResource In wirelessModules
            ' The cell shows a one-based number, while the tag keeps the zero-based index padded
            ' to four digits for sorting. For example, index 9 gives the tag "0009" and index 10
            ' gives "0010".
            DataGridView1(NumberColumn.Name, rowIndex).Value = "Module " & (moduleResource.Index + 1)
            DataGridView1(NumberColumn.Name, rowIndex).Tag = String.Format("{0:0000}", moduleResource.Index)
            DataGridView1(NameColumn.Name, rowIndex).Value = moduleResource.Name

            Dim moduleType As String = String.Empty
            moduleType = System.Enum.GetName(GetType(WirelessModuleType), CInt(moduleResource.ModuleType.Value))

            DataGridView1(ModuleTypeColumn.Name, rowIndex).Value = moduleType
            DataGridView1(ModuleIdColumn.Name, rowIndex).Value = moduleResource.ModuleID.Value
            ' The row tag holds the resource itself, so the click and Enter handlers can still
            ' find it after sorting has moved the rows.
            DataGridView1.Rows(rowIndex).Tag = moduleResource

            ' If no resource has the requested index, m_RowToSelect stays Nothing and no row ends
            ' up selected.
            If m_SelectedModuleResourceIndex = moduleResource.Index Then
                m_RowToSelect = DataGridView1.Rows(rowIndex)
            End If

            rowIndex += 1
        Next

        ' The row saved in m_RowToSelect is a row object rather than a position, so it still
        ' points at the right module after the sort.
        DataGridView1.Sort(NumberColumn, ComponentModel.ListSortDirection.Ascending)
        m_Loading = False
        ' Clears any selection the grid made on its own, so the only row left selected is the one
        ' found above.
        DataGridView1.ClearSelection()

        If (m_RowToSelect IsNot Nothing) Then
            m_RowToSelect.Selected = True
            DataGridView1.CurrentCell = m_RowToSelect.Cells(0)
        End If

        ' The layout pass runs later, on the timer tick, not during loading.
        If (m_RowToSelect IsNot Nothing) Then timSelection.Enabled = True

    End Sub

    Private Sub lnkAdd_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkAdd.LinkClicked

        ' The list's form is closed before the configuration dialog opens.
        FindForm.Close()

        Dim config As WirelessModuleConfiguration = New WirelessModuleConfiguration With {
           .UIPlatform = CType(m_Application.UIPlatform, NeuronChipUIPlatform)
        }

        Dim rm As NeuronChipWirelessModuleResource
        Dim nextWirelessModuleResourceIndex As Integer = m_Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex _
        (GetType(NeuronChipWirelessModuleResource), True)
        ' The new resource gets the index from GetFirstResourceIndex, and its name is one-based:
        ' index 0 is named "Wireless Module 1".
        rm = CType(m_Application.DevicePlatform.CreateResource(GetType(NeuronChipWirelessModuleResource), nextWirelessModuleResourceIndex), NeuronChipWirelessModuleResource)
        rm.Name = "Wireless Module " & (nextWirelessModuleResourceIndex + 1)
        ' The resource is registered before the dialog opens. It is removed again below unless the
        ' dialog returns OK.
        m_Application.ProjectManager.Project.ResourceManager.AddResourceInfo(rm)
        config.Resource = rm

        config.ShowDialog()
        config.Dispose()

        ' On OK the new module becomes the selection and the grid is reloaded to include it. Any
        ' other result deletes the resource.
        If config.DialogResult = DialogResult.OK Then
            m_SelectionDone = True
            m_SelectedModuleResourceIndex = rm.Index
            LoadWirelessModules()
        Else
            rm.Delete()
        End If

    End Sub

    Private Sub DataGridView1_CellClick _
        (sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick

        ' A row index of -1 means the header was clicked, which is ignored.
        If (e.RowIndex >= 0) Then
            Dim wirelessModuleResource As NeuronChipWirelessModuleResource = CType _
                (DataGridView1.Rows(e.RowIndex).Tag, NeuronChipWirelessModuleResource)

            If e.ColumnIndex = DeleteColumn.Index Then
                ' The confirmation defaults to No (Button2), so pressing Enter in the box does not
                ' delete. After a delete the grid is reloaded.
                If MessageBox.Show(String.Format(My.Resources.UI_Strings.WirelessModuleList_DataGridView1_CellClick_DeleteConfiguration, _
                    wirelessModuleResource.Name), Global.Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                    wirelessModuleResource.Delete()
                    LoadWirelessModules()
                End If
            ElseIf (e.RowIndex >= 0) Then
                ' Clicking any column other than the delete column selects that module and closes
                ' the form.
                m_SelectedModuleResourceIndex = wirelessModuleResource.Index
                m_SelectionDone = True
                FindForm.Close()
            End If

        End If
    End Sub

    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Only the first selected row is used. With nothing selected, Enter does nothing.
            If DataGridView1.SelectedRows.Count > 0 Then
                Dim wirelessModuleResource As NeuronChipWirelessModuleResource = CType _
                (DataGridView1.SelectedRows(0).Tag, NeuronChipWirelessModuleResource)

                m_SelectedModuleResourceIndex = wirelessModuleResource.Index
                m_SelectionDone = True
                FindForm.Close()
            End If

        End If
    End Sub

    Private Sub DataGridView1_SortCompare _
        (sender As Object, e As DataGridViewSortCompareEventArgs) Handles DataGridView1.SortCompare
        If e.Column Is NumberColumn Then
            ' The zero-padded tags compare correctly as strings, so "Module 10" sorts after
            ' "Module 9" instead of after "Module 1". Every other column keeps the grid's default
            ' comparison.
            e.SortResult = String.Compare(CStr(DataGridView1(e.Column.Index, e.RowIndex1).Tag), CStr(DataGridView1(e.Column.Index, e.RowIndex2).Tag))
            e.Handled = True
        End If
    End Sub


    Private m_Loading As Boolean
    Private m_SelectionDone As Boolean
    Private m_RowToSelect As DataGridViewRow

    Private Sub timSelection_Tick(sender As Object, e As EventArgs) Handles timSelection.Tick
        ' Works as a one-shot timer: it turns itself off, then makes the grid lay itself out
        ' again.
        timSelection.Enabled = False
        Me.DataGridView1.PerformLayout()
    End Sub

End Class

Public Class WirelessModuleTypeConverter
    Inherits System.ComponentModel.TypeConverter

    Public Overloads Overrides Function GetStandardValuesSupported _
    (context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        ' Returning False means no fixed list of values is offered.
        Return False
    End Function
    Public Overloads Overrides Function ConvertFrom _
    (context As System.ComponentModel.ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
        Return MyBase.ConvertFrom(context, culture, value)
    End Function
    Public Overloads Overrides Function ConvertTo _
    (context As System.ComponentModel.ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
        Dim conversion As Object
        If destinationType Is GetType(String) Then
            ' Converting to text assumes the described object is a WirelessModule block. A block
            ' with no bound resource shows "Not Set", otherwise its one-based index: Index 2 shows
            ' "Wireless Module 3".
            Dim moduleBlock As WirelessModule = CType(context.Instance, WirelessModule)
            If moduleBlock.IndexProperty.Resource Is Nothing Then
                conversion = "Not Set"
            Else
                conversion = "Wireless Module " & (moduleBlock.Index + 1)
            End If
        Else
            ' Conversions to any other type are left to the base TypeConverter.
            conversion = MyBase.ConvertTo(context, culture, value, destinationType)
        End If
        Return conversion
    End Function

End Class
End Namespace
