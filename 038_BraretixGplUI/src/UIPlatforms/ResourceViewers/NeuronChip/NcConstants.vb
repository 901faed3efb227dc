' Lists NeuronChip numeric and enum constants in a grid and lets the user view and edit each
' constant's value and mode. ConstantsViewer registers the resource types and columns and wraps
' every resource in a ModeAndValueResourceWrapper. Before a full refresh it reads values from the
' device when online, copies them into the constant and records any read failure on the wrapper.
' ValueGridColumn and ModeGridColumn render from that wrapper state and show error text instead of
' a value when needed. The context-menu EditValue command and EditValueLinkColumn share one
' sequence: refresh structured values, open ValueEditor, copy back and save on OK, then refresh
' the selected rows.
#Region " Imports "

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.UI.UIPlatforms.NeuronChip
Imports Braretix.Shared.Properties

#End Region

Namespace UIPlatforms.ResourceViewers.NeuronChip

    ''' -----------------------------------------------------------------------------
    ''' Project	 : Global Programming Language Editor
    ''' 
    ''' <summary>
    ''' 	Viewer for constants resources
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class ConstantsViewer
        Inherits ResourceViewGrid

        Public Overrides ReadOnly Property ViewerName() As String
            Get
                Return "Constants"
            End Get
        End Property

        ''' <summary>
        ''' The key "EditValue" given to the button must match the Case in OnContextMenuToolClicked
        ''' and the lookup in UpdateContextMenuToolsVisibility, or the item never runs or never
        ''' shows.
        ''' </summary>
        Protected Overrides Sub Initialize()
            SupportedResourceTypes.Add(GetType(NeuronChipConstantNumeric))
            SupportedResourceTypes.Add(GetType(NeuronChipConstantEnum))

            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
            ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
            ' ValueGridColumn is read-only, so the grid only displays values; editing goes through
            ' the "EditValue" context item.
            ResourceGridColumns.Add(New ValueGridColumn("Value", Me, "Value"))
            ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))

            Dim def As New Infragistics.Win.UltraWinToolbars.ButtonTool("EditValue")
            def.SharedProps.Caption = "Edit Value"

            AddContextMenuItem(def)
        End Sub

        ''' <summary>
        ''' Every row wrapper is a ModeAndValueResourceWrapper; OnBeforeRefresh converts each list
        ''' element to that type in its For Each, and a wrapper of any other type would throw there.
        ''' </summary>
        Protected Overrides Function CreateResourceWrapper(ByVal resource As Braretix.Gpl.Model.Configuration.ResourceUsageInfo) As ResourceWrapper
            Return New ModeAndValueResourceWrapper(resource)
        End Function

        ''' <summary>
        ''' Device reads happen only when refreshAll is True; a partial refresh leaves each
        ''' wrapper's ReadException as it was.
        ''' </summary>
        Protected Overrides Sub OnBeforeRefresh(ByVal resourceWrappers As List(Of ResourceWrapper), ByVal refreshAll As Boolean)
            If refreshAll Then
                ' Caches the read outcome per owning configuration property element, with Nothing
                ' meaning success, so an owner shared by several constants is read once per pass.
                ' With three wrappers owned by A, the first refreshes A and stores Nothing, and
                ' the next two reuse that entry without touching the device.
                Dim readErrors As New Dictionary(Of Braretix.Network.Data.Lon.IConfigurationPropertyElement, Exception)

                ' While the device is offline the read block is skipped and each wrapper receives
                ' the current lastException, which stays Nothing when no online read ran in this
                ' pass.
                Dim lastException As Exception = Nothing

                For Each rw As ModeAndValueResourceWrapper In resourceWrappers

                    If (Me.Application.DevicePlatform.DeviceIsOnline) Then

                        ' Assumes every value field's OwnerEntity implements
                        ' IConfigurationPropertyElement; an owner that does not would fail this
                        ' conversion.
                        If Not readErrors.ContainsKey(CType(rw.ValueField.OwnerEntity, Braretix.Network.Data.Lon.IConfigurationPropertyElement)) Then
                            Try
                                ' Refresh(True) reads from the device; the failure is caught so
                                ' one unreadable element does not stop the remaining rows.
                                CType(rw.ValueField.OwnerEntity, Braretix.Network.Data.Lon.IConfigurationPropertyElement).Refresh(True)
                                ' Cleared after a successful read so an earlier element's failure
                                ' is not stored against this one.
                                lastException = Nothing
                            Catch e As Exception
                                lastException = e
                            End Try
                            readErrors(CType(rw.ValueField.OwnerEntity, Braretix.Network.Data.Lon.IConfigurationPropertyElement)) = lastException
                        Else
                            lastException = readErrors(CType(rw.ValueField.OwnerEntity, Braretix.Network.Data.Lon.IConfigurationPropertyElement))
                        End If

                        ' Only after a successful read is the device value copied into the model
                        ' constant and saved, so the model mirrors what the device returned.
                        If lastException Is Nothing Then
                            CType(CType(rw.Resource, NeuronChipConstantResource).ConstantValue, ObjectProperty).Value = CType(rw.ValueField, ObjectProperty).Value
                            CType(CType(rw.Resource, NeuronChipConstantResource).ConstantValue, ObjectProperty).Save()
                        End If

                    End If
                    ' Set on every wrapper, including those that reused a cached outcome, so the
                    ' columns can show "Cannot read from device".
                    rw.ReadException = lastException
                Next
            End If
        End Sub

        ''' <summary>
        ''' After handling its own key the tool is always passed to the base class, so base handling
        ''' for the other tools still runs.
        ''' </summary>
        Protected Overrides Sub OnContextMenuToolClicked(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase)
            Select Case tool.Key

                Case "EditValue"
                    EditValue()

            End Select

            MyBase.OnContextMenuToolClicked(tool)
        End Sub

