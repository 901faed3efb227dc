Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Win.Controls

Namespace UIPlatforms
    ''' <summary>
    ''' A dialog box to select one resource by conserving some limits.
    ''' <para>Only selected resource will be accepted
    ''' </para>
    ''' <para>It allows to limit the resource selection by resource type
    ''' </para>
    ''' <para>First you have to affect the calling Gpl App and the resource Type to use.
    ''' </para>
    ''' <para>If you don't show the dialog it will never be Selected Resource Value.
    ''' </para>
    ''' </summary>
    Public Class LimitedResourceSelector
        Private m_ResourceType As Type
        Private m_Application As GplApplication

        ''' <summary>
        ''' The resource type to select
        ''' </summary>
        Public Property ResourceType As Type
            Get
                Return m_ResourceType
            End Get
            Set(value As Type)
                m_ResourceType = value
            End Set
        End Property

        ''' <summary>
        ''' The GPL application, the dialog is built from
        ''' </summary>
        Public Property Application As GplApplication
            Get
                Return m_Application
            End Get
            Set(value As GplApplication)
                m_Application = value
            End Set
        End Property

        ''' <summary>
        ''' The selected resource
        ''' </summary>
        Public ReadOnly Property SelectedResource As ConfigurableResource
            Get
                ' MultiSelect is off, so there is at most one selected item.
                If lvwResources.SelectedItems.Count > 0 Then
                    Return CType(lvwResources.SelectedItems(0).Tag, ConfigurableResource)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private m_ResourcesToHide As New List(Of ConfigurableResource)

        ''' <summary>
        ''' Gets the list of resources that must be hidden.
        ''' </summary>
        Public ReadOnly Property ResourcesToHide As List(Of ConfigurableResource)
            Get
                Return m_ResourcesToHide
            End Get
        End Property

        ''' <summary>
        ''' Renders the specified custom text
        ''' </summary>
        Public Property InstructionsText As String
            Get
                Return lblInstructions.Text
            End Get
            Set(value As String)
                lblInstructions.Text = value
            End Set
        End Property

        Private Sub LimitedResourceSelector_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            'Populate the list
            LoadResourceList()
        End Sub

        ''' <summary>
        ''' Application and ResourceType must be set before the form loads, since both are
        ''' dereferenced here. Hiding and availability are read only once at load, so later changes
        ''' to ResourcesToHide have no effect on the shown list.
        ''' </summary>
        Private Sub LoadResourceList()
            'Retrieve the list of Available resource indexes
            Dim lstAvailableIndexes As List(Of Integer) = Application.DevicePlatform.GetAvailableResourceIndexes(Application.ProjectManager.Project, ResourceType)
            Dim lstResources As List(Of ResourceUsageInfo) = Application.ProjectManager.Project.ResourceManager.GetResources(m_ResourceType, False)
            'Populate the list of Resources
            For Each info As ResourceUsageInfo In lstResources
                If Not m_ResourcesToHide.Contains(info) Then
                    ' A resource is listed only if it is both in the project's resource list and
                    ' among the available indexes; an empty index list leaves the dialog empty.
                    If lstAvailableIndexes.Contains(info.Index) Then
                        'Add the item
                        With lvwResources.Items.Add(info.GetIndexToDisplay())
                            ' The first column keeps the raw index in its Tag, while its text is
                            ' the display form of that index.
                            .SubItems(0).Tag = info.Index
                            .SubItems.Add(info.Name)
                            .Tag = info
                        End With
                    End If
                End If
            Next

            'Sort
            lvwResources.SortColumn(0, ColumnSortOrder.Ascending, True)
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
            ' Returning without setting DialogResult keeps the dialog open, so OK never completes
            ' without a selection.
            If lvwResources.SelectedItems.Count = 0 Then
                MessageBox.Show("No source object has been selected for the copy.", [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
            DialogResult = Windows.Forms.DialogResult.Cancel
            'Clear the selection
            lvwResources.SelectedItems.Clear()
            Me.Close()
        End Sub

        Private Sub lvwResources_DoubleClick(sender As Object, e As EventArgs) Handles lvwResources.DoubleClick
            ' Double-click goes through the same empty-selection check as the OK button.
            btnOK.PerformClick()
        End Sub
    End Class
End Namespace
