' Shows SmartVue module resources in a grid with one row per input type that each module supports.
' Each BacnetSmartVueModuleResource expands into several SmartVueModuleResourceWrapper rows, each
' tagged with a ModuleObjectType from SmartVueInputType and filtered by SupportsInputType. The
' number column derives a per-row number from the module index and that input type. Add, remove
' and property-change events recreate or refresh those rows, and a ModelType change rebuilds them.
' A "Configure" context item opens the module's configuration when exactly one row is selected.
Namespace UIPlatforms.ResourceViewers.Bacnet

  Public Class SmartVueNumberGridColumn

    Inherits ResourceNumberGridColumn

#Region "Constructor"

    Public Sub New(name As String, grid As ResourceViewGrid)
      Me.New(name, grid, name)
    End Sub

    Public Sub New(name As String, grid As ResourceViewGrid, text As String)
      MyBase.New(name, grid, text)
    End Sub

#End Region

    ''' <summary>
    ''' Builds "&lt;display name&gt; &lt;nnn&gt;" from the module index and the row's input type,
    ''' giving each row of each module its own number.
    ''' </summary>
    Protected Overrides Function InternalGetFormattedNumberValue(resourceWrapper As ResourceWrapper) As String
      Dim smartVueResourceWrapper As SmartVueModuleResourceWrapper = DirectCast(resourceWrapper, SmartVueModuleResourceWrapper)
      ' Counts every SmartVueInputType value, not only the supported ones, so a module's numbers
      ' do not shift when its supported types change.
      Dim objectCount As Integer = System.Enum.GetValues(GetType(Model.Configuration.Common.SmartVueInputType)).Length
      Dim resourceDisplayName As String = Model.Configuration.ResourceManager.GetResourceDisplayName(smartVueResourceWrapper.ResourceType)

      ' With 4 input types, Index 2 and a type whose value is 1, the number is 2*4+1 = 9, shown as
      ' "009". The "000" format pads to at least three digits, so values above 999 show in full.
      Return String.Format("{0} {1:000}", resourceDisplayName, smartVueResourceWrapper.Index * objectCount + CInt(smartVueResourceWrapper.ModuleObjectType))
    End Function


  End Class

  Public Class SmartVueViewer

    Inherits ResourceViewGrid

#Region "Constructor"

    Public Sub New()
      MyBase.New()
    End Sub

