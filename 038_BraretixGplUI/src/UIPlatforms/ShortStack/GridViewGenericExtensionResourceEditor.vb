' Lists generic extension resources in a dropdown grid, with columns for number, name, type and a
' delete icon. Rows come from GetIndexList, which asks the project's resource manager for every
' resource of the editor's type, and each row's Tag holds the index used to find its resource
' again on a click. A click on the delete cell asks for confirmation, deletes the resource and
' reloads the list. A click on any other cell selects that row and closes the dropdown. The link
' label closes the dropdown and opens the platform's configuration window for generic extensions.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration
Imports System.Windows.Forms

Namespace UIPlatforms.ShortStack
Public Class GridViewGenericExtensionResourceEditor
    Inherits GridViewLimitedResourceEditor

#Region " CONSTRUCTORS "
    Public Sub New(ByVal application As GplApplication, ByVal resourceType As Type)
        MyBase.New(application, resourceType)
        ' The last argument is the member expression shown in the cell, so Number displays
        ' GetDefaultNameToDisplay() and Type displays GetExtensionDisplayName().
        Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()"))
        Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
        Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Type", "Type", "GetExtensionDisplayName()"))
        ' The shared application image is cloned, so the column holds its own copy of the image.
        Me.ResourceGridColumns.Add(New LimitedResourceEditorImageGridColumn(Me, "Delete", "Delete", "") With {.Image = DirectCast(GplApplication.GetApplicationImage("Delete").Clone, Image)})
    End Sub

#End Region

#Region " PROTECTED PROPERTIES "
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
#End Region

#Region " PROTECTED METHODS "
    Protected Overrides Sub OnAddResourceLabelClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ' The dropdown is closed before the configuration window opens, so both are not shown at
        ' once.
        Me.CloseDropDown()
        DirectCast(Me.Application.UIPlatform, ShortStackUIPlatform).ShowResourceConfiguration(GetType(ShortStackGenericExtensionResource))
    End Sub

    ''' <summary>
    ''' This override is empty, so no column is added here; the Number column is already built in
    ''' the constructor.
    ''' </summary>
    Protected Overrides Sub AddNumberColumn()
    End Sub

    Protected Overrides Function GetIndexList() As System.Collections.Generic.List(Of Integer)
        Dim indexList As New List(Of Integer)
        ' Rows follow the order of this list, and an empty result gives an empty grid.
        Dim resources As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(Me.ResourceType, True)
        For Each resource As ResourceUsageInfo In resources
            indexList.Add(resource.Index)
        Next
        Return indexList
    End Function

    Protected Overrides Sub OnEditValueCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' Header clicks arrive with RowIndex -1 and are ignored.
        If e.RowIndex >= 0 Then
            Dim info As ShortStackGenericExtensionResource = DirectCast(Me.Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(ShortStackGenericExtensionResource), CInt(Me.Rows.Item(e.RowIndex).Tag)), ShortStackGenericExtensionResource)
            If e.ColumnIndex = Me.Columns.Item("Delete").Index Then
                ' The default button is the second one (No), so pressing Enter does not delete.
                If MessageBox.Show(String.Format(My.Resources.UI_Strings.GenericExtensionList_DataGridView1_CellClick_DeleteConfiguration, DirectCast(info, ResourceUsageInfo).Name), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    DirectCast(info, ResourceUsageInfo).Delete()
                    ' The list is reloaded after the delete so the removed resource's row goes
                    ' away.
                    LoadResourcesList()
                End If
            ElseIf e.RowIndex >= 0 Then
                ' ItemSelected and the row selection are set before CloseDropDown, so they are
                ' already in place when the dropdown closes.
                Me.ItemSelected = True
                Me.Rows.Item(e.RowIndex).Selected = True
                CloseDropDown()
            End If
        End If
    End Sub

    Protected Overrides Sub AddResourceIndexInView(ByVal index As Integer)
        MyBase.AddResourceIndexInView(index)

        ' When the index just added equals m_ResourceIndexToBind, any earlier selection is cleared
        ' and the last row is selected.
        If m_ResourceIndexToBind = index AndAlso Me.Rows.Count > 0 Then
            Me.ClearSelection()
            Me.ItemSelected = True
            Me.Rows.Item(Me.Rows.Count - 1).Selected = True
        End If
    End Sub
#End Region

#Region " PRIVATE VARIABLES "
    Private m_Loading As Boolean
    Private m_ResourceIndexToBind As Integer = -1
#End Region

End Class
End Namespace
