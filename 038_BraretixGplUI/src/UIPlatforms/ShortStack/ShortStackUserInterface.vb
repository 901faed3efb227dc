Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon

Namespace UIPlatforms.ShortStack

    ''' <summary>
    ''' Lists resources of the given type with Source, Number and Name columns, plus Type for light
    ''' and sunblind outputs. Its link opens the light and sunblind module manager instead of adding
    ''' a resource.
    ''' </summary>
    Public Class GridViewLightAndSunblindModuleResourceEditor
        Inherits GridViewLimitedResourceEditor

        ''' <summary>
        ''' Class constructor
        ''' </summary>
        ''' <param name="application"></param>
        ''' <param name="resourceType"></param>
        ''' <remarks></remarks>
        Public Sub New(application As GplApplication, resourceType As Type)
            MyBase.New(application, resourceType)
            ' Source and Number come from each resource's display methods. They take the place of
            ' the base Number column, which AddNumberColumn suppresses.
            Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Source", "Source", "GetModuleNameToDisplay()")) 'Mapping light
            Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()")) 'Mapping light

            Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
            ' Only light and sunblind output resources get a Type column. Other resource types
            ' show no output type.
            If resourceType Is GetType(ShortStackLightOutputResource) OrElse resourceType Is GetType(ShortStackSunblindOutputResource) Then
                Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Type", "Type", "OutputType/Value"))
            End If
        End Sub

        ''' <summary>
        ''' Overrides the add resource link label text
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property AddResourceLabelText() As String
            Get
                Return "Manage light and sunblind modules..."
            End Get
        End Property

        ''' <summary>
        ''' Overrides the <see cref="ProvideAddResourceLabel"/> by permitting the link label to be added
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property ProvideAddResourceLabel() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Overrides the OnAddResourceLabelClicked call back by showing a resource configuration
        ''' form for the specified resource type
        ''' </summary>
        ''' <param name="sender">The sender of the event</param>
        ''' <param name="e">A <see cref="LinkLabelLinkClickedEventArgs"/> instance containing event data</param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnAddResourceLabelClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
            'Close the resource editor drop down if open
            Me.CloseDropDown()

            'Display the resource configuration dialog for the light and sunblind module resources
            Dim uiPlatform As ShortStackUIPlatform = DirectCast(Me.Application.UIPlatform, ShortStackUIPlatform)
            ' This always opens the module configuration, whatever ResourceType this grid lists.
            uiPlatform.ShowResourceConfiguration(GetType(ShortStackLightAndSunblindModuleResource))
            ' OnEditValueFinished reads this flag, so the selection is cleared only after the
            ' manager was opened from here.
            Me.m_ResourceConfiguratorInvoked = True
        End Sub

        ''' <summary>
        ''' Overrides <see cref="AddNumberColumn"/> by not adding the "Number" column
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub AddNumberColumn()
            'Not adding this column here
        End Sub

        ''' <summary>
        ''' Overrides <see cref="GetIndexList"/> by returning a list of index
        ''' based on each mapping light resource
        ''' </summary>
        ''' <returns>List(of Integer)</returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetIndexList() As System.Collections.Generic.List(Of Integer)
            Dim indexList As New List(Of Integer)
            ' Each resource of this type adds one index, in the order the resource manager returns
            ' them. An empty result leaves the grid with no rows.
            Dim shortStackResources As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(Me.ResourceType, True)

            For Each resource As ResourceUsageInfo In shortStackResources
                indexList.Add(resource.Index)
            Next
            Return indexList
        End Function

        ''' <summary>
        ''' Overrides <see cref="AddResourceIndexInView(Integer)"/> by adding the index row
        ''' representing the each mapping light resource value
        ''' </summary>
        ''' <param name="index">The index to add</param>
        ''' <remarks></remarks>
        Protected Overrides Sub AddResourceIndexInView(index As Integer)
            Me.m_Loading = True
            Dim row As DataGridViewRow
            Try

                Me.Rows.Add()
                ' Rows.Add appends, so the new row is the last one. Its Tag holds the resource
                ' index.
                row = Me.Rows(Me.Rows.Count - 1)
                row.Tag = index
            Finally
                Me.m_Loading = False
            End Try

            ' Cells are looked up by column name, so a ResourceGridColumns entry with no matching
            ' grid column makes Item throw.
            For Each column As LimitedResourceEditorGridColumn In ResourceGridColumns
                row.Cells.Item(column.Name).Value = Me.GetColumnValueToDisplay(index, column)
            Next
        End Sub

        ''' <summary>
        ''' Overrides <see cref="OnEditValueCellClick"/> by determining first of the user clicked on the proper cell
        ''' </summary>
        ''' <param name="sender">The cell clicked</param>
        ''' <param name="e">A <see cref="DataGridViewCellEventArgs"/> instance containing the event data</param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnEditValueCellClick(sender As Object, e As DataGridViewCellEventArgs)
            MyBase.OnEditValueCellClick(sender, e)
        End Sub

        ''' <summary>
        ''' Overrides OnEditValueFinished when the configuration dialog is closed
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub OnEditValueFinished()
            ' Other edits keep the current selection. The flag is reset so that only the next
            ' manager visit clears it again.
            If (Me.m_ResourceConfiguratorInvoked) Then
                'Reset selection
                Me.ClearSelection()
                Me.m_ResourceConfiguratorInvoked = False
            End If
        End Sub

        Private m_Loading As Boolean
        Private m_ResourceConfiguratorInvoked As Boolean
    End Class

    ''' <summary>
    ''' Format editor for ShortStack Format
    ''' </summary>
    ''' <remarks></remarks>
    Public Class FormatEditor
        Inherits System.Drawing.Design.UITypeEditor


        ''' <summary>
        ''' The maximum length allowed: 2 in order to eliminate accidental long string DRF
        ''' </summary>
        ''' <remarks></remarks>
        Private m_MaximumLength As Integer = 2

        ''' <summary>
        ''' Gets or sets the maximum length allowed
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property MaximumLength() As Integer
            Get
                Return Me.m_MaximumLength
            End Get
            Set(value As Integer)
                Me.m_MaximumLength = value
            End Set
        End Property

        Private m_Application As GplApplication

        Public Sub New(application As GplApplication)
            Me.m_Application = application
        End Sub

        ''' <summary>
        ''' Modal makes the property grid show a button that opens the format dialog.
        ''' </summary>
        Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return System.Drawing.Design.UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            ' A value of any type other than TypeFormatInfo throws here.
            Dim format As TypeFormatInfo = DirectCast(value, TypeFormatInfo)
            Dim editor As New Braretix.Network.Win.Lon.DrfFormatSelection()
            editor.SetHelpFileContext(GplApplication.GetHelpFileNamePath(), "78")
            editor.SelectedFormat = format
            editor.MaximumLength = Me.MaximumLength
            editor.ShowDialog()
            editor.Dispose()
            ' Only OK yields a new DrfFormat built from the selection. Cancel returns the original
            ' object, so the property is left unchanged.
            If editor.DialogResult = System.Windows.Forms.DialogResult.OK Then
                Return New DrfFormat(editor.SelectedFormat)
            Else
                Return value
            End If
        End Function

    End Class

End Namespace
