' Lists SmartVue module resources with one grid row per input type that a module supports, so one
' module can fill several rows that share its resource. GetAllResourceWrappers,
' InternalResourceAdded and InternalResourcePropertyChanged all build rows through
' CreateWrappersFromResource. That method calls GetResourceWrapper once per supported
' SmartVueInputType and stamps each result with that type. Cell values and favorites then read the
' type back from the SmartVueModuleResourceWrapper. A Configure context-menu item opens the
' module's configuration when exactly one row is selected. A full refresh updates the common
' network variable of the SmartVueInput rows while the device is online.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.ResourceViewers.ShortStack

  Public Class SmartVueViewer
    Inherits ResourceViewGrid

    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides ReadOnly Property ViewerName() As String
      Get
        Return "ComSensors"
      End Get
    End Property

    Protected Overrides Sub Initialize()
      Me.SupportedResourceTypes.Add(GetType(ShortStackSmartVueModuleResource))

      Me.ResourceGridColumns.Add(New SmartVueNumberGridColumn("Number", Me, "Number"))
      Me.ResourceGridColumns.Add(New NameGridColumn("SensorName", Me, "Sensor Name"))
      ' The input name is read and written through the row's wrapper rather than a resource
      ' property.
      Me.ResourceGridColumns.Add(New CustomTextGridColumn("InputName", Me, "Input Name", New GridColumnGetValueCallback(AddressOf OnGetSmartVueInputName), New GridColumnSetValueCallback(AddressOf OnSetSmartVueInputName)))

      Dim presentValueColumn As CustomTextGridColumn = New CustomTextGridColumn("PresentValue", Me, "Present Value", New GridColumnGetValueCallback(AddressOf OnGetPresentValue), Nothing)
      presentValueColumn.AutoDisplayWhenAdded = False
      presentValueColumn.RefreshOnPropertyChange = False
      Me.ResourceGridColumns.Add(presentValueColumn)

      Me.ResourceGridColumns.Add(New CustomTextGridColumn("Format", Me, "Format", New GridColumnGetValueCallback(AddressOf OnGetFormat), Nothing))

      ' The key "Configure" must match the Select Case in OnContextMenuToolClicked and the lookup
      ' in UpdateContextMenuToolsVisibility.
      Dim configure As ButtonTool = New ButtonTool("Configure")
      configure.SharedProps.Caption = "Configure..."
      Me.AddContextMenuItem(configure)

    End Sub

    ''' <summary>
    ''' These callbacks cast the wrapper to SmartVueModuleResourceWrapper, which
    ''' CreateResourceWrapper produces for this grid.
    ''' </summary>
    Private Function OnGetPresentValue(ByVal resourceWrapper As ResourceWrapper) As Object
      Return CType(resourceWrapper, SmartVueModuleResourceWrapper).GetPresentValue(Me.Application)
    End Function

    Private Function OnGetFormat(ByVal resourceWrapper As ResourceWrapper) As Object
      Return CType(resourceWrapper, SmartVueModuleResourceWrapper).GetSmartVueFormat()
    End Function

    Private Function OnGetSmartVueInputName(ByVal resourceWrapper As ResourceWrapper) As Object
      Return CType(resourceWrapper, SmartVueModuleResourceWrapper).GetSmartVueInputName()
    End Function

    Private Sub OnSetSmartVueInputName(ByVal resourceWrapper As ResourceWrapper, ByVal value As Object)
      CType(resourceWrapper, SmartVueModuleResourceWrapper).SetSmartVueInputName(CStr(value))
    End Sub

    Protected Overrides Sub OnContextMenuToolClicked(ByVal tool As ToolBase)
      Select Case tool.Key
        Case "Configure"
          ' Uses the first selected wrapper. The item is visible only with exactly one selected
          ' row, so this is that row. The base handler still runs for every tool.
          Me.ConfigureBlock(Me.SelectedResourceWrappers(0))
      End Select

      MyBase.OnContextMenuToolClicked(tool)
    End Sub

    Protected Sub ConfigureBlock(ByVal wrapper As ResourceWrapper)
      CType(Me.Application.UIPlatform, UIPlatforms.ShortStack.ShortStackUIPlatform).ShowResourceConfiguration(wrapper.Resource)
    End Sub

    Protected Overrides Sub UpdateContextMenuToolsVisibility()
      Me.GetContextMenuItem("Configure").SharedProps.Visible = (Me.SelectedRows.Count = 1)
      MyBase.UpdateContextMenuToolsVisibility()
    End Sub

    Protected Overrides Function GetAllResourceWrappers() As List(Of ResourceWrapper)
      ' Takes the per-input-type path only when the SmartVue module is the sole supported type;
      ' otherwise it falls back to the base listing. The second GetResources argument is True only
      ' in ViewMode All. Example: a module supporting two input types contributes two wrappers.
      If Me.SupportedResourceTypes.Count = 1 AndAlso Me.SupportedResourceTypes(0) Is GetType(ShortStackSmartVueModuleResource) Then
        Dim result = New List(Of ResourceWrapper)
        For Each modu As ShortStackSmartVueModuleResource In Me.ResourceManager.GetResources(GetType(ShortStackSmartVueModuleResource), Me.ViewMode = ResourceViewMode.All)
          result.AddRange(Me.CreateWrappersFromResource(modu, False))
        Next
        Return result
      End If

      Return MyBase.GetAllResourceWrappers()
    End Function

    ''' <summary>
    ''' Makes every wrapper built by the base grid a SmartVueModuleResourceWrapper, which the CType
    ''' casts in this class rely on.
    ''' </summary>
    Protected Overloads Overrides Function CreateResourceWrapper(ByVal resource As ResourceUsageInfo) As ResourceWrapper
      Return New SmartVueModuleResourceWrapper(resource)
    End Function

    ''' <summary>
    ''' One resource maps to several wrappers here, each with its own ModuleObjectType. This
    ''' property tells the base grid not to cache wrappers automatically.
    ''' </summary>
    Public Overrides ReadOnly Property AutoCacheResourceWrappers() As Boolean
      Get
        Return False
      End Get
    End Property


    Protected Overrides Sub InternalResourceAdded(ByVal resource As ResourceUsageInfo)
      ' Adds rows only when no wrapper for the resource is found yet, so a repeated add
      ' notification creates no duplicate rows.
      If CType(GetResourceWrapperFromResource(resource), SmartVueModuleResourceWrapper) Is Nothing Then
        Dim wrappers = Me.CreateWrappersFromResource(CType(resource, ShortStackSmartVueModuleResource), False)
        For Each wrapper As ResourceWrapper In wrappers
          Me.AddResourceWrapperInView(wrapper)
        Next wrapper
      End If
    End Sub

    Protected Overrides Sub InternalResourceRemoved(ByVal resource As ResourceUsageInfo)
      ' Removal drops rows only in UsedOnly view; in the other view modes the module's rows stay.
      If Me.ViewMode <> ResourceViewMode.UsedOnly Then Return
      Me.RemoveWrappersFromResource(resource)
    End Sub

    Protected Overrides Sub InternalResourcePropertyChanged(ByVal resource As ResourceUsageInfo, ByVal e As Model.PropertyChangedEventArgs)
      ' A ModelType change may alter which input types the module supports, so its rows are
      ' removed and rebuilt from scratch.
      If e.PropertyName = "ModelType" Then
        Me.RemoveWrappersFromResource(resource)
        Dim wrappers = Me.CreateWrappersFromResource(CType(resource, ShortStackSmartVueModuleResource), False)
        For Each wrapper As ResourceWrapper In wrappers
          Me.AddResourceWrapperInView(wrapper)
        Next
      End If

      'Refresh all rows that are related to this module resource
      Dim smartVuewrappers = New List(Of ResourceWrapper)
      ' Collects every bound row of the same resource type and index. This covers all input-type
      ' rows of this module, including ones just rebuilt.
      For Each row As DataGridViewRow In Me.Rows
        Dim resourceWrapper = TryCast(row.Tag, ResourceWrapper)
        If resourceWrapper IsNot Nothing AndAlso resourceWrapper.IsBound AndAlso (resourceWrapper.ResourceType Is resource.GetType) AndAlso (resourceWrapper.Index = resource.Index) Then
          smartVuewrappers.Add(resourceWrapper)
        End If
      Next
      Me.RefreshResourceWrapperRows(smartVuewrappers, False)
    End Sub

    Private Function CreateWrappersFromResource(ByVal resource As ShortStackSmartVueModuleResource, ByVal createAll As Boolean) As List(Of ResourceWrapper)
      Dim result As List(Of ResourceWrapper) = New List(Of ResourceWrapper)()
      ' Walks every SmartVueInputType value and keeps those the module supports, or all of them
      ' when createAll is True. Every call site here passes False.
      For Each resourceKey As Integer In [Enum].GetValues(GetType(SmartVueInputType))
        If createAll OrElse resource.SupportsInputType(CType(resourceKey, SmartVueInputType)) Then
          ' Each call asks the base grid for a wrapper, and the ModuleObjectType is then set on
          ' whatever comes back.
          Dim wrapper As SmartVueModuleResourceWrapper = CType(Me.GetResourceWrapper(resource), SmartVueModuleResourceWrapper)
          wrapper.ModuleObjectType = CType(resourceKey, SmartVueInputType)
          result.Add(wrapper)
        End If
      Next
      Return result
    End Function

    Private Sub RemoveWrappersFromResource(ByVal resource As ResourceUsageInfo)
      ' Repeats the lookup once per SmartVueInputType value and removes the wrapper found on each
      ' pass. At most as many wrappers as there are input types are removed.
      For Each resourceKey As Integer In [Enum].GetValues(GetType(SmartVueInputType))

        If Me.GetResourceWrapperFromResource(resource) IsNot Nothing Then
          Me.RemoveResourceWrapperFromView(Me.GetResourceWrapperFromResource(resource), True)
        End If
      Next
    End Sub

    Protected Overrides Sub OnBeforeRefresh(ByVal resourceWrappers As System.Collections.Generic.List(Of ResourceWrapper), ByVal refreshAll As Boolean)
      ' Nothing is refreshed when the platform is missing or offline, or on a partial refresh.
      ' Only rows of type SmartVueInput add the module's common network variable. The For Each
      ' casts every wrapper to SmartVueModuleResourceWrapper.
      If Me.Application.DevicePlatform IsNot Nothing AndAlso Me.Application.DevicePlatform.DeviceIsOnline Then
        If refreshAll Then
          Dim dataList = New [Shared].Collections.PowerList(Of Network.Data.Lon.INetworkVariable)
          dataList.AllowMultipleInstances = False 'Refresh them only one time.
          'Create list of all network data objects that need to be refreshed.  
          For Each resourceWrapper As SmartVueModuleResourceWrapper In resourceWrappers
            If resourceWrapper.ModuleObjectType = SmartVueInputType.SmartVueInput Then
              dataList.Add(CType(resourceWrapper.Resource, ShortStackSmartVueModuleResource).GetCommonNetworkVariable)
            End If
          Next
          'Refresh memory values now.
          For Each dataObject As Network.Data.Lon.INetworkVariable In dataList
            dataObject.Refresh()
          Next

        End If
      End If

    End Sub

    ''' <summary>
    ''' The favorite stores both the module resource and the row's input type, so it identifies one
    ''' row rather than the whole module.
    ''' </summary>
    Protected Overrides Function CreateFavorite(ByVal wrapper As ResourceWrapper) As Braretix.Gpl.Model.Configuration.Favorite
      Dim edgeWrapper As SmartVueModuleResourceWrapper : edgeWrapper = CType(wrapper, SmartVueModuleResourceWrapper)
      Return New SmartVueFavorite(CType(edgeWrapper.Resource, AdvancedConfigurableResource), edgeWrapper.ModuleObjectType)
    End Function
  End Class

End Namespace
