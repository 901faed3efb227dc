' Lists the project's BACnet wireless module resources in a drop-down grid, with a delete icon on
' each row. Each row's Tag holds a resource index used to look the resource up in the resource
' manager. A confirmed delete records the editor's limited-resource index and reloads the list,
' and the row with that index is then selected again as rows are re-added. A click on any other
' cell selects the row and closes the drop-down.
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace UIPlatforms.Bacnet
    Public Class GridViewWirelessModuleResourceEditor
        Inherits GridViewLimitedResourceEditor

#Region " Attributes "

        Private m_Loading As Boolean
        ''' <summary>
        ''' Holds the index to select while the list reloads. It is -1 until a delete sets it.
        ''' </summary>
        Private m_ResourceIndexToBind As Integer = -1

#End Region

#Region " Ctors "

        Public Sub New(application As GplApplication, resourceType As Type)
            MyBase.New(application, resourceType)

            ' The first string is the column name used for lookups such as Columns("Delete"), the
            ' second is the header text and the third is the value expression read from each
            ' resource.
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SensorType", "Sensor Type", "GetModuleDisplayName()"))
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SensorId", "Sensor ID", "ModuleId/Value"))

            ' The delete column binds no value; it only shows the image and is recognised by its
            ' name in the click handler.
            Dim imageDelete As New LimitedResourceEditorImageGridColumn(Me, "Delete", "Delete", "")
            imageDelete.Image = GplApplication.GetApplicationImage("Delete")
            ResourceGridColumns.Add(imageDelete)
        End Sub

#End Region

#Region " Overloads "

        Protected Overrides Sub OnEditValueCellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
            If e.RowIndex >= 0 Then
                ' The row's Tag holds the resource index, which the resource manager uses to fetch
                ' the clicked module.
                Dim wirelessModuleResource = DirectCast(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(BacnetWirelessModuleResource), CInt(Rows(e.RowIndex).Tag)), BacnetWirelessModuleResource)
                If e.ColumnIndex = Me.Columns("Delete").Index Then
                    ' Delete the resource.
                    If MessageBox.Show(String.Format("Are you sure you want to delete the configuration of the wireless sensor '{0}' ?", wirelessModuleResource.Name), [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        wirelessModuleResource.Delete()
                        ' Recorded before the reload so AddResourceIndexInView can select the row
                        ' with this index once the list is rebuilt.
                        m_ResourceIndexToBind = Me.LimitedResourceIndex
                        LoadResourcesList()
                    End If
                Else
                    If e.RowIndex >= 0 Then
                        ItemSelected = True

                        Rows(e.RowIndex).Selected = True
                        CloseDropDown()
                    End If
                End If
            End If
        End Sub

        Protected Overrides ReadOnly Property AddResourceLabelText As String
            Get
                Return "Add new sensor..."
            End Get
        End Property

        Protected Overrides ReadOnly Property ProvideAddResourceLabel As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnAddResourceLabelClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            CloseDropDown()
            ' The cast requires the application's UI platform to be the BACnet one.
            DirectCast(Application.UIPlatform, BacnetUIPlatform).ShowResourceConfiguration(GetType(BacnetWirelessModuleResource))
        End Sub

        Protected Overrides Function GetIndexList() As System.Collections.Generic.List(Of Integer)
            Dim indexList As New List(Of Integer)

            ' Each returned usage info is cast to the wireless module type, and an empty result
            ' gives an empty index list.
            Dim resources As List(Of Model.Configuration.ResourceUsageInfo) = Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetWirelessModuleResource), True)
            For Each resource In resources
                Dim wirelessModule = DirectCast(resource, BacnetWirelessModuleResource)
                indexList.Add(wirelessModule.Index)
            Next

            Return indexList
        End Function

        Protected Overrides Sub AddResourceIndexInView(index As Integer)
            MyBase.AddResourceIndexInView(index)

            ' The Rows.Count check avoids indexing an empty grid, and the last row is taken as the
            ' one the base call just appended.
            If m_ResourceIndexToBind = index AndAlso Rows.Count > 0 Then
                ClearSelection()

                ItemSelected = True
                Rows(Rows.Count - 1).Selected = True
            End If
        End Sub

#End Region

    End Class
End Namespace
