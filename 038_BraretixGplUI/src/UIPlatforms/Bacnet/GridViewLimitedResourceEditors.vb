' Two grid editors let the user pick from a limited pool of BACnet resources: one for light and
' sunblind module resources, one for hardware input and output resources. Each constructor chooses
' which display columns to register in ResourceGridColumns. The choice depends on the resource
' type passed in and, for hardware I/O, on whether the device platform supports extended I/O. The
' base class decides when AddResourceIndexInView runs. That method adds one row per resource
' index, tags the row with the index and fills every registered column through
' GetColumnValueToDisplay.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet
Imports System.Windows.Forms

Namespace UIPlatforms.Bacnet
Public Class GridViewLightAndSunblindModuleResourceEditor
    Inherits GridViewLimitedResourceEditor

    Private m_Loading As Boolean
    ''' <summary>
    ''' Set when the link has opened the module configuration screen. OnEditValueFinished reads it
    ''' once to clear the grid selection and then resets it.
    ''' </summary>
    Private m_ResourceConfiguratorInvoked As Boolean

    Public Sub New(application As GplApplication, resourceType As Type)
        MyBase.New(application, resourceType)

        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Source", "Source", "GetModuleNameToDisplay()"))
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()"))
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))

        ' Only light and sunblind output types get a fourth column, Type. Any other resource type
        ' shows Source, Number and Name only.
        If resourceType Is GetType(BacnetLightOutputResource) OrElse resourceType Is GetType(BacnetSunblindOutputResource) Then
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Type", "Type", "OutputType/Value"))
        End If
    End Sub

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

    Protected Overrides Sub OnAddResourceLabelClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        CloseDropDown()
        ' The drop-down is closed before the configuration screen opens. That screen is opened for
        ' the module resource type, whatever resource type this editor was built for.
        CType(Application.UIPlatform, BacnetUIPlatform).ShowResourceConfiguration(GetType(BacnetLightAndSunblindModuleResource))
        m_ResourceConfiguratorInvoked = True
    End Sub

    Protected Overrides Sub AddNumberColumn()
        ' Do nothing because the Index column for the light and sunblind output resources should not be shown
    End Sub

    Protected Overrides Function GetIndexList() As List(Of Integer)
        Dim indexList = New List(Of Integer)

        ' Indices come from the project's resource manager for this editor's resource type and are
        ' kept in the order returned.
        For Each resourceUsageInfo As ResourceUsageInfo In Application.ProjectManager.Project.ResourceManager.GetResources(ResourceType, True)
            indexList.Add(resourceUsageInfo.Index)
        Next

        Return indexList
    End Function

    Protected Overrides Sub AddResourceIndexInView(index As Integer)
        m_Loading = True

        Dim row As DataGridViewRow

        ' The Try/Finally makes sure m_Loading is cleared even if adding the row throws.
        Try
            Rows.Add()
            row = Rows(Rows.Count - 1)
            ' The tag keeps the resource index so the row can be mapped back to its resource
            ' later.
            row.Tag = index
        Finally
            m_Loading = False
        End Try

        ' Cells are filled outside the loading window. Each one is looked up by its column's Name.
        For Each column In ResourceGridColumns
            row.Cells(column.Name).Value = GetColumnValueToDisplay(index, column)
        Next
    End Sub

    Protected Overrides Sub OnEditValueCellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        MyBase.OnEditValueCellClick(sender, e)
    End Sub

    Protected Overrides Sub OnEditValueFinished()
        ' Unlike OnEditValueCellClick, this override does not call the base implementation. It
        ' only clears the selection after the configuration link was used.
        If m_ResourceConfiguratorInvoked Then
            ClearSelection()
            m_ResourceConfiguratorInvoked = False
        End If
    End Sub
End Class

Public Class GridViewHardwareIOResourceEditor
    Inherits GridViewLimitedResourceEditor

    Private m_Loading As Boolean

    Public Sub New(application As GplApplication, resourceType As Type)
        MyBase.New(application, resourceType)

        ' The Source column exists only on platforms with extended I/O. An input resource
        ' therefore shows five columns there (Source, Number, Name, Type, Format) and four
        ' elsewhere.
        If CType(Me.Application.DevicePlatform, BacnetPlatform).SupportsExtendedIO() Then
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Source", "Source", "GetSourceNameToDisplay()"))
        End If
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()"))
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))

        If resourceType Is GetType(BacnetHardwareInputResource) Then
            ' Inputs and outputs both use the header "Type" but bind to different properties under
            ' different column names.
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SignalInterpretation", "Type", "SignalInterpretation/Value"))
        ElseIf resourceType Is GetType(BacnetHardwareOutputResource) Then
            ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SignalType", "Type", "SignalType/Value"))
        End If

        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Format", "Format", "ResourceFormat"))
    End Sub

    Protected Overrides Sub AddNumberColumn()
        ' Hide the column for numbers as OEM names and default names are the same and use the same key name "Number"
    End Sub

    Protected Overrides Sub AddResourceIndexInView(index As Integer)
        ' Same row-adding pattern as the light and sunblind editor: tag the row with the index
        ' while m_Loading is set, then fill each column.
        m_Loading = True

        Dim row As DataGridViewRow

        Try
            Rows.Add()
            row = Rows(Rows.Count - 1)
            row.Tag = index
        Finally
            m_Loading = False
        End Try

        For Each column In ResourceGridColumns
            row.Cells(column.Name).Value = GetColumnValueToDisplay(index, column)
        Next
    End Sub
End Class
End Namespace
