' Shows light and sunblind resources in a drop-down grid with Source, Number and Name columns. A
' Type column is added only for light or sunblind output resources. The rows come from the
' project's resource manager, and each row stores its resource index in its Tag. The add-resource
' link does not create a resource here; it closes the drop-down and opens the IP platform's module
' configuration. A flag records that the link was used, so the grid selection is cleared when the
' edit finishes.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI

Public Class GridViewLightAndSunblindModuleResourceEditor
    Inherits GridViewLimitedResourceEditor

#Region "Private Members"

    Private m_Loading As Boolean
    ''' <summary>
    ''' Set when the module configuration is opened from the link, and consumed by
    ''' OnEditValueFinished.
    ''' </summary>
    Private m_ResourceConfiguratorInvoked As Boolean

#End Region

#Region "Constructor"

    Public Sub New(ByVal application As GplApplication, ByVal resourceType As Type)
        MyBase.New(application, resourceType)
        ' The column order here sets the grid's column order. The Number column is added at this
        ' point because AddNumberColumn is overridden to add nothing.
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Source", "Source", "GetModuleNameToDisplay()"))
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()"))
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
        ' IsAssignableFrom also accepts types derived from either output resource type.
        If GetType(BacnetIPLightOutputResource).IsAssignableFrom(resourceType) OrElse GetType(BacnetIPSunblindOutputResource).IsAssignableFrom(resourceType) Then
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Type", "Type", "OutputType/Value"))
        End If
    End Sub

#End Region

#Region "Overrides Of LimitedGridViewResourceEditor"

    Protected Overrides ReadOnly Property AddResourceLabelText() As String
        Get
            Return "Manage light and sunblind modules..."
        End Get
    End Property

    Protected Overrides ReadOnly Property ProvideAddResourceLabel() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub OnAddResourceLabelClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        CloseDropDown()
        ' This requires the application's UI platform to be an IPUIPlatform, because CType throws
        ' on any other platform.
        CType(Application.UIPlatform, IPUIPlatform).ShowResourceConfiguration(GetType(BacnetIPLightAndSunblindModuleResource))
        m_ResourceConfiguratorInvoked = True
    End Sub

    Protected Overrides Sub AddNumberColumn()
        'Does nothing.
    End Sub

    Protected Overrides Function GetIndexList() As System.Collections.Generic.List(Of Integer)
        Dim list As New List(Of Integer)()
        ' Each usage returned for ResourceType becomes one index, in the order the resource
        ' manager returns them.
        Dim usages As List(Of ResourceUsageInfo) = Application.ProjectManager.Project.ResourceManager.GetResources(ResourceType, True)
        For Each usage As ResourceUsageInfo In usages
            list.Add(usage.Index)
        Next
        Return list
    End Function

    Protected Overrides Sub AddResourceIndexInView(ByVal index As Integer)
        ' m_Loading is True only while the empty row is appended. The Finally block clears it even
        ' if Rows.Add throws.
        m_Loading = True
        Dim row As DataGridViewRow
        Try
            Rows.Add()
            row = Rows(Rows.Count - 1)
            ' The Tag keeps the resource index so a row can be mapped back to its resource.
            row.Tag = index
        Finally
            m_Loading = False
        End Try
        For Each column As LimitedResourceEditorGridColumn In ResourceGridColumns
            ' Cells are looked up by column name, so each column's Name must match the name used
            ' when it was added in the constructor.
            row.Cells(column.Name).Value = GetColumnValueToDisplay(index, column)
        Next
    End Sub

    Protected Overrides Sub OnEditValueCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        MyBase.OnEditValueCellClick(sender, e)
    End Sub

    Protected Overrides Sub OnEditValueFinished()
        ' The selection is cleared only when the configuration was opened through the link, and
        ' the flag is reset so the next edit behaves normally.
        If m_ResourceConfiguratorInvoked Then
            ClearSelection()
            m_ResourceConfiguratorInvoked = False
        End If
    End Sub

#End Region

End Class
