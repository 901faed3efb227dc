' Provides a resource grid that lists VAV differential-pressure resources and the position and
' command halves of each VAV actuator. It also supplies a number column and a wrapper for SmartVue
' module inputs. Actuator resources never get a row of their own: GetAllResourceWrappers,
' InternalResourceAdded and InternalResourceRemoved each expand an actuator into its
' ActuatorPosition and ActuatorCommand children. Before a full refresh, OnBeforeRefresh gathers
' the network variables behind every listed row and refreshes them, so the Present Value and Mode
' getters read current device data. The SmartVue wrapper pairs one module resource with a
' ModuleObjectType, and that pair gives each input its row number, name, format and live value.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections

Namespace UIPlatforms.ResourceViewers.ShortStack
Public Class VavViewer
  Inherits ResourceViewGrid

#Region "Overrides"
  Public Overrides ReadOnly Property ViewerName() As String
    Get
      Return "VAV"
    End Get
  End Property

  ''' <summary>
  ''' Only the differential-pressure and actuator types are registered here. The actuator's position
  ''' and command child types are accepted through SupportsResourceType, so they appear only as
  ''' children expanded from an actuator.
  ''' </summary>
  Protected Overrides Sub Initialize()
    Me.SupportedResourceTypes.Add(GetType(ShortStackVavDiffPressureResource))
    Me.SupportedResourceTypes.Add(GetType(ShortStackVavActuatorResource))

    Me.ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
    Me.ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name") With {.ReadOnly = True})
    Me.ResourceGridColumns.Add(New CustomTextGridColumn("Default", Me, "Default Value", AddressOf OnGetVavObjectDefaultValue, Nothing))
    Dim textColumnPresentValue As New CustomTextGridColumn("PresentValue", Me, "Present Value", AddressOf OnGetPresentValue, Nothing)
    ' The Present Value and Mode columns read from the device. They are not shown automatically
    ' and do not refresh on property changes; their data is refreshed through OnBeforeRefresh on a
    ' full refresh.
    textColumnPresentValue.AutoDisplayWhenAdded = False
    textColumnPresentValue.RefreshOnPropertyChange = False
    Me.ResourceGridColumns.Add(textColumnPresentValue)
    Dim modeGridColumn As New CustomTextGridColumn("Mode", Me, "Mode", AddressOf OnGetMode, Nothing)
    modeGridColumn.AutoDisplayWhenAdded = False
    modeGridColumn.RefreshOnPropertyChange = False
    Me.ResourceGridColumns.Add(modeGridColumn)
    Me.ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))

    Me.ResourcePropertyNamesNetworkUpdate.Add("MemoryValue")
  End Sub

  Protected Overrides Function CanChangeViewMode() As Boolean
    Return True
  End Function

  Protected Overrides Function SupportsResourceType(resourceType As Type) As Boolean
    Select Case True
      ' The child types are not in SupportedResourceTypes, so GetAllResourceWrappers never queries
      ' them directly, yet the grid still has to accept them as row types.
      Case resourceType Is GetType(ShortStackVavActuatorCommandResource), resourceType Is GetType(ShortStackVavActuatorPositionResource)
        Return True
      Case Else
        Return Me.SupportedResourceTypes.Contains(resourceType)
    End Select
  End Function

  Protected Overrides Sub OnBeforeRefresh(resourceWrappers As List(Of ResourceWrapper), refreshAll As Boolean)
    ' Partial refreshes read whatever the network variables already hold; only a full refresh
    ' pulls new data from the network.
    If refreshAll Then
      Dim los As PowerList(Of Lon.INetworkVariable) = New PowerList(Of Lon.INetworkVariable)
      ' AllowMultipleInstances is turned off before any Add, so the list's duplicate rule applies
      ' to every variable gathered below.
      los.AllowMultipleInstances = False
      For Each resource As ResourceWrapper In resourceWrappers
        Select Case True
          Case TypeOf (resource.Resource) Is ShortStackVavActuatorCommandResource
            los.Add(CType(resource.Resource, ShortStackVavActuatorCommandResource).GetNetworkVariable)
          Case TypeOf (resource.Resource) Is ShortStackVavActuatorPositionResource
            los.Add(CType(resource.Resource, ShortStackVavActuatorPositionResource).GetNetworkVariable)
          Case TypeOf (resource.Resource) Is ShortStackVavDiffPressureResource
            ' A differential-pressure resource may be backed by several variables, so it uses
            ' AddRange, while each actuator child has a single variable.
            los.AddRange(CType(resource.Resource, ShortStackVavDiffPressureResource).GetNetworkVariables)
        End Select
      Next

      ' Elements are enumerated as ILonDataObject, so each INetworkVariable is converted on
      ' iteration to reach Refresh.
      For Each net As Lon.ILonDataObject In los
        net.Refresh()
      Next
    End If
  End Sub

  Protected Overrides Function GetAllResourceWrappers() As List(Of ResourceWrapper)
    Dim resourceWrappers As New List(Of ResourceWrapper)

    For Each type As Type In Me.SupportedResourceTypes
      ' The Boolean argument is True only in the All view mode.
      For Each resource As Configuration.ResourceUsageInfo In Me.ResourceManager.GetResources(type, ViewMode = ResourceViewMode.All)
        ' An actuator contributes two rows, position first and then command, and the actuator
        ' itself gets no row.
        If TypeOf (resource) Is ShortStackVavActuatorResource Then
          resourceWrappers.Add(Me.GetResourceWrapper(CType(resource, ShortStackVavActuatorResource).ActuatorPosition))
          resourceWrappers.Add(Me.GetResourceWrapper(CType(resource, ShortStackVavActuatorResource).ActuatorCommand))
        Else
          resourceWrappers.Add(Me.GetResourceWrapper(resource))
        End If
      Next
    Next

    Return resourceWrappers
  End Function

  Private Function OnGetPresentValue(ByVal resourceWrapper As ResourceWrapper) As Object
    ' When the device is offline, the message is shown as the cell text and the device is never
    ' queried.
    If Not Me.Application.DevicePlatform.DeviceIsOnline Then Return "Device is offline"

    Dim pv As Object = Nothing
    Try
      ' Any exception becomes the cell text, including a cast failure for a resource that does not
      ' implement IPresentValueHolder.
      pv = CType(resourceWrapper.Resource, Configuration.Common.IPresentValueHolder).GetFormattedValue
    Catch ex As Exception
      Return ex.Message
    End Try

    Return pv
  End Function

  Private Function OnGetMode(ByVal resourceWrapper As ResourceWrapper) As Object
    If Not Me.Application.DevicePlatform.DeviceIsOnline Then Return "Device is offline"

    Dim mode As String = String.Empty

    ' Resources that are not modifiable network values show an empty Mode cell.
    If TypeOf (resourceWrapper.Resource) Is INetworkVariableModifiableValue Then
      Try
        mode = If(CType(resourceWrapper.Resource, INetworkVariableModifiableValue).IsManual(False), "Manual", "Auto")
      Catch ex As Exception
        Return ex.Message
      End Try
    End If

    Return mode
  End Function

  Private Function OnGetVavObjectDefaultValue(resourceWrapper As ResourceWrapper) As Object
    Dim valveDefault As String = String.Empty

    ' Only command rows have a default value; every other row shows an empty string.
    Dim vavCmd As ShortStackVavActuatorCommandResource = TryCast(resourceWrapper.Resource, ShortStackVavActuatorCommandResource)
    If vavCmd IsNot Nothing Then
      ' With a ResourceFormat, the default is formatted against the current project; without one,
      ' the raw DefaultValue.Value is assigned to the String.
      valveDefault = If(vavCmd.ResourceFormat IsNot Nothing, vavCmd.ResourceFormat.GetFormattedText(vavCmd.DefaultValue.Value, Me.Application.ProjectManager.Project), vavCmd.DefaultValue.Value)
    End If

    Return valveDefault
  End Function

  Protected Overrides Sub InternalResourceAdded(resource As Configuration.ResourceUsageInfo)
    Dim vavActuator As ShortStackVavActuatorResource = TryCast(resource, ShortStackVavActuatorResource)
    If vavActuator IsNot Nothing Then
      ' In the All view mode an added actuator is ignored entirely, and the base method is not
      ' called for it or its children.
      If Me.ViewMode = ResourceViewMode.All Then Exit Sub
      ' Each child is marked Active only while the base method adds it, and is reset to inactive
      ' right afterwards.
      vavActuator.ActuatorPosition.Active = True
      MyBase.InternalResourceAdded(vavActuator.ActuatorPosition)
      vavActuator.ActuatorPosition.Active = False
      vavActuator.ActuatorCommand.Active = True
      MyBase.InternalResourceAdded(vavActuator.ActuatorCommand)
      vavActuator.ActuatorCommand.Active = False
    Else
      MyBase.InternalResourceAdded(resource)
    End If
  End Sub

  Protected Overrides Sub InternalResourceRemoved(resource As Configuration.ResourceUsageInfo)
    ' The base removal runs first for every resource, including the actuator itself; its children
    ' are removed afterwards unless the view shows all resources.
    MyBase.InternalResourceRemoved(resource)

    Dim vavActuator As ShortStackVavActuatorResource = TryCast(resource, ShortStackVavActuatorResource)
    If vavActuator IsNot Nothing Then
      If Me.ViewMode = ResourceViewMode.All Then Exit Sub
      MyBase.InternalResourceRemoved(vavActuator.ActuatorPosition)
      MyBase.InternalResourceRemoved(vavActuator.ActuatorCommand)
    End If
  End Sub

  Protected Overrides Function IsCustomButtonVisible(ByVal button As CustomButtonInfo) As Boolean
    ' Every custom button is hidden while debugging is active, whatever the button.
    Return Not Me.Application.DebugActive
  End Function
#End Region

  Private Sub AutoValueVavActuatorResource(wrapper As ResourceWrapper)
    ' Resource types without INetworkVariableModifiableValue are left untouched.
    If TypeOf wrapper.Resource Is INetworkVariableModifiableValue Then
      CType(wrapper.Resource, INetworkVariableModifiableValue).Write(0, False)
    End If
  End Sub

  Private Sub OverridesVavActuatorResource(wrapper As ResourceWrapper)
    Braretix.Gpl.UI.UIPlatforms.ShortStack.SetValueHelper.OverrideValue(Me.Application, wrapper.Resource)
  End Sub

  ''' <summary>
  ''' Only the first selected wrapper is examined.
  ''' </summary>
  Friend Sub ConfigureVavResource(ByVal action As ContextMenuToolActionInfo, ByVal wrapper() As ResourceWrapper)
    If TypeOf (wrapper(0).Resource) Is ShortStackVavActuatorPositionResource OrElse TypeOf (wrapper(0).Resource) Is ShortStackVavActuatorCommandResource Then
      ' A position or command row opens the configuration of the first actuator that
      ' ResourceManager returns, not of the row's own resource.
      Dim actuator = CType(ResourceManager.GetResources(GetType(ShortStackVavActuatorResource), True)(0), ShortStackVavActuatorResource)
      Dim platform = CType(Me.Application.UIPlatform, Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackUIPlatform)
      platform.ShowResourceConfiguration(New Configuration.AdvancedConfigurableResource() {CType(actuator, Configuration.AdvancedConfigurableResource)})
    Else
      Dim platform = CType(Me.Application.UIPlatform, Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackUIPlatform)
      platform.ShowResourceConfiguration(New Configuration.AdvancedConfigurableResource() {CType(wrapper(0).Resource, Configuration.AdvancedConfigurableResource)})
    End If
  End Sub
