' Lists VAV differential-pressure and actuator resources in a grid, showing each actuator as two
' rows: its position and command sub-resources. The add, remove, property-change and listing
' overrides therefore translate an actuator into those two children. SupportsResourceType accepts
' the child types even though only the parents are registered. The number column shows the display
' name plus the BACnet instance id. The present value is read per row and replaced by an offline
' message or the exception text when it cannot be read.
Namespace UIPlatforms.ResourceViewers.Bacnet

  Public Class VavNumberGridColumn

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
    ''' The resource must be a BacnetObjectResource. A display name of "X" with instance id 3 gives
    ''' "X 3".
    ''' </summary>
    Protected Overrides Function InternalGetFormattedNumberValue(resourceWrapper As ResourceWrapper) As String
      Dim resourceDisplayName As String = Model.Configuration.ResourceManager.GetResourceDisplayName(resourceWrapper.Resource.[GetType]())
      Dim resourceNumber As String = CStr(DirectCast(resourceWrapper.Resource, Model.Configuration.Bacnet.BacnetObjectResource).GetObjectIdentifier().InstanceId)

      Return String.Format("{0} {1}", resourceDisplayName, resourceNumber)
    End Function

    ''' <summary>
    ''' Returns the same text as the formatted value, so the column's value is this string rather
    ''' than the numeric instance id.
    ''' </summary>
    Public Overrides Function [GetValue](resourceWrapper As ResourceWrapper) As Object
      Dim resourceDisplayName As String = Model.Configuration.ResourceManager.GetResourceDisplayName(resourceWrapper.Resource.[GetType]())
      Dim resourceNumber As String = CStr(DirectCast(resourceWrapper.Resource, Model.Configuration.Bacnet.BacnetObjectResource).GetObjectIdentifier().InstanceId)

      Return String.Format("{0} {1}", resourceDisplayName, resourceNumber)
    End Function


  End Class

  Public Class VavViewer

    Inherits ResourceViewGrid

#Region "Constructor"

    Public Sub New()
      MyBase.New()
    End Sub

#End Region

    Public Overrides ReadOnly Property ViewerName() As String
      Get
        Return "VAV"
      End Get
    End Property

    Protected Overrides Sub Initialize()
      MyBase.SupportedResourceTypes.Add(GetType(Model.Configuration.Bacnet.BacnetVavDiffPressureResource))
      MyBase.SupportedResourceTypes.Add(GetType(Model.Configuration.Bacnet.BacnetVavActuatorResource))

      MyBase.ResourcePropertyNamesNetworkUpdate.Add("Value")

      MyBase.ResourceGridColumns.Add(New VavNumberGridColumn("Number", Me, "Number"))
      ' Displays the name from OnGetVavObjectName. When editing starts, OnCellBeginEdit puts the
      ' resource's own Name into the cell.
      MyBase.ResourceGridColumns.Add(New CustomTextGridColumn("Name", Me, "Name", AddressOf OnGetVavObjectName, Nothing))
      MyBase.ResourceGridColumns.Add(New CustomTextGridColumn("DefaultValue", Me, "Default Value", AddressOf OnGetVavActuatorDefaultValue, Nothing))

      Dim presentValueColumn As New CustomTextGridColumn("PresentValue", Me, "Present Value", AddressOf OnGetVavObjectPresentValue, Nothing)
      presentValueColumn.AutoDisplayWhenAdded = False
      presentValueColumn.RefreshOnPropertyChange = False
      MyBase.ResourceGridColumns.Add(presentValueColumn)
      MyBase.ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))

    End Sub

    Private Function OnGetVavObjectName(resourceWrapper As ResourceWrapper) As Object
      ' The first matching type wins: command and position children show their ObjectName value,
      ' and any other resource shows the wrapper's Name.
      Select Case True
        Case TypeOf resourceWrapper.Resource Is Model.Configuration.Bacnet.BacnetVavActuatorCommandResource
          Dim commandResource As Model.Configuration.Bacnet.BacnetVavActuatorCommandResource = DirectCast(resourceWrapper.Resource, Model.Configuration.Bacnet.BacnetVavActuatorCommandResource)
          Return commandResource.ObjectName.Value
        Case TypeOf resourceWrapper.Resource Is Model.Configuration.Bacnet.BacnetVavActuatorPositionResource
          Dim appInputResource As Model.Configuration.Bacnet.BacnetVavActuatorPositionResource = DirectCast(resourceWrapper.Resource, Model.Configuration.Bacnet.BacnetVavActuatorPositionResource)
          Return appInputResource.ObjectName.Value
        Case Else
          Return resourceWrapper.Name
      End Select
    End Function

    Protected Overrides Sub InternalResourceAdded(resource As Model.Configuration.ResourceUsageInfo)
      Dim actuatorResource As Model.Configuration.Bacnet.BacnetVavActuatorResource = TryCast(resource, Model.Configuration.Bacnet.BacnetVavActuatorResource)
      If actuatorResource IsNot Nothing Then
        ' In All view mode, an added actuator creates no rows here. Otherwise each child is set
        ' Active only for the duration of the base call, then reset to False.
        If (ViewMode <> ResourceViewMode.All) Then
          actuatorResource.ActuatorPositionResource.Active = True
          MyBase.InternalResourceAdded(actuatorResource.ActuatorPositionResource)
          actuatorResource.ActuatorPositionResource.Active = False

          actuatorResource.ActuatorCommandResource.Active = True
          MyBase.InternalResourceAdded(actuatorResource.ActuatorCommandResource)
          actuatorResource.ActuatorCommandResource.Active = False
        End If
      Else
        ' Non-actuator resources take the base path unchanged.
        MyBase.InternalResourceAdded(resource)
      End If
    End Sub

    Protected Overrides Sub InternalResourceRemoved(resource As Model.Configuration.ResourceUsageInfo)
      ' The resource itself is passed to the base first, and then, outside All view mode, each of
      ' its two children.
      MyBase.InternalResourceRemoved(resource)
      Dim actuatorResource As Model.Configuration.Bacnet.BacnetVavActuatorResource = TryCast(resource, Model.Configuration.Bacnet.BacnetVavActuatorResource)
      If actuatorResource IsNot Nothing Then
        If (ViewMode <> ResourceViewMode.All) Then
          MyBase.InternalResourceRemoved(actuatorResource.ActuatorPositionResource)
          MyBase.InternalResourceRemoved(actuatorResource.ActuatorCommandResource)
        End If
      End If
    End Sub

    Protected Overrides Sub InternalResourcePropertyChanged(resource As Model.Configuration.ResourceUsageInfo, e As Model.PropertyChangedEventArgs)
      Dim actuatorResource As Model.Configuration.Bacnet.BacnetVavActuatorResource = TryCast(resource, Model.Configuration.Bacnet.BacnetVavActuatorResource)
      If actuatorResource IsNot Nothing Then
        ' Only these two property names are forwarded for actuators; other actuator property
        ' changes do not reach the base. Each child refreshes its properties before the base
        ' handles the change.
        Select Case e.PropertyName
          Case "ActuatorPosition"
            actuatorResource.ActuatorPositionResource.RefreshProperties()
            MyBase.InternalResourcePropertyChanged(actuatorResource.ActuatorPositionResource, e)
          Case "ActuatorSetpoint"
            actuatorResource.ActuatorCommandResource.RefreshProperties()
            MyBase.InternalResourcePropertyChanged(actuatorResource.ActuatorCommandResource, e)
        End Select
      Else
        MyBase.InternalResourcePropertyChanged(resource, e)
      End If
    End Sub

    Protected Overrides Function IsCustomButtonVisible(button As CustomButtonInfo) As Boolean
      ' Applies to every custom button: all of them are hidden while debugging is active.
      Return Not Application.DebugActive
    End Function

    ''' <summary>
    ''' Because this override does not call MyBase, no base pre-refresh work runs for this viewer.
    ''' </summary>
    Protected Overrides Sub OnBeforeRefresh(resourceWrappers As Generic.List(Of ResourceWrapper), refreshAll As Boolean)
      'no code
    End Sub

    Protected Overrides Sub OnCellBeginEdit(e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
      Dim resourceWrapper As ResourceWrapper

      ' Swaps the displayed object name for the resource's own Name so that editing starts from
      ' that value.
      If e.ColumnIndex = Me.Columns("Name").Index Then
        resourceWrapper = TryCast(Me.Rows(e.RowIndex).Tag, ResourceWrapper)
        If resourceWrapper IsNot Nothing Then
          Me.Item(e.ColumnIndex, e.RowIndex).Value = resourceWrapper.Resource.Name
        End If
      End If
    End Sub

#Region "Render Custom Text"

    Private Function OnGetVavActuatorDefaultValue(resourceWrapper As ResourceWrapper) As Object
      Dim text As String = String.Empty
      Dim commandResource As Model.Configuration.Bacnet.BacnetVavActuatorCommandResource = TryCast(resourceWrapper.Resource, Model.Configuration.Bacnet.BacnetVavActuatorCommandResource)
      If commandResource IsNot Nothing Then
        ' With a ResourceFormat, the default value is converted to Single and formatted for the
        ' project; otherwise the raw value is shown. Non-command rows return an empty string.
        text = CStr(If(commandResource.ResourceFormat IsNot Nothing, commandResource.ResourceFormat.GetFormattedText(CSng(commandResource.DefaultValue.Value), Application.ProjectManager.Project), CObj(commandResource.DefaultValue.Value)))
      End If
      Return text
    End Function

    Private Function OnGetVavObjectPresentValue(resourceWrapper As ResourceWrapper) As Object
      Dim text As Object
      ' Any exception raised while reading the value is caught, including a failed cast to
      ' IPresentValueHolder. Its message is returned as the cell text instead.
      If (Not Application.DevicePlatform.DeviceIsOnline) Then
        text = "Device is offline"
      Else
        Dim presentValue As Object = Nothing
        Try
          presentValue = CType(resourceWrapper.Resource, Model.Configuration.Common.IPresentValueHolder).GetFormattedValue()
        Catch ex As Exception
          text = ex.Message
          Return text
        End Try
        text = presentValue
      End If
      Return text
    End Function

#End Region

    ''' <summary>
    ''' Only the first wrapper is used.
    ''' </summary>
    Friend Sub ConfigureBlock(action As ContextMenuToolActionInfo, wrapper As ResourceWrapper())
      If TypeOf wrapper(0).Resource Is Model.Configuration.Bacnet.BacnetVavActuatorPositionResource OrElse TypeOf wrapper(0).Resource Is Model.Configuration.Bacnet.BacnetVavActuatorCommandResource Then
        ' For position or command rows, this opens the first BacnetVavActuatorResource returned by
        ' ResourceManager rather than the row's own resource.
        CType(Application.UIPlatform, UIPlatforms.Bacnet.BacnetUIPlatform).ShowResourceConfiguration(New Model.Configuration.AdvancedConfigurableResource() {DirectCast(ResourceManager.GetResources(GetType(Model.Configuration.Bacnet.BacnetVavActuatorResource), True)(0), Model.Configuration.AdvancedConfigurableResource)})
      Else
        CType(Application.UIPlatform, UIPlatforms.Bacnet.BacnetUIPlatform).ShowResourceConfiguration(New Model.Configuration.AdvancedConfigurableResource() {DirectCast(wrapper(0).Resource, Model.Configuration.AdvancedConfigurableResource)})
      End If
    End Sub

    Protected Overrides Sub SortResourceGridColumn()
      ' Sorts ascending by the grid column at index 1 instead of using the base ordering.
      Me.Sort(Me.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
    End Sub

    Protected Overrides Function GetAllResourceWrappers() As Generic.List(Of ResourceWrapper)
      Dim resourceWrappers As List(Of ResourceWrapper) = New List(Of ResourceWrapper)()

      For Each resourceType As Type In Me.SupportedResourceTypes
        For Each resource As Model.Configuration.ResourceUsageInfo In ResourceManager.GetResources(resourceType, Me.ViewMode = ResourceViewMode.All)
          ' An actuator contributes two wrappers, position then command; every other resource
          ' contributes one.
          If TypeOf resource Is Model.Configuration.Bacnet.BacnetVavActuatorResource Then
            resourceWrappers.Add(Me.GetResourceWrapper(DirectCast(resource, Model.Configuration.Bacnet.BacnetVavActuatorResource).ActuatorPositionResource))
            resourceWrappers.Add(Me.GetResourceWrapper(DirectCast(resource, Model.Configuration.Bacnet.BacnetVavActuatorResource).ActuatorCommandResource))
          Else
            resourceWrappers.Add(Me.GetResourceWrapper(resource))
          End If
        Next
      Next


      Return resourceWrappers
    End Function

    Protected Overrides Function SupportsResourceType(resourceType As Type) As Boolean

      Dim supports As Boolean = False

      Select Case True
        ' The child types are accepted although Initialize registers only the parent actuator
        ' type. Every other type must be in the registered list.
        Case resourceType Is GetType(Model.Configuration.Bacnet.BacnetVavActuatorCommandResource), resourceType Is GetType(Model.Configuration.Bacnet.BacnetVavActuatorPositionResource)
          supports = True
        Case Else
          supports = MyBase.SupportedResourceTypes.Contains(resourceType)
      End Select

      Return supports

    End Function

  End Class

End Namespace
