' Shows wireless input resources grouped under their wireless module (the sensor), in a grid with
' sensor and input names, description, format, default, present value and mode. Rows come from
' GetAllResourceWrappers, which walks each module and adds a wrapper for every resource the module
' relates to as source. The Sensor Name column, module deletion and reference search each go from
' an input back to its module through GetModuleResource. The Add and Delete custom buttons open
' the module configuration or delete the selected inputs' modules, and both are hidden while
' debugging. Present value and mode are read only while the device is online.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon

Namespace UIPlatforms.ResourceViewers.ShortStack
  Public Class WirelessInputsViewer

    Inherits ResourceViewGrid

    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides ReadOnly Property ViewerName() As String
      Get
        Return "Wireless Inputs"
      End Get
    End Property

    Protected Overrides Sub Initialize()

      Me.SupportedResourceTypes.Add(GetType(ShortStackWirelessInputResource))

      Me.ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
      ' Sensor Name shows and edits the owning module's name, so renaming it in one row renames it
      ' for every input of that module.
      Me.ResourceGridColumns.Add(New CustomTextGridColumn("ModuleName", Me, "Sensor Name", New GridColumnGetValueCallback(AddressOf OnGetWirelessModuleName), New GridColumnSetValueCallback(AddressOf OnSetWirelessModuleName)))
      Me.ResourceGridColumns.Add(New NameGridColumn("InputName", Me, "Input Name"))
      Me.ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
      Me.ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))
      Me.ResourceGridColumns.Add(New CustomTextGridColumn("Default", Me, "Default Value", New GridColumnGetValueCallback(AddressOf OnGetWirelessInputDefaultValue), Nothing))
      ' Present Value and Mode start hidden and skip property-change redraws. Both read from the
      ' device through INetworkVariableModifiableValue.
      Dim presentValueColumn As CustomTextGridColumn = New CustomTextGridColumn("PresentValue", Me, "Present Value", New GridColumnGetValueCallback(AddressOf OnGetPresentValue), Nothing)
      presentValueColumn.AutoDisplayWhenAdded = False
      presentValueColumn.RefreshOnPropertyChange = False
      Me.ResourceGridColumns.Add(presentValueColumn)
      Dim modeColumn As CustomTextGridColumn = New CustomTextGridColumn("Mode", Me, "Mode", New GridColumnGetValueCallback(AddressOf OnGetMode), Nothing)
      modeColumn.AutoDisplayWhenAdded = False
      modeColumn.RefreshOnPropertyChange = False
      Me.ResourceGridColumns.Add(modeColumn)
      Me.ResourcePropertyNamesNetworkUpdate.Add("MemoryValue")

      Me.CustomButtons.Add(New CustomButtonInfo("AddModule", "Add Wireless Sensor", AddressOf OnAddWirelessModuleClicked))
      Me.CustomButtons.Add(New CustomButtonInfo("DeleteModule", "Delete Sensor", AddressOf OnDeleteWirelessModuleClicked))

    End Sub

    ''' <summary>
    ''' Lets the user switch view modes. GetAllResourceWrappers passes whether the mode is All on to
    ''' GetResources.
    ''' </summary>
    Protected Overrides Function CanChangeViewMode() As Boolean
      Return True
    End Function

    Protected Overrides Sub OnBeforeRefresh(ByVal resourceWrappers As List(Of ResourceWrapper), ByVal refreshAll As Boolean)

      ' Only a full refresh gathers and refreshes each row's network variable. The cast requires
      ' every row's resource to be a ShortStackWirelessInputResource.
      If refreshAll Then
        Dim dataList As PowerList(Of INetworkVariable) : dataList = New PowerList(Of INetworkVariable)
        dataList.AllowMultipleInstances = False 'Refresh them only one time.

        For Each resourceWrapper As ResourceWrapper In resourceWrappers
          dataList.Add(CType(resourceWrapper.Resource, ShortStackWirelessInputResource).GetNetworkVariable)
        Next

        'Refresh memory values now.
        For Each dataObject As INetworkVariable In dataList
          dataObject.Refresh()
        Next
      End If

    End Sub

    ''' <summary>
    ''' Returns an empty string when the input has no module, so the cell shows blank instead of
    ''' failing.
    ''' </summary>
    Private Function OnGetWirelessModuleName(ByVal resourceWrapper As ResourceWrapper) As Object

      Dim [module] As ShortStackWirelessModuleResource
      [module] = CType(resourceWrapper.Resource, ShortStackWirelessInputResource).GetModuleResource
      If [module] IsNot Nothing Then
        Return [module].Name
      Else
        Return String.Empty
      End If
    End Function

    ''' <summary>
    ''' Edits are ignored when the input has no module. Otherwise the module's name is set, and
    ''' every input of that module shares it.
    ''' </summary>
    Private Sub OnSetWirelessModuleName(ByVal resourceWrapper As ResourceWrapper, ByVal value As Object)
      Dim [module] As ShortStackWirelessModuleResource : [module] = CType(resourceWrapper.Resource, ShortStackWirelessInputResource).GetModuleResource
      If [module] IsNot Nothing Then [module].Name = CStr(value)
    End Sub

    ''' <summary>
    ''' The resource itself must implement INetworkVariableModifiableValue. With a format, the value
    ''' read is converted to Single and formatted against the project; without one it is shown
    ''' through CStr. Any failure, including a failed cast, becomes the exception message in the
    ''' cell.
    ''' </summary>
    Private Function OnGetPresentValue(ByVal resourceWrapper As ResourceWrapper) As Object
      If Not Me.Application.DevicePlatform.DeviceIsOnline Then Return "Device is offline"

      Try
        Dim value As INetworkVariableModifiableValue = CType(resourceWrapper.Resource, INetworkVariableModifiableValue)
        Dim valueToShow As String = String.Empty

        If resourceWrapper.Resource.ResourceFormat IsNot Nothing Then
          valueToShow = resourceWrapper.Resource.ResourceFormat.GetFormattedText(CType(value.Read(False), Single), Me.Application.ProjectManager.Project)
        Else
          valueToShow = CStr(value.Read(False))
        End If
        Return valueToShow
      Catch ex As Exception
        Return ex.Message
      End Try
    End Function

    Private Function OnGetMode(ByVal resourceWrapper As ResourceWrapper) As Object
      If Not Me.Application.DevicePlatform.DeviceIsOnline Then Return "Device is offline"

      Try
        ' IsManual(False) chooses between Manual and Auto. IIf returns Object, hence the CStr.
        ' Errors show their message.
        Return CStr(IIf(CType(resourceWrapper.Resource, INetworkVariableModifiableValue).IsManual(False), "Manual", "Auto"))
      Catch ex As Exception
        Return ex.Message
      End Try
    End Function

    ''' <summary>
    ''' Reads Default.Value from the resource and needs no online check. With a format, it is
    ''' converted to Single and formatted; otherwise it goes through CStr. Exceptions here are not
    ''' caught.
    ''' </summary>
    Private Function OnGetWirelessInputDefaultValue(ByVal resourceWrapper As ResourceWrapper) As Object
      Dim wirelessValueResource As ShortStackWirelessInputResource : wirelessValueResource = CType(resourceWrapper.Resource, ShortStackWirelessInputResource)
      Dim defaultValue As String : defaultValue = String.Empty
      If wirelessValueResource.ResourceFormat IsNot Nothing Then
        defaultValue = resourceWrapper.Resource.ResourceFormat.GetFormattedText(CSng(wirelessValueResource.Default.Value), Me.Application.ProjectManager.Project)
      Else
        defaultValue = CStr(wirelessValueResource.Default.Value)
      End If
      Return defaultValue
    End Function

    ''' <summary>
    ''' Both buttons are hidden while debugging is active. Delete shows only when
    ''' GetSelectedWirelessModules returns a non-empty list. Add is shown otherwise.
    ''' </summary>
    Protected Overrides Function IsCustomButtonVisible(ByVal button As CustomButtonInfo) As Boolean
      If Me.Application.DebugActive Then Return False

      If button.ButtonKey = "DeleteModule" Then Return GetSelectedWirelessModules.Count > 0
      Return True
    End Function

#Region " Wireless modules handling "
    Private Sub OnAddWirelessModuleClicked(ByVal sender As Object, ByVal e As EventArgs)
      CType(Me.Application.UIPlatform, UIPlatforms.ShortStack.ShortStackUIPlatform).ShowResourceConfiguration(GetType(ShortStackWirelessModuleResource))
    End Sub

    Private Sub OnDeleteWirelessModuleClicked(ByVal sender As Object, ByVal e As EventArgs)
      If Me.SelectedRows.Count = 0 Then Exit Sub

      ' Deletion needs a Yes. Each distinct module is deleted once, so the whole module is
      ' removed, not just the selected input rows.
      If MessageBox.Show("Are you sure you want to delete the selected wireless sensors?", ApplicationInformation.ApplicationName,
                         MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
        Dim wirelessModulesToDelete As List(Of ShortStackWirelessModuleResource) : wirelessModulesToDelete = GetSelectedWirelessModules()

        For Each wirelessModule As ShortStackWirelessModuleResource In wirelessModulesToDelete
          wirelessModule.Delete()
        Next
      End If

    End Sub

    ''' <summary>
    ''' Collects the distinct modules behind the selected rows, skipping rows without a wrapper.
    ''' Example: selecting two inputs of sensor A and one of sensor B yields [A, B].
    ''' </summary>
    Private Function GetSelectedWirelessModules() As List(Of ShortStackWirelessModuleResource)
      Dim selectedwirelessModules As List(Of ShortStackWirelessModuleResource) : selectedwirelessModules = New List(Of ShortStackWirelessModuleResource)
      Dim relayWrapper As ResourceWrapper : relayWrapper = Nothing
      Dim associatedRelay As ShortStackWirelessModuleResource : associatedRelay = Nothing
      For Each row As DataGridViewRow In Me.SelectedRows
        relayWrapper = TryCast(row.Tag, ResourceWrapper)
        If relayWrapper IsNot Nothing Then
          associatedRelay = CType(relayWrapper.Resource, ShortStackWirelessInputResource).GetModuleResource()
          If Not selectedwirelessModules.Contains(associatedRelay) Then selectedwirelessModules.Add(associatedRelay)
        End If
      Next
      Return selectedwirelessModules
    End Function
#End Region

    ''' <summary>
    ''' Searches references to the first selected row's module, not to the input itself. Nothing
    ''' happens without a selection or when the input has no module.
    ''' </summary>
    Protected Overrides Sub FindAllResourceReferences()
      If Me.SelectedRows.Count = 0 Then Exit Sub

      Dim relatedModule As ShortStackWirelessModuleResource : relatedModule = CType(Me.SelectedResourceWrappers(0).Resource, ShortStackWirelessInputResource).GetModuleResource()
      If relatedModule IsNot Nothing Then Me.Application.SearchResultsPane.FindLimitedResourceBlockReferences(relatedModule)
    End Sub

    ''' <summary>
    ''' Builds rows module by module. For each module returned for the current view mode, every
    ''' relation with that module as source yields the wrapper of its target resource. Example: two
    ''' modules with three related inputs each give six rows, grouped by module.
    ''' </summary>
    Protected Overrides Function GetAllResourceWrappers() As List(Of ResourceWrapper)
      Dim wrapperList As List(Of ResourceWrapper) : wrapperList = New List(Of ResourceWrapper)
      For Each [module] As ShortStackWirelessModuleResource In Me.ResourceManager.GetResources(GetType(ShortStackWirelessModuleResource), Me.ViewMode = ResourceViewMode.All)
        For Each rel As ResourceRelationship In Me.ResourceManager.GetRelationsAsSource([module])
          wrapperList.Add(GetResourceWrapper(rel.ToResource))
        Next
      Next
      Return wrapperList
    End Function

  End Class
End Namespace
