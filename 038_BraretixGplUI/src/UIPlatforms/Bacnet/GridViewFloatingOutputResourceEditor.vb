' Supplies a drop-down grid editor that lists the project's BACnet floating output resources, one
' row per resource, and lets the user add, delete or pick one. The constructor defines the
' columns, and GetColumnValueToDisplay fills each cell by column name, turning close/open output
' numbers and the output source into readable text. Each row's Tag holds a resource index: the
' cell click handler uses it to find the resource to delete, and it records the clicked row in
' m_CurrentFloatingOutputIndex. OnShowEditor sets that row from the current selection, and
' OnEditValueCellClick reselects it before closing the drop-down, so these three share that field.
Option Strict On
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Namespace UIPlatforms.Bacnet
''' <summary>
''' Grid editor for BacnetFloatingOutputResource items, built on the base limited-resource editor,
''' which drives row creation and cell filling through the overridden members below.
''' </summary>
Public Class GridViewFloatingOutputResourceEditor
    Inherits GridViewLimitedResourceEditor

#Region " Private Fields "

    '**************************************************************************************************************
    '* Private Fields
    '**************************************************************************************************************
    Private m_Loading As Boolean
    ''' <summary>
    ''' Resource index (not row index) whose row AddResourceIndexInView selects when that row is
    ''' added back to the view.
    ''' </summary>
    Private m_SelectedFloatingOutputIndex As Integer
    ''' <summary>
    ''' Grid row index of the row to reselect when an edit-value cell is clicked; -1 means no row is
    ''' remembered, and it is set to -1 after a delete and when the editor opens with nothing
    ''' selected.
    ''' </summary>
    Private m_CurrentFloatingOutputIndex As Integer

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Builds the column set in order Name, optional Source, Close Output, Open Output, Delete; the
    ''' column names must stay as they are, since GetColumnValueToDisplay picks its formatting by
    ''' them and the click handler finds the delete column by the name "Delete".
    ''' </summary>
    Public Sub New(ByVal application As GplApplication, ByVal resourceType As Type)
        '***************************************************************************************************************************
        'Inputs   : application = the application
        '         : resourceType = the type of resource that this new editor will handle
        'Effects  : Creates a new editor.
        '***************************************************************************************************************************
        MyBase.New(application, resourceType)

        '------------------------------------------------------------------------------------------------------------
        'Add a column for the floating output resource name
        '------------------------------------------------------------------------------------------------------------
        Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))

        '------------------------------------------------------------------------------------------------------------
        'Add a column for the source device of this resource
        '------------------------------------------------------------------------------------------------------------
        If CType(Me.Application.DevicePlatform, BacnetPlatform).SupportsExtendedIO() Then
            ' Only platforms with extended IO get a Source column; GetSourceDeviceName also yields
            ' an empty string when extended IO is off, so the two checks agree.
            Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Source", "Source", "OutputSource/Value"))
        End If

        '------------------------------------------------------------------------------------------------------------
        'Add a column for the close output associated with this resource
        '------------------------------------------------------------------------------------------------------------
        Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "CloseOutput", "Close Output", "CloseOutput/Value"))

        '------------------------------------------------------------------------------------------------------------
        'Add a column for the open output associated with this resource
        '------------------------------------------------------------------------------------------------------------
        Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "OpenOutput", "Open Output", "OpenOutput/Value"))

        '------------------------------------------------------------------------------------------------------------
        'Add the delete column 
        '------------------------------------------------------------------------------------------------------------
        Dim deleteColumn As New LimitedResourceEditorImageGridColumn(Me, "Delete", "Delete", "")
        ' The delete column shows a fixed image rather than a value, so its data path is empty.
        deleteColumn.Image = GplApplication.GetApplicationImage("Delete")
        Me.ResourceGridColumns.Add(deleteColumn)


    End Sub

#End Region