#Region " Private Methods "

        ''' <summary>
        ''' Works on the first selected wrapper only; UpdateContextMenuToolsVisibility shows the
        ''' command just when exactly one row is selected.
        ''' </summary>
        Private Sub EditValue()
            Dim wrapper As ModeAndValueResourceWrapper = TryCast(Me.SelectedResourceWrappers(0), ModeAndValueResourceWrapper)
            If wrapper IsNot Nothing Then
                Try
                    ' Structured values are reread from the device before editing so the dialog
                    ' starts from current data; configuration property owners get Refresh(True),
                    ' other owners the plain Refresh.
                    If wrapper.ValueField.RootNode.IsStructure AndAlso Me.Application.DevicePlatform.DeviceIsOnline Then
                        If TypeOf wrapper.ValueField.OwnerEntity Is Braretix.Network.Data.Lon.IConfigurationPropertyElement Then
                            CType(wrapper.ValueField.OwnerEntity, Braretix.Network.Data.Lon.IConfigurationPropertyElement).Refresh(True)
                        Else
                            wrapper.ValueField.OwnerEntity.Refresh()
                        End If
                    End If

                    Dim editor As New ValueEditor
                    editor.Text = "Edit Value  [" & Me.SelectedResourceWrappers(0).Name & "]"
                    editor.Application = Me.Application

                    ' ValueProperty, when present, is edited in preference to ValueField; the save
                    ' step below depends on that choice.
                    If wrapper.ValueProperty IsNot Nothing Then
                        editor.Field = wrapper.ValueProperty
                    Else
                        editor.Field = wrapper.ValueField
                    End If
                    editor.ResourceFormat = wrapper.Resource.ResourceFormat
                    editor.ShowDialog(Me.Application.MainForm)
                    editor.Dispose()

                    ' Save data
                    If editor.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso _
                        wrapper.ValueProperty IsNot Nothing AndAlso Me.Application.DevicePlatform.DeviceIsOnline Then
                        ' Write-back happens only on OK, with a ValueProperty and with the device
                        ' online: the edited value is copied into ValueField, then the owning
                        ' entity is saved, or the field itself if there is no owner. When
                        ' ValueProperty is Nothing no copy is made here.
                        CType(wrapper.ValueField, ObjectProperty).Value = CType(wrapper.ValueProperty, ObjectProperty).Value

                        If wrapper.ValueField.OwnerEntity IsNot Nothing Then
                            wrapper.ValueField.OwnerEntity.Save()
                        Else
                            CType(wrapper.ValueField, ObjectProperty).Save()
                        End If
                    End If

                    If editor.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        ' The selected rows are refreshed on OK even when nothing was written, so
                        ' the grid redraws from the wrapper state.
                        Me.RefreshSelectedResources()
                    End If

                Catch ex As Exception
                    ' Any failure while refreshing, editing or saving ends in an error box
                    ' captioned with the application name and is not rethrown.
                    MessageBox.Show(ex.Message, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End Try
            End If
        End Sub

#End Region

#Region " Base Class Overridden Methods "

        Protected Overrides Sub UpdateContextMenuToolsVisibility()
            MyBase.UpdateContextMenuToolsVisibility()

            ' Exactly one selected row is required, matching EditValue's use of index 0.
            Me.GetContextMenuItem("EditValue").SharedProps.Visible = MyBase.SelectedRows.Count = 1
        End Sub

#End Region

    End Class

#Region " EditValueLinkColumn "

    ''' <summary>
    ''' Link column whose text opens the value editor for a row; rows whose owning entity is
    ''' read-only show no link text.
    ''' </summary>
    Public Class EditValueLinkColumn
        Inherits LinkGridColumn

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid)
            Me.New(name, grid, name)
        End Sub

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid, ByVal text As String)
            MyBase.New(name, grid, text)
        End Sub

        Public Overrides Function GetValue(ByVal resourceWrapper As ResourceWrapper) As Object
            Dim wrapper As ModeAndValueResourceWrapper = TryCast(resourceWrapper, ModeAndValueResourceWrapper)

            If wrapper IsNot Nothing Then
                ' Assumes ValueField and its OwnerEntity are both set for every
                ' ModeAndValueResourceWrapper row.
                If wrapper.ValueField.OwnerEntity.ReadOnly Then
                    Return ""
                Else
                    Return Me.Text
                End If
            Else
                Return MyBase.GetValue(resourceWrapper)
            End If
        End Function

        ''' <summary>
        ''' Follows the same steps as ConstantsViewer.EditValue but reaches the application through
        ''' Me.Grid; the base OnLinkClicked runs only for ModeAndValueResourceWrapper rows.
        ''' </summary>
        Protected Overrides Sub OnLinkClicked(ByVal e As LinkClickedEventArgs)
            Dim wrapper As ModeAndValueResourceWrapper = TryCast(e.ResourceWrapper, ModeAndValueResourceWrapper)
            If wrapper IsNot Nothing Then
                Try
                    If wrapper.ValueField.RootNode.IsStructure AndAlso Me.Grid.Application.DevicePlatform.DeviceIsOnline Then
                        If TypeOf wrapper.ValueField.OwnerEntity Is Braretix.Network.Data.Lon.IConfigurationPropertyElement Then
                            CType(wrapper.ValueField.OwnerEntity, Braretix.Network.Data.Lon.IConfigurationPropertyElement).Refresh(True)
                        Else
                            wrapper.ValueField.OwnerEntity.Refresh()
                        End If
                    End If

                    Dim editor As New ValueEditor
                    editor.Text = "Edit Value  [" & e.ResourceWrapper.Name & "]"
                    editor.Application = Me.Grid.Application

                    If wrapper.ValueProperty IsNot Nothing Then
                        editor.Field = wrapper.ValueProperty
                    Else
                        editor.Field = wrapper.ValueField
                    End If
                    editor.ResourceFormat = wrapper.Resource.ResourceFormat
                    editor.ShowDialog(Me.Grid.Application.MainForm)
                    editor.Dispose()

                    ' Save data
                    If editor.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso _
                        wrapper.ValueProperty IsNot Nothing AndAlso Me.Grid.Application.DevicePlatform.DeviceIsOnline Then
                        CType(wrapper.ValueField, ObjectProperty).Value = CType(wrapper.ValueProperty, ObjectProperty).Value

                        If wrapper.ValueField.OwnerEntity IsNot Nothing Then
                            wrapper.ValueField.OwnerEntity.Save()
                        Else
                            CType(wrapper.ValueField, ObjectProperty).Save()
                        End If
                    End If

                    If editor.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        ' Assumes the owning grid implements IResourceViewer; otherwise this
                        ' conversion throws and the error box is shown.
                        CType(Me.Grid, IResourceViewer).RefreshSelectedResources()
                    End If

                Catch ex As Exception
                    MessageBox.Show(ex.Message, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End Try

                MyBase.OnLinkClicked(e)
            End If
        End Sub
    End Class

#End Region

#Region " ValueGridColumn "

    ''' <summary>
    ''' Read-only text column that shows each constant's current value, formatted when the resource
    ''' has a format, or an error message in its place.
    ''' </summary>
    Public Class ValueGridColumn
        Inherits TextGridColumn

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid)
            Me.New(name, grid, name)
        End Sub

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid, ByVal text As String)
            MyBase.New(name, grid, text)
            Me.ReadOnly = True
            Me.RefreshOnPropertyChange = True
        End Sub

        ''' <summary>
        ''' Checks run in order: a non-wrapper gives an empty string; an invalid wrapper gives
        ''' "Invalid &lt;display name&gt; number: n" with a one-based index, so Index 4 shows
        ''' "number: 5"; a recorded read failure gives its message; otherwise ValueProperty is used,
        ''' then ValueField when online, else the offline message.
        ''' </summary>
        Public Overrides Function GetValue(ByVal resourceWrapper As ResourceWrapper) As Object
            Dim wrapper As ModeAndValueResourceWrapper = TryCast(resourceWrapper, ModeAndValueResourceWrapper)
            Dim value As Object

            If wrapper Is Nothing Then
                Return String.Empty
            Else
                ' Error?
                If Not wrapper.IsValid Then
                    Return "Invalid " & ResourceManager.GetResourceDisplayName(wrapper.ResourceType) & " number: " & CStr(wrapper.Index + 1)
                ElseIf wrapper.ReadException IsNot Nothing Then
                    Return "Cannot read from device: " & wrapper.ReadException.Message
                Else
                    If wrapper.ValueProperty IsNot Nothing Then
                        ' Enum nodes supply NumericValue rather than their display value, so the
                        ' formatter below receives a number.
                        If TypeOf wrapper.ValueProperty Is EnumTreeNode Then
                            value = CType(wrapper.ValueProperty, EnumTreeNode).NumericValue
                        Else
                            value = CType(wrapper.ValueProperty, ObjectProperty).Value
                        End If
                    ElseIf Me.Grid.Application.DevicePlatform.DeviceIsOnline Then
                        If TypeOf wrapper.ValueField Is EnumTreeNode Then
                            value = CType(wrapper.ValueField, EnumTreeNode).NumericValue
                        Else
                            value = CType(wrapper.ValueField, ObjectProperty).Value
                        End If
                    Else
                        Return "Cannot access the network"
                    End If
                End If
            End If

            ' Without a format the raw value is returned; with one it is converted to Single
            ' first, so an integer 3 is passed as 3.0, and a non-numeric value makes CSng throw.
            If wrapper.Resource.ResourceFormat Is Nothing Then
                Return value
            Else
                Return wrapper.Resource.ResourceFormat.GetFormattedText(CSng(value), Me.Grid.Application.ProjectManager.Project)
            End If
        End Function
    End Class

