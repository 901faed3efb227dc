' Lists the project's floating-output resources in a grid so the user can pick one, add a new one
' through a configuration dialog, or delete one after pushing a cleared setup to the device. The
' two UITypeEditor classes host such list controls as PropertyGrid dropdowns. Each editor seeds
' its control with the application and the current index, calls the load method, shows the control
' through the editor service, and reads SelectionDone and the selected index once the dropdown
' closes. Each grid row keeps its resource in the row Tag, and its number cell keeps a zero-padded
' index that drives sorting.
Imports System.ComponentModel

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace UIPlatforms.NeuronChip

''' <summary>
''' Represents the FloatingOutputList control.
''' </summary>
Public Partial Class FloatingOutputList

    ''' <summary>
    ''' Source of the project resource manager and platforms; it must be set before
    ''' LoadFloatingOutputs or the add link runs, because both dereference it directly.
    ''' </summary>
    Private m_Application As GplApplication

    ''' <summary>
    ''' Holds a resource Index, not a row position. On load it picks the row to preselect; after a
    ''' pick it holds the chosen resource's Index.
    ''' </summary>
    Private m_SelectedFloatingOutputIndex As Integer

    Private m_FloatingOutput As FloatingOutput

    Private m_Loading As Boolean

    ''' <summary>
    ''' Stays False until a data-row click outside the delete column, Enter on a selected row, or an
    ''' add confirmed with OK; the editor returns Nothing while it is False.
    ''' </summary>
    Private m_SelectionDone As Boolean

    ''' <summary>
    ''' Row whose resource Index matches m_SelectedFloatingOutputIndex, or Nothing when no resource
    ''' matches.
    ''' </summary>
    Private m_RowToSelect As DataGridViewRow

    ''' <summary>
    ''' Gets or sets the GplApplication instance.
    ''' </summary>
    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected floating output index whenever the control is used as a PropertyGrid dropdown.
    ''' </summary>
    Public Property SelectedFloatingOutputIndex As Integer
        Get
            Return m_SelectedFloatingOutputIndex
        End Get
        Set(ByVal value As Integer)
            m_SelectedFloatingOutputIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the floating output whenever the control is used as a PropertyGrid dropdown.
    ''' </summary>
    ''' <value>The floating output being configured.</value>
    Public Property FloatingOutput As FloatingOutput
        Get
            Return m_FloatingOutput
        End Get
        Set(ByVal value As FloatingOutput)
            m_FloatingOutput = value
        End Set
    End Property

    ''' <summary>
    ''' Tells if a User selection has completed succesfully.
    ''' </summary>
    Public ReadOnly Property SelectionDone As Boolean
        Get
            Return m_SelectionDone
        End Get
    End Property

    ''' <summary>
    ''' Loads all floating outputs.
    ''' </summary>
    Public Sub LoadFloatingOutputs()
        Dim s_Resources As List(Of ResourceUsageInfo)
        Dim v_Resource As NeuronChipFloatingOutput
        Dim v_RowId As Integer

        ' Every returned item is iterated as NeuronChipFloatingOutput, so the loop cast fails if
        ' the list holds any other type.
        s_Resources = m_Application.ProjectManager.Project.ResourceManager.GetResources(GetType(NeuronChipFloatingOutput), True)
        m_Loading = True

        ' The grid is sized to the resource count and then filled by row position, so an empty
        ' list leaves an empty grid with nothing selected.
        DataGridView1.RowCount = s_Resources.Count
        m_RowToSelect = Nothing

        v_RowId = 0
        For Each v_Resource In s_Resources
            ' Display numbering is one-based: a resource with Index 0 shows as "Floating Output
            ' 1".
            DataGridView1(NumberColumn.Name, v_RowId).Value = "Floating Output " & CStr(v_Resource.Index + 1)
            ' Padding to four digits makes string order match numeric order in SortCompare. Index
            ' 9 becomes "0009" and sorts before "0010", whereas the display text "Floating Output
            ' 10" would sort before "Floating Output 2".
            DataGridView1(NumberColumn.Name, v_RowId).Tag = String.Format("{0:0000}", v_Resource.Index)

            DataGridView1(NameColumn.Name, v_RowId).Value = v_Resource.Name
            ' Output values are zero-based and shown plus one, so a value of -1 would display as
            ' "Output 0".
            DataGridView1(CloseOutputColumn.Name, v_RowId).Value = CType("Output " & (v_Resource.CloseOutput.Value + 1).ToString, String)
            DataGridView1(OpenOutputColumn.Name, v_RowId).Value = CType("Output " & (v_Resource.OpenOutput.Value + 1).ToString, String)

            ' The resource rides on the row, so the click and key handlers recover it without a
            ' lookup, and it moves with the row when the grid sorts.
            DataGridView1.Rows(v_RowId).Tag = v_Resource

            'Select the row if necessary
            If (m_SelectedFloatingOutputIndex = v_Resource.Index) Then
                ' The row object is kept rather than its position because the sort below reorders
                ' the rows.
                m_RowToSelect = DataGridView1.Rows(v_RowId)
            End If

            v_RowId = v_RowId + 1
        Next

        DataGridView1.Sort(NumberColumn, ListSortDirection.Ascending)

        m_Loading = False

        ' Drops the grid's default selection so that, at most, the matching row ends up
        ' highlighted.
        DataGridView1.ClearSelection()

        If m_RowToSelect IsNot Nothing Then
            m_RowToSelect.Selected = True
            ' Making the row's first cell current also moves keyboard focus there, so Enter in the
            ' key handler acts on this row.
            Me.DataGridView1.CurrentCell = m_RowToSelect.Cells(0)
        End If

        'Set the timer selection if necessary (we select the resource)
        If m_RowToSelect IsNot Nothing Then
            'Start the timer that will change/Select the resource
            timSelection.Enabled = True
        End If
    End Sub


    Private Sub lnkAdd_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkAdd.LinkClicked
        Dim myForm As FloatingHardwareOutputConfiguration
        ' The host form is closed before the modal dialog opens; the method keeps running and
        ' reloads this control's grid afterwards.
        Me.FindForm.Close()

        Dim v_Index As Integer
        Dim v_NeuronChipFloatingOutput As NeuronChipFloatingOutput

        myForm = New FloatingHardwareOutputConfiguration
        myForm.UIPlatform = m_Application.UIPlatform

        ' The returned index becomes the new resource's Index and sets its one-based name: index 2
        ' gives "Floating Pair 3".
        v_Index = m_Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(GetType(NeuronChipFloatingOutput), True)

        v_NeuronChipFloatingOutput = CType(m_Application.DevicePlatform.CreateResource(GetType(NeuronChipFloatingOutput), v_Index), NeuronChipFloatingOutput)
        v_NeuronChipFloatingOutput.Name = "Floating Pair " & CStr((v_Index + 1))
        ' The resource joins the project before the dialog opens, so a cancelled dialog must
        ' remove it again through Delete.
        m_Application.ProjectManager.Project.ResourceManager.AddResourceInfo(v_NeuronChipFloatingOutput)

        myForm.Resource = v_NeuronChipFloatingOutput

        myForm.ShowDialog()
        ' DialogResult is read after Dispose; the result set when the dialog closed decides
        ' whether the new resource is kept or deleted.
        myForm.Dispose()

        If myForm.DialogResult = DialogResult.OK Then
            m_SelectionDone = True

            m_SelectedFloatingOutputIndex = v_NeuronChipFloatingOutput.Index

            ' Reloading shows the new resource and preselects it, because
            ' m_SelectedFloatingOutputIndex now holds its Index.
            LoadFloatingOutputs()
        Else
            v_NeuronChipFloatingOutput.Delete()
        End If
    End Sub


    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Dim v_NeuronChipFloatingOutput As NeuronChipFloatingOutput

        ' Row index -1 is the column header, so header clicks do nothing.
        If e.RowIndex >= 0 Then
            ' The host closes on any data-row click, including the delete column, before the
            ' confirmation box appears.
            Me.FindForm.Close()

            v_NeuronChipFloatingOutput = CType(DataGridView1.Rows(e.RowIndex).Tag, NeuronChipFloatingOutput)

            If e.ColumnIndex = DeleteColumn.Index Then
                If MessageBox.Show(String.Format(My.Resources.UI_Strings.FloatingOutputList_DataGridView1_CellClick_DeleteConfiguration, v_NeuronChipFloatingOutput.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    Try
                        ' Both outputs are cleared to -1, saved and sent to the device before the
                        ' resource is removed, so the hardware is deconfigured first.
                        v_NeuronChipFloatingOutput.CloseOutput.Value = CInt(-1)
                        v_NeuronChipFloatingOutput.OpenOutput.Value = CInt(-1)
                        v_NeuronChipFloatingOutput.Save()
                        v_NeuronChipFloatingOutput.ConfigureDeviceAsync(m_Application.DevicePlatform)
                        v_NeuronChipFloatingOutput.Delete()
                        LoadFloatingOutputs()
                    Catch ex As Exception
                        ' Any failure in saving, configuring or deleting lands here; the grid is
                        ' not reloaded in that case, because the reload is inside the Try.
                        MessageBox.Show(String.Format(My.Resources.UI_Strings.FloatingOutputList_DataGridView1_CellClick_DeconfiguringErrorOccured, vbCrLf & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Finally
                        ' The wait cursor is restored whether or not the delete succeeded.
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    End Try
                End If
            Else
                'Select
                If e.RowIndex >= 0 Then
                    ' The resource Index is stored, not the row position, because rows are sorted.
                    m_SelectedFloatingOutputIndex = v_NeuronChipFloatingOutput.Index
                    m_SelectionDone = True
                End If
            End If
        End If
    End Sub

    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DataGridView1.KeyDown
        Dim v_NeuronChipFloatingOutput As NeuronChipFloatingOutput

        If e.KeyCode = Keys.Enter Then
            'Select current
            If DataGridView1.SelectedRows.Count > 0 Then
                ' Only the first selected row counts; Enter with no selected row does nothing and
                ' leaves the host open.
                v_NeuronChipFloatingOutput = CType(DataGridView1.SelectedRows(0).Tag, NeuronChipFloatingOutput)

                m_SelectedFloatingOutputIndex = v_NeuronChipFloatingOutput.Index
                m_SelectionDone = True
                ' Unlike the cell click, the host closes only after the selection has been
                ' recorded.
                Me.FindForm.Close()
            End If
        End If
    End Sub

    Private Sub DataGridView1_SortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs) Handles DataGridView1.SortCompare
        ' Other columns are left unhandled and keep the grid's default comparison.
        If e.Column Is NumberColumn Then
            'Custom sort
            e.SortResult = String.Compare(CType(DataGridView1(e.Column.Index, e.RowIndex1).Tag, String), CType(DataGridView1(e.Column.Index, e.RowIndex2).Tag, String))
            e.Handled = True
        End If
    End Sub

    Private Sub timSelection_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timSelection.Tick
        'Called to select the resource and change the active form page
        'It does not matter if the user double-clicks on the row or one cell after the other.
        'Both actions call this method, but the timer ensures that it's called only once. So no trouble.
        timSelection.Enabled = False

        ' The timer turns itself off first, so each enabling by LoadFloatingOutputs yields one
        ' tick, which then forces a layout pass on the grid.
        DataGridView1.PerformLayout()
    End Sub
End Class


''' <summary>
''' A custom UITypeEditor. This UITypeEditor is Used to choose a Floating Output from a list.
''' </summary>
Public Class FloatingOutputEditor
    Inherits System.Drawing.Design.UITypeEditor

    ''' <summary>
    ''' Handed to each FloatingOutputList this editor creates.
    ''' </summary>
    Private m_Application As GplApplication

    Public Sub New(ByVal application As GplApplication)
        m_Application = application
    End Sub

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        ' DropDown style makes the PropertyGrid show an arrow button that opens the control
        ' returned by EditValue.
        Return System.Drawing.Design.UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides ReadOnly Property IsDropDownResizable As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim editorService As System.Windows.Forms.Design.IWindowsFormsEditorService
        Dim v_FloatingOutput As FloatingOutput

        editorService = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
        ' When several objects are edited together, context.Instance is an array and only the
        ' first element seeds the list.
        If TypeOf (context.Instance) Is Array Then
            v_FloatingOutput = CType(CType(context.Instance, Array)(0), FloatingOutput)
        Else
            v_FloatingOutput = CType(context.Instance, FloatingOutput)
        End If

        ' Without the editor service the current Index is returned unchanged.
        If editorService IsNot Nothing Then
            Dim myControl As FloatingOutputList
            myControl = New FloatingOutputList
            myControl.Application = m_Application
            myControl.FloatingOutput = v_FloatingOutput
            myControl.SelectedFloatingOutputIndex = v_FloatingOutput.Index
            myControl.LoadFloatingOutputs()

            ' DropDownControl blocks until the dropdown closes, so the control's results are read
            ' only after this line.
            editorService.DropDownControl(myControl)

            ' After Dispose, SelectionDone and SelectedFloatingOutputIndex still return the values
            ' held in the control's fields.
            myControl.Dispose()
            If myControl.SelectionDone Then
                Return myControl.SelectedFloatingOutputIndex
            Else
                ' Nothing is returned when the dropdown closed without a pick.
                Return Nothing
            End If
        Else
            Return v_FloatingOutput.Index
        End If
    End Function
End Class

''' <summary>
''' A custom UITypeEditor. This UITypeEditor is Used to choose a wireless module from a list.
''' </summary>
Public Class WirelessModuleEditor
    Inherits System.Drawing.Design.UITypeEditor

    Private m_Application As GplApplication

    Public Sub New(ByVal application As GplApplication)
        m_Application = application
    End Sub

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return System.Drawing.Design.UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides ReadOnly Property IsDropDownResizable As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Same flow as FloatingOutputEditor, but with WirelessModuleList and its
    ''' SelectedModuleResourceIndex. The first element of an array instance seeds the list, and
    ''' without an editor service the current Index comes back unchanged.
    ''' </summary>
    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim editorService As System.Windows.Forms.Design.IWindowsFormsEditorService
        Dim v_WirelessModule As WirelessModule

        editorService = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
        If TypeOf (context.Instance) Is Array Then
            v_WirelessModule = CType(CType(context.Instance, Array)(0), WirelessModule)
        Else
            v_WirelessModule = CType(context.Instance, WirelessModule)
        End If

        If editorService IsNot Nothing Then
            Dim myControl As WirelessModuleList
            myControl = New WirelessModuleList
            myControl.Application = m_Application
            myControl.WirelessModule = v_WirelessModule
            myControl.SelectedModuleResourceIndex = v_WirelessModule.Index
            myControl.LoadWirelessModules()

            editorService.DropDownControl(myControl)

            myControl.Dispose()
            ' Nothing is returned unless the list reports a completed selection.
            If myControl.SelectionDone Then
                Return myControl.SelectedModuleResourceIndex
            Else
                Return Nothing
            End If
        Else
            Return v_WirelessModule.Index
        End If
    End Function

End Class
End Namespace