#Region " Private Methods "

    '*************************************************************************************************************************************************************************
    ' Cell click handler
    '*************************************************************************************************************************************************************************
    Private Sub DataGridView_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.CellClick
        ' Header clicks have RowIndex -1 and are ignored, so Rows(e.RowIndex) below is always a
        ' data row.
        If e.RowIndex >= 0 Then

            Dim floatingOutputResource As BacnetFloatingOutputResource
            ' The row's Tag holds the resource index, converted with CInt to look up the resource;
            ' it is fetched before the column is checked because the delete prompt needs its name.
            floatingOutputResource = CType(Me.Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(BacnetFloatingOutputResource), CInt(Me.Rows(e.RowIndex).Tag)), BacnetFloatingOutputResource)
            If e.ColumnIndex = Me.Columns("Delete").Index Then
                ' Button2 (No) is the default, so pressing Enter in the prompt leaves the resource
                ' in place; only an explicit Yes deletes.
                If MessageBox.Show(String.Format(My.Resources.UI_Strings.FloatingOutputList_DataGridView1_CellClick_DeleteConfiguration, floatingOutputResource.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    floatingOutputResource.Delete()
                    ' Once the resource is gone the remembered row no longer points at the same
                    ' item, so it is cleared before the list is reloaded.
                    m_CurrentFloatingOutputIndex = -1
                    LoadResourcesList()
                End If
            Else
                ' Any click outside the delete column remembers the row so OnEditValueCellClick
                ' can select it again.
                m_CurrentFloatingOutputIndex = e.RowIndex
            End If
        End If
    End Sub
    ''' <summary>
    ''' Caption of the add link shown by the base editor, used because ProvideAddResourceLabel
    ''' returns True.
    ''' </summary>
    Protected Overrides ReadOnly Property AddResourceLabelText() As String
        Get
            '***************************************************************************************************************************
            'Effects  : Returns the text to be displayed in the add resource button
            '***************************************************************************************************************************
            Return "Add new floating pair..."
        End Get
    End Property
    ''' <summary>
    ''' Returning True makes the base editor show the add link whose click runs
    ''' OnAddResourceLabelClicked.
    ''' </summary>
    Protected Overrides ReadOnly Property ProvideAddResourceLabel() As Boolean
        Get
            '***************************************************************************************************************************
            'Effects  : Returns true
            '***************************************************************************************************************************
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Closes the drop-down first, then creates a resource at the first free floating-output index
    ''' and opens its configuration view.
    ''' </summary>
    Protected Overrides Sub OnAddResourceLabelClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        '***************************************************************************************************************************
        'Effects  : Adds a new resource
        '***************************************************************************************************************************
        CloseDropDown()
        Dim firstFreeIndex As Integer
        ' The first free index is requested from the resource manager and passed as the last
        ' argument of CreateNextResource, so the new resource takes that slot.
        firstFreeIndex = Me.Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(GetType(BacnetFloatingOutputResource), True)
        Dim newFloatingOutputInfo As ResourceUsageInfo
        ' The returned ResourceUsageInfo is cast to AdvancedConfigurableResource and shown as a
        ' one-element array in the platform's configuration view; the cast throws
        ' InvalidCastException if the created info is not of that type.
        newFloatingOutputInfo = Me.Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetFloatingOutputResource), Nothing, String.Empty, True, 0, firstFreeIndex)

        '------------------------------------------------------------------------------------------------------------------------------
        'Show the resource configuration
        '------------------------------------------------------------------------------------------------------------------------------
        CType(Me.Application.UIPlatform, Bacnet.BacnetUIPlatform).ShowResourceConfiguration(New AdvancedConfigurableResource() {CType(newFloatingOutputInfo, AdvancedConfigurableResource)})
    End Sub
    ''' <summary>
    ''' Gives the base editor the resource indexes, one per row, in the order the resource manager
    ''' returns them.
    ''' </summary>
    Protected Overrides Function GetIndexList() As System.Collections.Generic.List(Of Integer)
        '***************************************************************************************************************************
        'Effects  : Returns the list of resource indexes for the items in the editor drop down list
        '***************************************************************************************************************************
        Dim indexes As New List(Of Integer)

        Dim floatingOutputList As List(Of ResourceUsageInfo)
        ' Each entry is taken as a BacnetFloatingOutputResource in the loop below; an entry of
        ' another type would make the For Each conversion throw.
        floatingOutputList = Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetFloatingOutputResource), True)

        For Each floatingInfo As BacnetFloatingOutputResource In floatingOutputList
            indexes.Add(floatingInfo.Index)
        Next

        ' An empty project gives an empty list, and the editor shows no rows.
        Return indexes
    End Function
    ''' <summary>
    ''' Lets the base add the row for this index, then reselects it if it is the stored selected
    ''' resource index.
    ''' </summary>
    Protected Overrides Sub AddResourceIndexInView(ByVal index As Integer)
        '***************************************************************************************************************************
        'Inputs   : index = the index to add in view
        'Effects  : Adds the column set for the specified index in view.
        '           Overriden to restore floating output selection
        '***************************************************************************************************************************
        MyBase.AddResourceIndexInView(index)

        '--------------------------------------------------------------------------------------------------------------------------
        'Select the new row is required
        '--------------------------------------------------------------------------------------------------------------------------
        If m_SelectedFloatingOutputIndex = index AndAlso Me.Rows.Count > 0 Then
            ' Takes the last grid row to be the one the base call just added for this index; the
            ' Count > 0 check keeps Rows.Count - 1 from being -1.
            Rows(Rows.Count - 1).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Picks the cell text by case-insensitive column name, using a custom formatter for the output
    ''' and source columns and the column's own formatting for Name.
    ''' </summary>
    Protected Overrides Function GetColumnValueToDisplay(ByVal resourceIndex As Integer, ByVal column As LimitedResourceEditorGridColumn) As Object
        '***************************************************************************************************************************
        'Inputs   : resourceIndex = the resource index
        '         : column = the column
        'Returns  : the value to display in cell
        'Effects  : Returns the value to display for this cell
        '***************************************************************************************************************************
        Dim floatingOutput As BacnetFloatingOutputResource

        ' A resource index that no longer resolves gives Nothing, and the cell is left blank
        ' instead of failing.
        floatingOutput = CType(Me.Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(BacnetFloatingOutputResource), resourceIndex, True), BacnetFloatingOutputResource)

        If floatingOutput Is Nothing Then
            Return Nothing
        ElseIf String.Equals(column.Name, "CloseOutput", StringComparison.InvariantCultureIgnoreCase) Then
            Return GetCloseOutputColumnValueToDisplay(floatingOutput)
        ElseIf String.Equals(column.Name, "OpenOutput", StringComparison.InvariantCultureIgnoreCase) Then
            Return GetOpenOutputColumnValueToDisplay(floatingOutput)
        ElseIf String.Equals(column.Name, "Source", StringComparison.InvariantCultureIgnoreCase) Then
            Return GetSourceDeviceName(floatingOutput)
        Else
            ' The Name column, and any column not matched above, ends here.
            Return column.GetFormattedValue(floatingOutput)
        End If
    End Function
    ''' <summary>
    ''' Turns the close output number into text, labelling outputs above the threshold below through
    ''' the hardware output's relative index and offset, and others as one-based system device
    ''' outputs.
    ''' </summary>
    Private Function GetCloseOutputColumnValueToDisplay(ByVal resource As BacnetFloatingOutputResource) As String
        '***************************************************************************************************************************
        'Inputs   : resource             = the resource to change
        'Returns  : The value to display for the CLOSE OUTPUT column
        'Effects  : Returns the string that must be displayed in the CLOSE OUTPUT column of the editor
        '***************************************************************************************************************************

        If CType(resource.DevicePlatform, BacnetPlatform).SupportsExtendedIO Then
            '--------------------------------------------------------------------------------------------------------------------------
            'Determine if the close Output is located on an Extended IO Module
            '--------------------------------------------------------------------------------------------------------------------------
            Dim ioTemplate As ExtendedIOComponent
            ' The extended-IO component from the device template gives the module count
            ' (MaximumQuantity) and outputs per module (NumberOfOutputs) used in the threshold.
            ioTemplate = CType(CType(resource.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
            Dim sysDeviceFirstExtendedOutput As Integer
            ' Despite the variable name, this is the platform's total hardware output count; the
            ' threshold below subtracts the module outputs from it.
            sysDeviceFirstExtendedOutput = resource.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetHardwareOutputResource))

            ' Threshold = total outputs - MaximumQuantity * NumberOfOutputs; for example with 40
            ' outputs, 4 modules and 8 outputs each the threshold is 8, so CloseOutput 10 is shown
            ' as a module output and CloseOutput 3 falls through.
            If resource.CloseOutput.Value >= sysDeviceFirstExtendedOutput - ioTemplate.MaximumQuantity * ioTemplate.NumberOfOutputs Then
                Dim hwOutput As BacnetHardwareOutputResource
                ' The hardware output resource at the close output index provides the relative
                ' index and offset text; the call on hwOutput assumes the lookup found a resource.
                hwOutput = CType(resource.ResourceManager.GetResourceInfo(GetType(BacnetHardwareOutputResource), CInt(resource.CloseOutput.Value), True), BacnetHardwareOutputResource)
                ' The text after "Output" comes from the hardware output's
                ' GetRelativeIndexAndOffset, not from the raw index.
                Return String.Format("Output {0}", hwOutput.GetRelativeIndexAndOffset())
            End If
        End If

        '--------------------------------------------------------------------------------------------------------------------------
        'Determine If the close Output is located on the System Device
        '--------------------------------------------------------------------------------------------------------------------------
        If resource.CloseOutput.Value >= 0 Then
            ' Stored indexes are zero-based and shown one-based, so CloseOutput 0 shows "Output 1"
            ' and 7 shows "Output 8"; a negative value means no output is assigned.
            Return String.Format("Output {0}", resource.CloseOutput.Value + 1)
        Else
            Return "None"
        End If

    End Function
    ''' <summary>
    ''' Same rule as the close column, applied to OpenOutput: threshold check for module outputs,
    ''' else a one-based system output number or "None".
    ''' </summary>
    Private Function GetOpenOutputColumnValueToDisplay(ByVal resource As BacnetFloatingOutputResource) As String
        '***************************************************************************************************************************
        'Inputs   : resource             = the resource to change
        'Returns  : The value to display for the OPEN OUTPUT column
        'Effects  : Returns the string that must be displayed in the OPEN OUTPUT column of the editor
        '***************************************************************************************************************************
        If CType(resource.DevicePlatform, BacnetPlatform).SupportsExtendedIO Then
            '--------------------------------------------------------------------------------------------------------------------------
            'Determine if the open Output is located on an Extended IO Module
            '--------------------------------------------------------------------------------------------------------------------------
            Dim ioTemplate As ExtendedIOComponent
            ' Same extended-IO component lookup as the close column; its counts set where module
            ' outputs begin.
            ioTemplate = CType(CType(resource.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
            Dim sysDeviceFirstExtendedOutput As Integer
            ' Total hardware output count; module outputs take the top MaximumQuantity *
            ' NumberOfOutputs indexes of this range.
            sysDeviceFirstExtendedOutput = resource.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetHardwareOutputResource))
            ' For example with 24 outputs, 2 modules of 8 outputs each the threshold is 8, so
            ' OpenOutput 9 is taken as a module output.
            If resource.OpenOutput.Value >= sysDeviceFirstExtendedOutput - ioTemplate.MaximumQuantity * ioTemplate.NumberOfOutputs Then
                Dim hwOutput As BacnetHardwareOutputResource
                ' Fetches the hardware output at the open output index so its relative index and
                ' offset can be shown.
                hwOutput = CType(resource.ResourceManager.GetResourceInfo(GetType(BacnetHardwareOutputResource), CInt(resource.OpenOutput.Value), True), BacnetHardwareOutputResource)
                Return String.Format("Output {0}", hwOutput.GetRelativeIndexAndOffset())
            End If
        End If

        '--------------------------------------------------------------------------------------------------------------------------
        'Determine If the open Output is located on the System Device
        '--------------------------------------------------------------------------------------------------------------------------
        If resource.OpenOutput.Value >= 0 Then
            ' Example: OpenOutput 2 shows "Output 3"; -1 shows "None".
            Return String.Format("Output {0}", resource.OpenOutput.Value + 1)
        Else
            Return "None"
        End If

    End Function
    ''' <summary>
    ''' Maps OutputSource to a device name: 0 is the main device, 1 to MaximumQuantity is a module
    ''' (one-based), and anything else, or a platform without extended IO, gives an empty string.
    ''' </summary>
    Private Function GetSourceDeviceName(ByVal resource As BacnetFloatingOutputResource) As String
        '***************************************************************************************************************************
        'Inputs   : resource             = the resource to change
        'Returns  : The value to display for the SOURCE DEVICE column
        'Effects  : Returns the string that must be displayed in the SOURCE DEVICE column of the editor
        '***************************************************************************************************************************
        If CType(resource.DevicePlatform, BacnetPlatform).SupportsExtendedIO Then
            Dim extendedIoComponent As ExtendedIOComponent
            extendedIoComponent = CType(CType(resource.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
            ' Value 0 stands for the main device, so its name comes from MainDeviceName.
            If resource.OutputSource.Value = 0 Then
                Return extendedIoComponent.MainDeviceName
            Else
                ' Module sources are one-based while GetExtendedIOModule is zero-based, so source
                ' 2 returns module 1's name; a value above MaximumQuantity or below 0 matches
                ' nothing and falls through to the empty string.
                For i As Integer = 1 To extendedIoComponent.MaximumQuantity
                    If i = resource.OutputSource.Value Then
                        Return extendedIoComponent.GetExtendedIOModule(i - 1).Name
                    End If
                Next
            End If
        End If

        '------------------------------------------------------------------------------------------------------------
        'In other case
        '------------------------------------------------------------------------------------------------------------
        Return String.Empty
    End Function
    ''' <summary>
    ''' On a data-row click, reselects the remembered row and marks an item chosen, then closes the
    ''' drop-down.
    ''' </summary>
    Protected Overrides Sub OnEditValueCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        '***************************************************************************************************************************
        'Inputs   : sender = the object sending the event
        '         : e      = the event argument
        'Effects  : Selects the cell
        '***************************************************************************************************************************

        '-----------------------------------------------------------------------------------------------------------------------------
        'Ignore clicks on the header row
        '-----------------------------------------------------------------------------------------------------------------------------
        If e.RowIndex >= 0 Then

            '------------------------------------------------------------------------------------------------------------------------
            'Restore the selection and hide the popup
            '------------------------------------------------------------------------------------------------------------------------
            If m_CurrentFloatingOutputIndex >= 0 Then
                ' ItemSelected is set before the row is selected and before the drop-down closes,
                ' so the base sees a choice was made when it closes.
                Me.ItemSelected = True
                ' m_CurrentFloatingOutputIndex is a row index, so it is used directly to pick the
                ' grid row.
                Me.Rows(m_CurrentFloatingOutputIndex).Selected = True
            End If
            ' The drop-down closes whether or not a row was remembered, so a click with index -1
            ' closes without choosing.
            Me.CloseDropDown()
        End If
    End Sub
    ''' <summary>
    ''' After the base shows and loads the editor, stores the current selection's row so a later
    ''' edit-value click can restore it.
    ''' </summary>
    Protected Overrides Sub OnShowEditor()
        '***************************************************************************************************************************
        'Effects  : Shows the editor
        '       : Load the resources to display
        '***************************************************************************************************************************
        MyBase.OnShowEditor()

        '----------------------------------------------------------------------------------------------------------------------------
        'Keep the floating output index selected
        '----------------------------------------------------------------------------------------------------------------------------
        If Me.SelectedRows.Count > 0 Then
            ' Only the first selected row is kept; the grid may hold several, but the editor
            ' tracks a single row.
            m_CurrentFloatingOutputIndex = Me.SelectedRows(0).Index
        Else
            ' With nothing selected, -1 makes OnEditValueCellClick skip reselection.
            m_CurrentFloatingOutputIndex = -1
        End If

    End Sub
#End Region


End Class
End Namespace