#End Region

#Region " EditModeAndValueLinkColumn "

    ''' <summary>
    ''' Link column that opens the mode editor for the row's resource and refreshes the selected
    ''' rows when the dialog returns OK.
    ''' </summary>
    Public Class EditModeAndValueLinkColumn
        Inherits LinkGridColumn

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid)
            Me.New(name, grid, name)
        End Sub

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid, ByVal text As String)
            MyBase.New(name, grid, text)

        End Sub

        Protected Overrides Sub OnLinkClicked(ByVal e As LinkClickedEventArgs)
            Dim editor As New ModeEditor
            editor.ResourceName = e.ResourceWrapper.Name
            editor.ResourceIndex = e.ResourceWrapper.Index
            editor.ResourceType = e.ResourceWrapper.ResourceType
            editor.Application = Me.Grid.Application
            editor.ResourceFormat = e.ResourceWrapper.Resource.ResourceFormat

            ' This conversion runs before the Try, so a resource that does not implement
            ' IModifyValue throws out of the handler instead of reaching the error box.
            editor.Field = CType(e.ResourceWrapper.Resource, Braretix.Gpl.Model.Configuration.NeuronChip.IModifyValue)
            Try
                ' Shown without an owner form, unlike the ValueEditor dialogs, which pass
                ' MainForm.
                editor.ShowDialog()
                editor.Dispose()

                If editor.DialogResult = System.Windows.Forms.DialogResult.OK Then

                    ' add a small pause (flash issue)
                    System.Threading.Thread.Sleep(200)

                    ' Runs only on OK, after the 200 ms pause.
                    CType(Me.Grid, IResourceViewer).RefreshSelectedResources()

                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try

            ' The base handler runs in every case, including after an error was shown.
            MyBase.OnLinkClicked(e)
        End Sub

    End Class

