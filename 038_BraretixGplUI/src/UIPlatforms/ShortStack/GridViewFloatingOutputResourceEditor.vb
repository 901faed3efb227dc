' Shows the project's floating output resources, each a pair of close and open outputs, as rows of
' a drop-down grid editor built on the limited resource editor. The constructor picks the columns,
' and adds the source column only when the platform supports extended IO. GetColumnValueToDisplay
' sends those columns to helpers that turn raw output and source numbers into text. A click either
' deletes a pair after confirmation and reloads the list, or stores the clicked row in
' m_CurrentFloatingOutputIndex. OnShowEditor seeds that field from the current selection, and
' OnEditValueCellClick reselects that row before closing the drop-down.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Shared.Runtime
Imports System.Configuration
Imports System.Windows.Forms

Namespace UIPlatforms.ShortStack
    Public Class GridViewFloatingOutputResourceEditor
        Inherits GridViewLimitedResourceEditor

#Region "Constructor"
        ''' <summary>
        ''' The fourth argument is the path each text column reads from the resource. The delete
        ''' column gets an empty path because it only shows an image. For columns named CloseOutput,
        ''' OpenOutput and Source, GetColumnValueToDisplay computes the text itself instead of using
        ''' these paths.
        ''' </summary>
        Public Sub New(ByVal application As GplApplication, ByVal resourceType As System.Type)
            MyBase.New(application, resourceType)
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
            ' The Source column exists only on extended IO platforms, so without extended IO no
            ' column is named Source and GetSourceDeviceName is never reached.
            If CType(Me.Application.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Source", "Source", "OutputSource/Value"))
            End If
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "CloseOutput", "Close Output", "CloseOutput/Value"))
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "OpenOutput", "Open Output", "OpenOutput/Value"))
            Dim deleteColumn As New LimitedResourceEditorImageGridColumn(Me, "Delete", "Delete", "")
            deleteColumn.Image = GplApplication.GetApplicationImage("Delete")
            ResourceGridColumns.Add(deleteColumn)
        End Sub

        'Select
        Private Sub DataGridView_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.CellClick
            ' Header clicks have a RowIndex of -1 and are ignored. Each row's Tag holds the
            ' resource index, which is used to fetch the resource before checking which column was
            ' hit.
            If e.RowIndex >= 0 Then
                Dim floatingOutputResource As ShortStackFloatingOutputResource = CType(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(ShortStackFloatingOutputResource), CType(Rows(e.RowIndex).Tag, Integer)), ShortStackFloatingOutputResource)
                If e.ColumnIndex = Columns("Delete").Index Then
                    If (MessageBox.Show(String.Format(My.Resources.UI_Strings.FloatingOutputList_DataGridView1_CellClick_DeleteConfiguration, floatingOutputResource.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then
                        floatingOutputResource.Delete()
                        ' Resetting to -1 stops OnEditValueCellClick from selecting a row position
                        ' that may no longer exist after the reload.
                        m_CurrentFloatingOutputIndex = -1
                        Me.LoadResourcesList()
                    End If
                Else
                    ' Any other column stores the row position, not the resource index, and
                    ' OnEditValueCellClick later reselects that row.
                    m_CurrentFloatingOutputIndex = e.RowIndex
                End If
            End If
        End Sub
#End Region 'Constructor

#Region "Private fields"
        Private m_Loading As Boolean
        ''' <summary>
        ''' Resource index whose row AddResourceIndexInView selects while the list is being built.
        ''' </summary>
        Private m_SelectedFloatingOutputResourceIndex As Integer
        ''' <summary>
        ''' Row position of the chosen pair, or -1 for none. It is set by OnShowEditor and by
        ''' CellClick, and it is cleared after a delete.
        ''' </summary>
        Private m_CurrentFloatingOutputIndex As Integer
#End Region 'Private fields

#Region "AddResourceLabel related members"
        Protected Overrides ReadOnly Property AddResourceLabelText() As String
            Get
                Return "Add new floating pair..."
            End Get
        End Property

        Protected Overrides ReadOnly Property ProvideAddResourceLabel() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnAddResourceLabelClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            Me.CloseDropDown()
            ' The free index found here becomes the index of the new pair. The pair is then opened
            ' at once in the configuration view as a one-element array.
            Dim firstAvailableIndex As Integer = Me.Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(GetType(ShortStackFloatingOutputResource), True)
            Dim resource = Me.Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(ShortStackFloatingOutputResource), Nothing, String.Empty, True, 0, firstAvailableIndex)
            CType(Application.UIPlatform, ShortStackUIPlatform).ShowResourceConfiguration(New AdvancedConfigurableResource() {resource})
        End Sub

        Protected Overrides Function GetIndexList() As System.Collections.Generic.List(Of Integer)
            Dim indexList As New List(Of Integer)
            Dim resources As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackFloatingOutputResource), True)
            For Each resource As ShortStackFloatingOutputResource In resources
                indexList.Add(resource.Index)
            Next
            Return indexList
        End Function
#End Region 'AddResourceLabel related members

#Region "Override methods"
        Protected Overrides Sub AddResourceIndexInView(ByVal index As Integer)
            MyBase.AddResourceIndexInView(index)
            ' The base call appends the row for index, so the last row is the one to select. The
            ' Rows.Count check keeps an empty grid from being indexed.
            If m_SelectedFloatingOutputResourceIndex = index AndAlso Rows.Count > 0 Then
                Rows(Rows.Count - 1).Selected = True
            End If
        End Sub

        Protected Overrides Function GetColumnValueToDisplay(ByVal resourceIndex As Integer, ByVal column As LimitedResourceEditorGridColumn) As Object
            Dim floatingOutput As ShortStackFloatingOutputResource = CType(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(ShortStackFloatingOutputResource), resourceIndex, True), ShortStackFloatingOutputResource)
            ' A missing resource yields Nothing, which leaves the cell blank instead of passing
            ' Nothing to the helpers below.
            If floatingOutput Is Nothing Then
                Return Nothing
            End If
            If String.Equals(column.Name, "CloseOutput", StringComparison.InvariantCultureIgnoreCase) Then
                Return GetCloseOutputColumnValueToDisplay(floatingOutput)
            ElseIf String.Equals(column.Name, "OpenOutput", StringComparison.InvariantCultureIgnoreCase) Then
                Return GetOpenOutputColumnValueToDisplay(floatingOutput)
            ElseIf String.Equals(column.Name, "Source", StringComparison.InvariantCultureIgnoreCase) Then
                Return GetSourceDeviceName(floatingOutput)
            End If
            ' Every other column, including Name, uses the path given in the constructor.
            Return column.GetFormattedValue(floatingOutput)
        End Function
        'Display
        Private Function GetCloseOutputColumnValueToDisplay(ByVal resource As ShortStackFloatingOutputResource) As String
            ' On extended IO platforms the extension module outputs sit at the top of the hardware
            ' output range. For example, with 20 outputs in total and 2 modules of 4 outputs, the
            ' threshold is 20 - 2*4 = 12. A value of 12 or more is shown through the display index
            ' of the hardware output resource at that index, not as value+1.
            If (CType(resource.DevicePlatform, ShortStackPlatform)).SupportsExtendedIO() Then
                Dim extendedIo As ExtendedIOComponent = CType(resource.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent))
                Dim numberOfHardwareOutputs = resource.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource))
                If (resource.CloseOutput.Value >= numberOfHardwareOutputs - extendedIo.MaximumQuantity * extendedIo.NumberOfOutputs) Then
                    Dim hardwareOutput As Model.Configuration.ShortStack.ShortStackHardwareOutputResource = CType(resource.ResourceManager.GetResourceInfo(GetType(Model.Configuration.ShortStack.ShortStackHardwareOutputResource), CInt(resource.CloseOutput.Value), True), Model.Configuration.ShortStack.ShortStackHardwareOutputResource)
                    Return String.Format("Output {0}", hardwareOutput.GetIndexToDisplay())
                End If
            End If
            ' Built-in outputs are stored zero-based and shown one-based, so a value of 3 reads
            ' Output 4. A negative value means no output is assigned.
            If resource.CloseOutput.Value >= 0 Then
                Return String.Format("Output {0}", resource.CloseOutput.Value + 1)
            Else
                Return "None"
            End If
        End Function

        ''' <summary>
        ''' Applies the same threshold and numbering rules as the close output, but to OpenOutput.
        ''' </summary>
        Private Function GetOpenOutputColumnValueToDisplay(ByVal resource As ShortStackFloatingOutputResource) As String
            If CType(resource.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                Dim extendedIo As ExtendedIOComponent = CType(resource.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent))
                Dim numberOfHardwareOutputs = resource.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource))
                If (resource.OpenOutput.Value >= numberOfHardwareOutputs - extendedIo.MaximumQuantity * extendedIo.NumberOfOutputs) Then
                    Dim hardwareOutput As Model.Configuration.ShortStack.ShortStackHardwareOutputResource = CType(resource.ResourceManager.GetResourceInfo(GetType(Model.Configuration.ShortStack.ShortStackHardwareOutputResource), CInt(resource.OpenOutput.Value), True), Model.Configuration.ShortStack.ShortStackHardwareOutputResource)
                    Return String.Format("Output {0}", hardwareOutput.GetIndexToDisplay())
                End If
            End If
            If resource.OpenOutput.Value >= 0 Then
                Return String.Format("Output {0}", resource.OpenOutput.Value + 1)
            Else
                Return "None"
            End If
        End Function

        Private Function GetSourceDeviceName(ByVal resource As ShortStackFloatingOutputResource) As String
            If CType(resource.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                Dim extendedIo As ExtendedIOComponent = CType(resource.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent))
                ' Source 0 is the main device. Values 1 to MaximumQuantity name extension modules,
                ' whose list is zero-based, so a source of 2 maps to GetExtendedIOModule(1). Any
                ' other value falls through to the empty string.
                If resource.OutputSource.Value = 0 Then
                    Return extendedIo.MainDeviceName
                End If
                ' Loop through the modules
                For extensionModuleIndex As Integer = 1 To extendedIo.MaximumQuantity
                    If extensionModuleIndex = resource.OutputSource.Value Then
                        ' Found it
                        Return extendedIo.GetExtendedIOModule(extensionModuleIndex - 1).Name
                    End If
                Next
            End If
            ' Should not happen
            Return String.Empty
        End Function

        Protected Overrides Sub OnEditValueCellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
            If (e.RowIndex < 0) Then Return


            ' Reapplies the row stored by CellClick or OnShowEditor so the base editor sees a
            ' chosen item when the drop-down closes. With -1 the drop-down closes without setting
            ' ItemSelected.
            If m_CurrentFloatingOutputIndex >= 0 Then
                MyBase.ItemSelected = True
                Rows(m_CurrentFloatingOutputIndex).Selected = True
            End If
            MyBase.CloseDropDown()

        End Sub

        Protected Overrides Sub OnShowEditor()
            MyBase.OnShowEditor()
            ' Captures the selection that exists when the editor opens, so a value-cell click
            ' without picking another row keeps that row.
            If SelectedRows.Count > 0 Then
                m_CurrentFloatingOutputIndex = SelectedRows(0).Index
            Else
                m_CurrentFloatingOutputIndex = -1
            End If
        End Sub
#End Region 'Override methods
    End Class
End Namespace