End Class

''' <summary>
''' Formats the number cell of a SmartVue input as the resource display name followed by a
''' three-digit number, Index * valueCount + input type value. For example, with four enum values,
''' Index 2 and an input whose enum value is 1, the number is 2*4+1 = 9, shown as "Name 009".
''' </summary>
Public Class SmartVueNumberGridColumn : Inherits ResourceNumberGridColumn

  Public Sub New(name As String, grid As ResourceViewGrid)
    Me.New(name, grid, name)
  End Sub

  Public Sub New(name As String, grid As ResourceViewGrid, text As String)
    MyBase.New(name, grid, text)
  End Sub

  Protected Overrides Function InternalGetFormattedNumberValue(resourceWrapper As ResourceWrapper) As String
    ' The column only works with SmartVueModuleResourceWrapper rows; any other wrapper type makes
    ' this cast throw.
    Dim vueWrapper As SmartVueModuleResourceWrapper = CType(resourceWrapper, SmartVueModuleResourceWrapper)

    Dim valueCount = [Enum].GetValues(GetType(Configuration.Common.SmartVueInputType)).Length
    Dim name = Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(vueWrapper.ResourceType)

    Return String.Format("{0} {1:000}", name, vueWrapper.Index * valueCount + CInt(vueWrapper.ModuleObjectType))
  End Function

End Class

''' <summary>
''' Wraps a SmartVue module resource, with ModuleObjectType choosing which of its inputs the wrapper
''' stands for. Every getter and setter below branches on that type.
''' </summary>
Public Class SmartVueModuleResourceWrapper : Inherits ResourceWrapper

  Private m_ModuleObjectType As Configuration.Common.SmartVueInputType

  Public Sub New(ByVal resource As Configuration.ResourceUsageInfo)
    MyBase.New(resource)
  End Sub

  Public Function GetSmartVueInputName() As String

    Dim vueModuleResource As ShortStackSmartVueModuleResource = CType(MyBase.Resource, ShortStackSmartVueModuleResource)
    Dim vueInputName As String = String.Empty

    ' An input type not listed here yields an empty name.
    Select Case Me.ModuleObjectType
      Case Configuration.Common.SmartVueInputType.SpaceTemp
        vueInputName = vueModuleResource.SpaceTempInputName.Value

      Case Configuration.Common.SmartVueInputType.Humidity
        vueInputName = vueModuleResource.HumidityInputName.Value

      Case Configuration.Common.SmartVueInputType.CO2
        vueInputName = vueModuleResource.CO2InputName.Value

      Case Configuration.Common.SmartVueInputType.Motion
        vueInputName = vueModuleResource.MotionInputName.Value
    End Select

    Return vueInputName
  End Function

  Public Sub SetSmartVueInputName(ByVal value As String)
    ' Null or empty text is ignored, so an input name cannot be cleared through this method.
    If String.IsNullOrEmpty(value) Then Return

    Dim vueModuleResource As ShortStackSmartVueModuleResource = CType(MyBase.Resource, ShortStackSmartVueModuleResource)

    Select Case Me.ModuleObjectType
      Case Configuration.Common.SmartVueInputType.SpaceTemp
        ' Each matched case writes the value and saves it at once.
        vueModuleResource.SpaceTempInputName.Value = value
        vueModuleResource.SpaceTempInputName.Save()

      Case Configuration.Common.SmartVueInputType.Humidity
        vueModuleResource.HumidityInputName.Value = value
        vueModuleResource.HumidityInputName.Save()

      Case Configuration.Common.SmartVueInputType.CO2
        vueModuleResource.CO2InputName.Value = value
        vueModuleResource.CO2InputName.Save()
      Case Configuration.Common.SmartVueInputType.Motion
        vueModuleResource.MotionInputName.Value = value
        vueModuleResource.MotionInputName.Save()
    End Select
  End Sub

  Public Function GetSmartVueFormat() As Shapes.Blocks.PortFormat
    Dim resourceFormat As Shapes.Blocks.PortFormat

    Dim smartVueModuleBlock As Shapes.Blocks.ShortStack.ShortStackSmartVueModule = Nothing
    ' Port formats come from a block only when the resource's first user is a SmartVue module
    ' block; otherwise each input falls back to a default format.
    If MyBase.Resource.ResourceUsers.Count > 0 AndAlso TypeOf (MyBase.Resource.ResourceUsers(0).User) Is Shapes.Blocks.ShortStack.ShortStackSmartVueModule Then
      smartVueModuleBlock = CType(MyBase.Resource.ResourceUsers(0).User, Shapes.Blocks.ShortStack.ShortStackSmartVueModule)
    End If

    Select Case Me.ModuleObjectType
      Case Configuration.Common.SmartVueInputType.SpaceTemp
        If Not smartVueModuleBlock Is Nothing Then
          resourceFormat = smartVueModuleBlock.OutputPorts("SpaceTemp").Format
        Else
          ' The temperature fallback follows the project's measurement system: Fahrenheit for US,
          ' Celsius for every other system.
          If MyBase.Resource.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
            resourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.DegreesFahrenheit)
          Else
            resourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.DegreesCelsius)
          End If
        End If

      Case Configuration.Common.SmartVueInputType.Motion
        If Not smartVueModuleBlock Is Nothing Then
          resourceFormat = smartVueModuleBlock.OutputPorts("Motion").Format
        Else
          resourceFormat = New Shapes.Blocks.BooleanFormat()
        End If

      Case Configuration.Common.SmartVueInputType.CO2
        If Not smartVueModuleBlock Is Nothing Then
          resourceFormat = smartVueModuleBlock.OutputPorts("CO2").Format
        Else
          resourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.PartsPerMillion)
        End If

      Case Configuration.Common.SmartVueInputType.Humidity
        If Not smartVueModuleBlock Is Nothing Then
          resourceFormat = smartVueModuleBlock.OutputPorts("Humidity").Format
        Else
          resourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.PercentageRelativeHumidity)
        End If
      Case Else
        ' Any other input type has no format. GetPresentValue then fails on Nothing, and its catch
        ' returns the exception message.
        resourceFormat = Nothing
    End Select

    Return resourceFormat
  End Function

  Public Function GetPresentValue(application As GplApplication) As Object
    ' Returns the same offline text as the VAV viewer's getters.
    If Not application.DevicePlatform.DeviceIsOnline Then Return "Device is offline"

    Dim presentValue As Object

    Try
      Dim smartVueModuleResource As ShortStackSmartVueModuleResource = CType(MyBase.Resource, ShortStackSmartVueModuleResource)
      Dim smartVueMultipleInputs As Network.Data.Lon.INetworkVariable = smartVueModuleResource.GetCommonNetworkVariable()
      ' Each input is located by node position inside one shared network variable. The module
      ' index wraps at the platform maximum, capped at 4, and is then scaled by the number of
      ' input types plus the input's own value. For example, with a cap of 4, Index 5 wraps to 1;
      ' with four input types and an input value of 2, the node is 1*4+2 = 6. A maximum of 0 makes
      ' Mod throw, and the catch returns that message.
      Dim maxNumberOfResource As Integer = Math.Min(smartVueModuleResource.DevicePlatform.GetMaximumNumberOfResource(smartVueModuleResource.GetType), 4)
      Dim smartVueIndex As Integer = smartVueModuleResource.Index Mod maxNumberOfResource
      smartVueIndex *= [Enum].GetValues(GetType(Configuration.Common.SmartVueInputType)).Length
      smartVueIndex += CInt(Me.ModuleObjectType)

      Dim nrc As Single
      If Me.ModuleObjectType = Configuration.Common.SmartVueInputType.Motion Then
        ' For Motion, an enum node whose NumericValue is 0 becomes -1 and any other value becomes
        ' 0 before formatting.
        nrc = If(CType(smartVueMultipleInputs.RootFieldNode.Nodes(smartVueIndex), Network.Data.Lon.Drf.EnumTreeNode).NumericValue = 0, -1, 0)
      Else
        nrc = smartVueMultipleInputs.RootFieldNode.Nodes(smartVueIndex).Value
      End If

      presentValue = GetSmartVueFormat.GetFormattedText(nrc, application.ProjectManager.Project)
    Catch ex As Exception
      ' Any failure, from a cast, a missing node or formatting, is returned as the exception
      ' message instead of a value.
      presentValue = ex.Message
    End Try

    Return presentValue
  End Function

  Public Property ModuleObjectType As Configuration.Common.SmartVueInputType
    Get
      Return m_ModuleObjectType
    End Get
    Set(value As Configuration.Common.SmartVueInputType)
      m_ModuleObjectType = value
    End Set
  End Property

End Class

End Namespace
