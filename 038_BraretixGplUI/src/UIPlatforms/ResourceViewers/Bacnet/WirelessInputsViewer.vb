' Lists BACnet wireless sensor inputs in a resource grid and lets the user manage the wireless
' sensor modules that own them. Rows are built from the modules' relations rather than by listing
' inputs directly, so each input shown belongs to a module. The sensor-name column and the delete,
' find-references and button-visibility logic all go through each input's module. Present values
' are read live from the device and formatted with the resource's format, or shown as plain
' numbers when it has none.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace UIPlatforms.ResourceViewers.Bacnet

  Public Class WirelessInputsViewer
    Inherits ResourceViewGrid

    Public Overrides ReadOnly Property ViewerName() As String
      Get
        Return "Wireless Inputs"
      End Get
    End Property

    Protected Overrides Sub Initialize()
      ' Only wireless input resources are accepted, and every handler below casts each row's
      ' resource to that type.
      SupportedResourceTypes.Add(GetType(BacnetWirelessInputResource))

      ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
      ' Sensor Name shows and edits the owning module's name rather than the input's own, so
      ' renaming it here renames the module for all of its inputs.
      ResourceGridColumns.Add(New CustomTextGridColumn("ModuleName", Me, "Sensor Name", AddressOf OnGetWirelessModuleName, AddressOf OnSetWirelessModuleName))
      ResourceGridColumns.Add(New NameGridColumn("ObjectName", Me, "Object Name"))
      ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
      ResourceGridColumns.Add(New CustomTextGridColumn("Default", Me, "Default Value", AddressOf OnGetWirelessInputDefaultValue))
      Dim presentValueCol As New CustomTextGridColumn("PresentValue", Me, "Present Value", AddressOf OnGetPresentValue)
      ' This column is not shown automatically and is not refreshed on property changes, because
      ' its value comes from a read on the device rather than from the resource's properties.
      presentValueCol.AutoDisplayWhenAdded = False
      presentValueCol.RefreshOnPropertyChange = False
      ResourceGridColumns.Add(presentValueCol)
      ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))

      ' Network updates of MemoryValue are registered for this viewer.
      ResourcePropertyNamesNetworkUpdate.Add("MemoryValue")

      CustomButtons.Add(New CustomButtonInfo("AddModule", "Add Wireless Sensor", AddressOf OnAddWirelessModuleClicked))
      CustomButtons.Add(New CustomButtonInfo("DeleteModule", "Delete Sensor", AddressOf OnDeleteWirelessModuleClicked))
    End Sub

    Protected Overrides Function CanChangeViewMode() As Boolean
      Return True
    End Function

    Protected Overrides Sub OnBeforeRefresh(ByVal resourceWrappers As List(Of ResourceWrapper), ByVal refreshAll As Boolean)
    End Sub

    ''' <summary>
    ''' Inputs with no module get an empty cell instead of a name.
    ''' </summary>
    Private Function OnGetWirelessModuleName(ByVal resourceWrapper As ResourceWrapper) As Object
      Dim wirelessInput = CType(resourceWrapper.Resource, BacnetWirelessInputResource)
      Dim wirelessModule = wirelessInput.GetModuleResource

      If Not wirelessModule Is Nothing Then
        Return wirelessModule.Name
      Else
        Return String.Empty
      End If
    End Function

    Private Sub OnSetWirelessModuleName(ByVal resourceWrapper As ResourceWrapper, ByVal value As Object)
      Dim wirelessInput = CType(resourceWrapper.Resource, BacnetWirelessInputResource)
      Dim wirelessModule = wirelessInput.GetModuleResource

      ' An edit made on an input with no module is dropped without any change.
      If Not wirelessModule Is Nothing Then
        wirelessModule.Name = CStr(value)
      End If
    End Sub

    ''' <summary>
    ''' An offline device short-circuits to a message so no read is attempted. Otherwise the input's
    ''' PresentValue property is read as a Single over the device's BACnet service, and any failure
    ''' in the read or in formatting is shown in the cell as the exception message rather than being
    ''' raised.
    ''' </summary>
    Private Function OnGetPresentValue(ByVal resourceWrapper As ResourceWrapper) As Object
      If Not Application.DevicePlatform.DeviceIsOnline Then
        Return "Device is offline"
      End If

      Try
        Dim PresentText As String = String.Empty

        Dim objectIdentifier As Network.Data.Bacnet.ObjectIdentifier = CType(resourceWrapper.Resource, BacnetObjectResource).GetObjectIdentifier()
        Dim PresentValue = CSng(Application.DevicePlatform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService).ReadObjectProperty(objectIdentifier, Network.Data.Bacnet.PropertyIdentifier.PresentValue, GetType(Single)))

        If resourceWrapper.Resource.ResourceFormat IsNot Nothing Then
          PresentText = resourceWrapper.Resource.ResourceFormat.GetFormattedText(PresentValue, Application.ProjectManager.Project)
        Else
          PresentText = CStr(PresentValue)
        End If

        Return PresentText

      Catch ex As Exception
        Return ex.Message
      End Try
    End Function

    Private Function OnGetWirelessInputDefaultValue(ByVal resourceWrapper As ResourceWrapper) As Object
      Dim wirelessInput = CType(resourceWrapper.Resource, BacnetWirelessInputResource)

      Dim DefaultText As String = String.Empty

      If wirelessInput.ResourceFormat IsNot Nothing Then
        ' The default value is converted to Single before formatting, which matches the type used
        ' for the live present value.
        DefaultText = wirelessInput.ResourceFormat.GetFormattedText(CSng(wirelessInput.Default.Value), Application.ProjectManager.Project)
      Else
        DefaultText = CStr(wirelessInput.Default.Value)
      End If

      Return DefaultText
    End Function

    ''' <summary>
    ''' While debugging is active all custom buttons are hidden. Otherwise Delete Sensor shows only
    ''' when the selection maps to at least one module, and every other button is visible.
    ''' </summary>
    Protected Overrides Function IsCustomButtonVisible(ByVal button As CustomButtonInfo) As Boolean
      If Application.DebugActive Then
        Return False
      ElseIf button.ButtonKey = "DeleteModule" Then
        Return GetSelectedWirelessModules.Count > 0
      End If

      Return True
    End Function

    Private Sub OnAddWirelessModuleClicked(ByVal sender As Object, ByVal e As EventArgs)
      CType(Application.UIPlatform, UIPlatforms.Bacnet.BacnetUIPlatform).ShowResourceConfiguration(GetType(BacnetWirelessModuleResource))
    End Sub

    Private Sub OnDeleteWirelessModuleClicked(ByVal sender As Object, ByVal e As EventArgs)
      If Not SelectedRows.Count = 0 Then
        If MessageBox.Show("Are you sure you want to delete the selected wireless sensors?", [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
          Dim wirelessModules = GetSelectedWirelessModules()

          ' Deleting a module removes the sensor as a whole, so every input row belonging to it
          ' goes away, not just the selected rows.
          For Each [module] In wirelessModules
            [module].Delete()
          Next
        End If
      End If
    End Sub

    ''' <summary>
    ''' Maps the selected rows to their owning modules without duplicates. For example, three
    ''' selected rows, two on module A and one on module B, give the list [A, B], so each module is
    ''' deleted only once. Rows without a ResourceWrapper tag are skipped.
    ''' </summary>
    Private Function GetSelectedWirelessModules() As List(Of BacnetWirelessModuleResource)
      Dim result As New List(Of BacnetWirelessModuleResource)

      For Each row As DataGridViewRow In SelectedRows
        Dim resWrap = TryCast(row.Tag, ResourceWrapper)

        If Not resWrap Is Nothing Then
          Dim [module] = CType(resWrap.Resource, BacnetWirelessInputResource).GetModuleResource()

          If Not result.Contains([module]) Then
            result.Add([module])
          End If
        End If
      Next

      Return result
    End Function

    Protected Overrides Sub FindAllResourceReferences()
      If Not SelectedRows.Count = 0 Then
        ' Only the first selected input is used, and the search runs on its module rather than on
        ' the input itself.
        Dim blockResource = CType(SelectedResourceWrappers(0).Resource, BacnetWirelessInputResource).GetModuleResource

        If Not blockResource Is Nothing Then
          Application.SearchResultsPane.FindLimitedResourceBlockReferences(blockResource)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Walks every wireless module, listed across all resources when ViewMode is All, and wraps
    ''' each resource that the module's relations point to. For example, two modules with three and
    ''' two relations give five rows.
    ''' </summary>
    Protected Overrides Function GetAllResourceWrappers() As List(Of ResourceWrapper)
      Dim result As New List(Of ResourceWrapper)

      Dim moduleType As Type = GetType(BacnetWirelessModuleResource)

      For Each resource In ResourceManager.GetResources(moduleType, (ViewMode = ResourceViewMode.All))
        Dim moduleResource = CType(resource, BacnetWirelessModuleResource)

        For Each relation In ResourceManager.GetRelationsAsSource(moduleResource)
          result.Add(GetResourceWrapper(relation.ToResource))
        Next
      Next

      Return result
    End Function

  End Class

End Namespace
