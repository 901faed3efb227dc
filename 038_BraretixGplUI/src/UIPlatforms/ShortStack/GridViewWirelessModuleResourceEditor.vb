' Lists the project's wireless sensor resources in a drop-down grid editor built on the limited
' resource editor, with name, sensor type, sensor ID and delete columns. OnEditValueCellClick
' either deletes a sensor after confirmation and rebuilds the list, or selects the clicked row and
' closes the drop-down. During the rebuild after a delete, m_ResourceIndexToBind holds the
' editor's bound index so AddResourceIndexInView can reselect that sensor's row. The add link
' opens the configuration view for the sensor type without creating a resource first.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Runtime
Imports System.Configuration
Imports System.Windows.Forms

Namespace UIPlatforms.ShortStack
    Public Class GridViewWirelessModuleResourceEditor
        Inherits GridViewLimitedResourceEditor

#Region "Constructor"
        Public Sub New(ByVal application As GplApplication, ByVal resourceType As System.Type)
            MyBase.New(application, resourceType)
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
            ' The sensor type column reads its value through a method call path rather than a
            ' property path.
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SensorType", "Sensor Type", "GetModuleDisplayName()"))
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SensorId", "Sensor ID", "ModuleId/Value"))
            Dim deleteColumn As New LimitedResourceEditorImageGridColumn(Me, "Delete", "Delete", "")
            deleteColumn.Image = GplApplication.GetApplicationImage("Delete")
            ResourceGridColumns.Add(deleteColumn)
        End Sub
#End Region 'Constructor

#Region "Private fields"
        Private m_Loading As Boolean
        ''' <summary>
        ''' Resource index whose row is reselected during the reload that follows a delete.
        ''' </summary>
        Private m_ResourceIndexToBind As Integer = -1
#End Region 'Private fields

#Region "Override methods"
        Protected Overrides Sub OnEditValueCellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
            If (e.RowIndex < 0) Then Return
            ' The row Tag holds the resource index. The resource is fetched before the column
            ' check because the delete prompt needs its name.
            Dim wirelessModuleResource = CType(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(ShortStackWirelessModuleResource), CType(Rows(e.RowIndex).Tag, Integer)), ShortStackWirelessModuleResource)
            If (e.ColumnIndex = Columns("Delete").Index) Then
                If (MessageBox.Show(String.Format("Are you sure you want to delete the configuration of the wireless sensor '{0}' ?", wirelessModuleResource.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then
                    wirelessModuleResource.Delete()
                    ' Setting the field before LoadResourcesList and clearing it right after
                    ' limits the reselection to this one rebuild. This keeps the sensor that is
                    ' still bound to the editor highlighted when another sensor was deleted.
                    m_ResourceIndexToBind = MyBase.LimitedResourceIndex
                    Me.LoadResourcesList()
                    m_ResourceIndexToBind = -1
                End If
            ElseIf (e.RowIndex >= 0) Then
                ' Setting ItemSelected before the drop-down closes lets the base editor take the
                ' clicked row as the chosen sensor.
                MyBase.ItemSelected = True
                MyBase.Rows(e.RowIndex).Selected = True
                Me.CloseDropDown()
            End If
        End Sub
#End Region 'Override methods

#Region "AddResourceLabel related members"
        Protected Overrides ReadOnly Property AddResourceLabelText() As String
            Get
                Return "Add new sensor..."
            End Get
        End Property

        Protected Overrides ReadOnly Property ProvideAddResourceLabel() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnAddResourceLabelClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            Me.CloseDropDown()
            ' No resource is created here; the configuration view receives only the resource type.
            CType(Application.UIPlatform, ShortStackUIPlatform).ShowResourceConfiguration(GetType(ShortStackWirelessModuleResource))
        End Sub

        Protected Overrides Function GetIndexList() As System.Collections.Generic.List(Of Integer)
            Dim indexList As New List(Of Integer)
            Dim resources As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackWirelessModuleResource), True)
            ' Each usage entry is cast to the wireless module type so that its Index can be read.
            For Each resource As ShortStackWirelessModuleResource In resources
                indexList.Add(resource.Index)
            Next
            Return indexList
        End Function

        Protected Overrides Sub AddResourceIndexInView(ByVal index As Integer)
            MyBase.AddResourceIndexInView(index)
            ' The row just added is the last one, so it is the row for index. Outside a delete,
            ' m_ResourceIndexToBind is -1, so no row gets selected here.
            If m_ResourceIndexToBind = index AndAlso Rows.Count > 0 Then
                ' Clearing first makes the rebound row the only selected row.
                ClearSelection()
                MyBase.ItemSelected = True
                Rows(Rows.Count - 1).Selected = True
            End If
        End Sub
#End Region 'AddResourceLabel related members
    End Class
End Namespace
