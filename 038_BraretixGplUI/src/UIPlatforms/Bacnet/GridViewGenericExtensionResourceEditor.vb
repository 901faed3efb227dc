' Provides the drop-down grid used to pick a BACnet generic extension resource, with Number, Name,
' Type and Delete columns. Clicking a normal cell marks the row as chosen and closes the
' drop-down. Clicking Delete asks for confirmation, deletes the resource and reloads the list.
' m_ResourceIndexToBind carries the index to reselect from the click handler into
' AddResourceIndexInView, which runs while the list is rebuilt.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Bacnet
Public Class GridViewGenericExtensionResourceEditor
    Inherits GridViewLimitedResourceEditor

    Public Sub New(application As GplApplication, resourceType As Type)
        MyBase.New(application, resourceType)

        ' The Number column is created here, and the AddNumberColumn override below adds none.
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()"))
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Type", "Type", "GetExtensionDisplayName()"))
        ' The shared application image is cloned so this column gets its own Image object.
        ResourceGridColumns.Add(New LimitedResourceEditorImageGridColumn(Me, "Delete", "Delete", "") With {.Image = CType(GplApplication.GetApplicationImage("Delete").Clone(), Image)})

    End Sub

    Protected Overrides ReadOnly Property AddResourceLabelText() As String
        Get
            Return "Manage subnet extensions..."
        End Get
    End Property

    Protected Overrides ReadOnly Property ProvideAddResourceLabel() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub OnAddResourceLabelClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ' The drop-down is closed before the generic extension configuration is shown.
        CloseDropDown()
        CType(Application.UIPlatform, BacnetUIPlatform).ShowResourceConfiguration(GetType(BacnetGenericExtensionResource))
    End Sub

    Private m_Loading As Boolean
    ''' <summary>
    ''' A value of -1 means no row is to be reselected. Any other value is compared with each index
    ''' added during a reload.
    ''' </summary>
    Private m_ResourceIndexToBind As Integer = -1

    Protected Overrides Sub AddNumberColumn()
    End Sub

    Protected Overrides Function GetIndexList() As List(Of Integer)
        Dim IndexList As New List(Of Integer)

        Dim Resources As List(Of ResourceUsageInfo) = Application.ProjectManager.Project.ResourceManager.GetResources(ResourceType, True)

        For Each EditableResource As ResourceUsageInfo In Resources
            IndexList.Add(EditableResource.Index)
        Next

        Return IndexList
    End Function

    Protected Overrides Sub OnEditValueCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        ' Clicks on the header row arrive with RowIndex -1 and are ignored.
        If e.RowIndex < 0 Then Return

        ' Each row's Tag holds the resource index, which is used to look up the clicked resource.
        Dim EditableResource As BacnetGenericExtensionResource = CType(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(BacnetGenericExtensionResource), CInt(Rows(e.RowIndex).Tag)), BacnetGenericExtensionResource)
        If e.ColumnIndex = Me.Columns("Delete").Index Then
            ' Button2 is the default, so pressing Enter answers No and keeps the resource.
            If MessageBox.Show(String.Format(My.Resources.UI_Strings.GenericExtensionList_DataGridView1_CellClick_DeleteConfiguration, EditableResource.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                EditableResource.Delete()
                ' The current index is recorded before reloading, so its row can be reselected as
                ' rows are re-added.
                m_ResourceIndexToBind = LimitedResourceIndex
                LoadResourcesList()
            End If
        Else
            If (e.RowIndex >= 0) Then
                ItemSelected = True
                Rows(e.RowIndex).Selected = True
                CloseDropDown()
            End If
        End If

    End Sub

    Protected Overrides Sub AddResourceIndexInView(ByVal index As Integer)
        MyBase.AddResourceIndexInView(index)

        ' Each match is the newest row, so Rows.Count - 1 selects it. For example, with indices 1,
        ' 3 and 5 and a target of 3, the second row is selected.
        If (m_ResourceIndexToBind = index) AndAlso (Rows.Count > 0) Then
            ClearSelection()
            ItemSelected = True
            Rows(Rows.Count - 1).Selected = True
        End If
    End Sub
End Class
End Namespace