#End Region

    Public Overrides ReadOnly Property ViewerName() As String
      Get
        Return "ComSensors"
      End Get
    End Property

    ''' <summary>
    ''' The custom listing in GetAllResourceWrappers runs only while this is the single supported
    ''' type. The "Configure" tool key must match the keys used in OnContextMenuToolClicked and
    ''' UpdateContextMenuToolsVisibility.
    ''' </summary>
    Protected Overrides Sub Initialize()
      MyBase.SupportedResourceTypes.Add(GetType(Model.Configuration.Bacnet.BacnetSmartVueModuleResource))

      MyBase.ResourceGridColumns.Add(New SmartVueNumberGridColumn("Number", Me, "Number"))
      MyBase.ResourceGridColumns.Add(New NameGridColumn("SensorName", Me, "Sensor Name"))
      ' Object Name is the only column here given a setter, routed to OnSetObjectName.
      MyBase.ResourceGridColumns.Add(New CustomTextGridColumn("ObjectName", Me, "Object Name", AddressOf OnGetObjectName, AddressOf OnSetObjectName))
      ' Present Value has no setter, is not shown automatically when added, and is not refreshed
      ' on property changes.
      Dim presentValueColumn As New CustomTextGridColumn("PresentValue", Me, "Present Value", AddressOf OnGetPresentValue, Nothing)
      presentValueColumn.AutoDisplayWhenAdded = False
      presentValueColumn.RefreshOnPropertyChange = False
      MyBase.ResourceGridColumns.Add(presentValueColumn)
      MyBase.ResourceGridColumns.Add(New CustomTextGridColumn("Format", Me, "Format", AddressOf OnGetObjectFormat, Nothing))

      Dim configureTool As New Infragistics.Win.UltraWinToolbars.ButtonTool("Configure")
      configureTool.SharedProps.Caption = "Configure..."
      MyBase.AddContextMenuItem(configureTool)
    End Sub

    Private Function OnGetPresentValue(resourceWrapper As ResourceWrapper) As Object
      Dim smartVueResourceWrapper As SmartVueModuleResourceWrapper = DirectCast(resourceWrapper, SmartVueModuleResourceWrapper)
      ' The present value needs the application instance, unlike the other getters.
      Return smartVueResourceWrapper.GetPresentValue(MyBase.Application)
    End Function

    Private Function OnGetObjectFormat(resourceWrapper As ResourceWrapper) As Object
      Dim smartVueResourceWrapper As SmartVueModuleResourceWrapper = DirectCast(resourceWrapper, SmartVueModuleResourceWrapper)
      Return smartVueResourceWrapper.GetObjectFormat()
    End Function

    Private Function OnGetObjectName(resourceWrapper As ResourceWrapper) As Object
      Dim smartVueResourceWrapper As SmartVueModuleResourceWrapper = DirectCast(resourceWrapper, SmartVueModuleResourceWrapper)
      Return smartVueResourceWrapper.GetObjectName()
    End Function

    Private Sub OnSetObjectName(resourceWrapper As ResourceWrapper, value As Object)
      Dim smartVueResourceWrapper As SmartVueModuleResourceWrapper = DirectCast(resourceWrapper, SmartVueModuleResourceWrapper)
      smartVueResourceWrapper.SetObjectName(CStr(value))
    End Sub

    Protected Overrides Sub OnContextMenuToolClicked(tool As Infragistics.Win.UltraWinToolbars.ToolBase)
      Select Case tool.Key
        Case "Configure"
          ' Acts only on the first selected wrapper. UpdateContextMenuToolsVisibility shows this
          ' item only when exactly one row is selected. The base handler still runs afterwards for
          ' every tool.
          Me.ConfigureBlock(MyBase.SelectedResourceWrappers(0))
      End Select
      MyBase.OnContextMenuToolClicked(tool)
    End Sub

    Protected Sub ConfigureBlock(wrapper As ResourceWrapper)
      ' The wrapper's resource must be an AdvancedConfigurableResource and the UI platform a
      ' BacnetUIPlatform, or the casts throw.
      CType(Application.UIPlatform, UIPlatforms.Bacnet.BacnetUIPlatform).ShowResourceConfiguration(New Model.Configuration.AdvancedConfigurableResource() {DirectCast(wrapper.Resource, Model.Configuration.AdvancedConfigurableResource)})
    End Sub

    Protected Overrides Sub UpdateContextMenuToolsVisibility()
      GetContextMenuItem("Configure").SharedProps.Visible = (MyBase.SelectedRows.Count = 1)
      MyBase.UpdateContextMenuToolsVisibility()
    End Sub

    Protected Overrides Function GetAllResourceWrappers() As Generic.List(Of ResourceWrapper)
      ' The second argument to GetResources is True only in All view mode. Any other set of
      ' supported types falls back to the base listing.
      If (MyBase.SupportedResourceTypes.Count = 1 AndAlso MyBase.SupportedResourceTypes(0) Is GetType(Model.Configuration.Bacnet.BacnetSmartVueModuleResource)) Then
        Dim result As New List(Of ResourceWrapper)()
        For Each r As Model.Configuration.Bacnet.BacnetSmartVueModuleResource In ResourceManager.GetResources(GetType(Model.Configuration.Bacnet.BacnetSmartVueModuleResource), ViewMode = ResourceViewMode.All)
          ' Passing False limits the rows to the input types this module supports.
          result.AddRange(CreateWrappersFromResource(r, False))
        Next
        Return result
      End If
      Return MyBase.GetAllResourceWrappers()
    End Function

    Protected Overrides Function CreateResourceWrapper(resource As Model.Configuration.ResourceUsageInfo) As ResourceWrapper
      ' Every cast to SmartVueModuleResourceWrapper in this class relies on wrappers being created
      ' as this type.
      Return New SmartVueModuleResourceWrapper(resource)
    End Function

    Public Overrides ReadOnly Property AutoCacheResourceWrappers() As Boolean
      Get
        ' Turned off for this viewer, where one resource maps to several wrappers that differ only
        ' in ModuleObjectType.
        Return False
      End Get
    End Property

    Protected Overrides Sub InternalResourceAdded(resource As Model.Configuration.ResourceUsageInfo)
      Dim resourceWrapper As SmartVueModuleResourceWrapper = DirectCast(Me.GetResourceWrapperFromResource(resource), SmartVueModuleResourceWrapper)
      ' If any wrapper already exists for the resource, nothing is added, which keeps a repeated
      ' add from duplicating rows.
      If (resourceWrapper Is Nothing) Then
        Dim resourceWrappers As List(Of ResourceWrapper) = CreateWrappersFromResource(DirectCast(resource, Model.Configuration.Bacnet.BacnetSmartVueModuleResource), False)
        For Each _resourceWrapper As ResourceWrapper In resourceWrappers
          MyBase.AddResourceWrapperInView(_resourceWrapper)
        Next
      End If
    End Sub

    Protected Overrides Sub InternalResourceRemoved(resource As Model.Configuration.ResourceUsageInfo)
      ' In All view mode, rows stay after the resource is removed.
      If (MyBase.ViewMode <> ResourceViewMode.All) Then
        RemoveWrappersFromResource(resource)
      End If
    End Sub

    Protected Overrides Sub InternalResourcePropertyChanged(resource As Model.Configuration.ResourceUsageInfo, e As Model.PropertyChangedEventArgs)
      Dim resourceWrappers As List(Of ResourceWrapper)
      ' After a ModelType change, the rows are rebuilt so they again follow SupportsInputType.
      If e.PropertyName = "ModelType" Then
        ' This rebuild runs in every view mode, unlike the removal in InternalResourceRemoved.
        RemoveWrappersFromResource(resource)

        resourceWrappers = CreateWrappersFromResource(DirectCast(resource, Model.Configuration.Bacnet.BacnetSmartVueModuleResource), False)
        For Each _resourceWrapper As ResourceWrapper In resourceWrappers
          MyBase.AddResourceWrapperInView(_resourceWrapper)
        Next
      End If

      ' Collects every bound row with the same resource type and index. That covers all input-type
      ' rows of this module, which are then refreshed together.
      resourceWrappers = New List(Of ResourceWrapper)()
      For Each row As System.Windows.Forms.DataGridViewRow In Me.Rows
        Dim resourceWrapper As ResourceWrapper = TryCast(row.Tag, ResourceWrapper)
        If resourceWrapper IsNot Nothing AndAlso resourceWrapper.IsBound AndAlso resourceWrapper.ResourceType Is resource.[GetType]() AndAlso resourceWrapper.Index = resource.Index Then
          resourceWrappers.Add(resourceWrapper)
        End If
      Next
      MyBase.RefreshResourceWrapperRows(resourceWrappers, False)
    End Sub

    Private Function CreateWrappersFromResource(resource As Model.Configuration.Bacnet.BacnetSmartVueModuleResource, createAll As Boolean) As List(Of ResourceWrapper)
      Dim resourceWrappers As New List(Of ResourceWrapper)()
      For Each inputType As Integer In System.Enum.GetValues(GetType(Model.Configuration.Common.SmartVueInputType))
        If (createAll OrElse resource.SupportsInputType(CType(inputType, Model.Configuration.Common.SmartVueInputType))) Then
          ' Each wrapper gets the current loop's input type before it is collected.
          Dim resourceWrapper As SmartVueModuleResourceWrapper = DirectCast(Me.GetResourceWrapper(resource), SmartVueModuleResourceWrapper)
          resourceWrapper.ModuleObjectType = CType(inputType, Model.Configuration.Common.SmartVueInputType)
          resourceWrappers.Add(resourceWrapper)
        End If
      Next
      Return resourceWrappers
    End Function

    Private Sub RemoveWrappersFromResource(resource As Model.Configuration.ResourceUsageInfo)
      ' Runs one pass per input type, and each pass removes whichever wrapper the lookup returns.
      ' A module therefore loses up to that many rows, and passes do nothing once no wrapper is
      ' found.
      For Each inputType As Integer In System.Enum.GetValues(GetType(Model.Configuration.Common.SmartVueInputType))
        If (Me.GetResourceWrapperFromResource(resource) IsNot Nothing) Then
          MyBase.RemoveResourceWrapperFromView(Me.GetResourceWrapperFromResource(resource), True)
        End If
      Next
    End Sub

    Protected Overrides Function CreateFavorite(wrapper As ResourceWrapper) As Model.Configuration.Favorite
      Dim smartVueWrapper As SmartVueModuleResourceWrapper = DirectCast(wrapper, SmartVueModuleResourceWrapper)
      ' The favorite stores both the module and the input type, so it points at one row rather
      ' than the whole module.
      Return New Model.Configuration.Bacnet.SmartVueFavorite(DirectCast(smartVueWrapper.Resource, Model.Configuration.AdvancedConfigurableResource), smartVueWrapper.ModuleObjectType)
    End Function

  End Class

End Namespace