#End Region

#Region " ResourceWrapper "

    Partial Public Class ModeAndValueResourceWrapper
        Inherits ResourceWrapper

        ''' <summary>
        ''' Tree node holding the device-side value; its OwnerEntity is what the viewer and link
        ''' columns refresh and save.
        ''' </summary>
        Public ReadOnly Property ValueField() As TreeNodeBase
            Get
                Return Me.m_ValueField
            End Get
        End Property
        Private m_ValueField As TreeNodeBase

        Public ReadOnly Property ModeField() As BitFieldTreeNode
            Get
                Return Me.m_ModeField
            End Get
        End Property
        Private m_ModeField As BitFieldTreeNode

        ''' <summary>
        ''' Written by ConstantsViewer.OnBeforeRefresh; Nothing means the last pass read the owner
        ''' successfully or did no read at all.
        ''' </summary>
        Public Property ReadException() As Exception
            Get
                Return Me.m_ReadException
            End Get
            Set(ByVal Value As Exception)
                Me.m_ReadException = Value
            End Set
        End Property
        Private m_ReadException As Exception

        ''' <summary>
        ''' Falls back when the resource has no name: a structure value that is not a network
        ''' variable input or output takes the field's own name, otherwise the owning network
        ''' object's name, otherwise an empty string.
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                If Not String.IsNullOrEmpty(Me.Resource.Name) Then
                    Return Me.Resource.Name
                Else
                    ' Special case:
                    '   when a resource is a structure, the ValueField will be the structure and the name will be:
                    '   <source resource name>.<field name>
                    If Me.ValueField IsNot Nothing AndAlso TypeOf Me.ValueField.RootNode Is StructureTreeNode AndAlso
                       Not TypeOf Me.Resource Is NeuronChipNetworkVariableInput AndAlso Not TypeOf Me.Resource Is NeuronChipNetworkVariableOutput Then
                        Return Me.ValueField.Name
                    ElseIf Me.ValueField IsNot Nothing AndAlso Me.ValueField.OwnerEntity IsNot Nothing Then
                        ' Assumes the owner entity implements INetworkObject.
                        Return CType(Me.ValueField.OwnerEntity, INetworkObject).Name
                    End If
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                MyBase.Name = Value
            End Set
        End Property

        ''' <summary>
        ''' When set, editors and ValueGridColumn prefer this over ValueField, and ValueGridColumn
        ''' shows it even while the device is offline.
        ''' </summary>
        Public ReadOnly Property ValueProperty() As TreeNodeBase
            Get
                Return Me.m_ValueProperty
            End Get
        End Property
        Private m_ValueProperty As TreeNodeBase

        ''' <summary>
        ''' When set, ModeGridColumn reads the mode from here instead of ModeField.
        ''' </summary>
        Public ReadOnly Property ModeProperty() As TreeNodeBase
            Get
                Return Me.m_ModeProperty
            End Get
        End Property
        Private m_ModeProperty As TreeNodeBase

        ''' <summary>
        ''' False makes both grid columns show the "Invalid ... number" text instead of a value.
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                Return Me.m_IsValid
            End Get
        End Property
        Private m_IsValid As Boolean

        ''' <summary>
        ''' The getters here only return stored fields, so ValueField, ModeField, ValueProperty,
        ''' ModeProperty and IsValid hold whatever ReloadModeAndValueFields leaves in them at
        ''' construction.
        ''' </summary>
        Public Sub New(ByVal resource As Braretix.Gpl.Model.Configuration.ResourceUsageInfo)
            MyBase.New(resource)
            ReloadModeAndValueFields()
        End Sub
    End Class

#End Region

#Region " ModeGridColumn "

    ''' <summary>
    ''' Read-only text column showing whether each resource is in manual or automatic mode, or the
    ''' same error texts as ValueGridColumn.
    ''' </summary>
    Public Class ModeGridColumn
        Inherits TextGridColumn

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid)
            Me.New(name, grid, name)
        End Sub

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid, ByVal text As String)
            MyBase.New(name, grid, text)
            Me.ReadOnly = True
            Me.RefreshOnPropertyChange = True
        End Sub

        Public Overrides Function GetValue(ByVal resourceWrapper As ResourceWrapper) As Object
            Dim wrapper As ModeAndValueResourceWrapper = TryCast(resourceWrapper, ModeAndValueResourceWrapper)

            If wrapper Is Nothing Then
                Return String.Empty
            Else
                ' Error?
                If Not wrapper.IsValid Then
                    Return "Invalid " & ResourceManager.GetResourceDisplayName(wrapper.ResourceType) & " number: " & CStr(wrapper.Index + 1)

                ElseIf wrapper.ReadException IsNot Nothing Then
                    Return "Cannot read from device: " & wrapper.ReadException.Message

                Else
                    If wrapper.ModeProperty IsNot Nothing Then
                        ' A stored value of 1 shows "Manual" and any other value "Auto"; unlike
                        ' the value column there is no online check before falling back to
                        ' ModeField.
                        Return IIf(CType(wrapper.ModeProperty, Braretix.Shared.Properties.ObjectProperty).Value = 1, "Manual", "Auto")
                    Else
                        Return IIf(CType(wrapper.ModeField, Braretix.Shared.Properties.ObjectProperty).Value = 1, "Manual", "Auto")
                    End If
                End If
            End If
        End Function
    End Class

#End Region

End Namespace
