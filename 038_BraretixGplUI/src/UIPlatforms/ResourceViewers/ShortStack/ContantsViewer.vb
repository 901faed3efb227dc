' Shows numeric, boolean and enum constant resources in a grid with number, name, description,
' type, initial-value and present-value columns. Initialize registers the resource types and
' columns, and the grid then calls back into OnGetObjectType, OnGetDefaultValue and
' OnGetPresentValue to fill the custom text cells. On a full refresh, OnBeforeRefresh first
' refreshes the configuration property behind each constant in the list. Present values are read
' from the device only while it is online.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Network.Data.Lon
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared

Namespace UIPlatforms.ResourceViewers.ShortStack

  Public Class ContantsViewer
    Inherits ResourceViewGrid

    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides ReadOnly Property ViewerName() As String
      Get
        Return "Constants"
      End Get
    End Property

    Protected Overrides Sub Initialize()

      Me.SupportedResourceTypes.Add(GetType(ShortStackNumericConstantResource))
      Me.SupportedResourceTypes.Add(GetType(ShortStackBooleanConstantResource))
      Me.SupportedResourceTypes.Add(GetType(ShortStackEnumConstantResource))

      Me.ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
      Me.ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
      Me.ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
      Me.ResourceGridColumns.Add(New CustomTextGridColumn("Type", Me, "Type", New GridColumnGetValueCallback(AddressOf OnGetObjectType), Nothing))
      ' Adds MemoryValue to the base grid's list of property names tied to network updates.
      Me.ResourcePropertyNamesNetworkUpdate.Add("MemoryValue")
      Dim initialValueColumn As CustomTextGridColumn = New CustomTextGridColumn("InitialValue", Me, "Initial Value", New GridColumnGetValueCallback(AddressOf OnGetDefaultValue), Nothing)
      Me.ResourceGridColumns.Add(initialValueColumn)
      Dim presentValueColumn As CustomTextGridColumn = New CustomTextGridColumn("PresentValue", Me, "Present Value", New GridColumnGetValueCallback(AddressOf OnGetPresentValue), Nothing)
      ' The present-value column starts hidden and is not redrawn on property changes. Filling
      ' each cell calls ReadValue on the resource.
      presentValueColumn.AutoDisplayWhenAdded = False
      presentValueColumn.RefreshOnPropertyChange = False
      Me.ResourceGridColumns.Add(presentValueColumn)

    End Sub

    Protected Overrides Sub OnBeforeRefresh(ByVal resourceWrappers As List(Of ResourceWrapper), ByVal refreshAll As Boolean)

      ' Partial refreshes skip this step entirely. The cast requires each wrapped resource to be a
      ' ShortStackObjectConstantResource; otherwise an InvalidCastException is thrown.
      If refreshAll Then
        Dim dataList As PowerList(Of IConfigurationProperty) : dataList = New PowerList(Of IConfigurationProperty)
        dataList.AllowMultipleInstances = False 'Refresh them only one time.

        For Each resourceWrapper As ResourceWrapper In resourceWrappers
          dataList.Add(CType(resourceWrapper.Resource, ShortStackObjectConstantResource).GetConfigurationProperty)
        Next

        'Refresh memory values now.
        For Each dataObject As IConfigurationProperty In dataList
          dataObject.Refresh()
        Next
      End If
    End Sub

    ''' <summary>
    ''' Builds the Initial Value cell from the constant's Value, which must be an ObjectProperty.
    ''' With no ResourceFormat the raw value is returned. Otherwise the value is converted to Single
    ''' and formatted against the current project. Any exception, such as a failed cast or
    ''' conversion, becomes the cell text, so one bad row shows its error message instead of
    ''' breaking the grid.
    ''' </summary>
    Private Function OnGetDefaultValue(ByVal resourceWrapper As ResourceWrapper) As Object
      Dim value As Object
      Try
        Dim Constants As ShortStackObjectConstantResource : Constants = CType(resourceWrapper.Resource, ShortStackObjectConstantResource)
        If Constants.ResourceFormat Is Nothing Then
          value = (CType(Constants.Value, ObjectProperty)).Value
        Else
          value = Constants.ResourceFormat.GetFormattedText(CSng((CType(Constants.Value, ObjectProperty)).Value), Me.Application.ProjectManager.Project)
        End If
      Catch ex As Exception
        value = ex.Message
      End Try
      Return value
    End Function
    ''' <summary>
    ''' Returns a fixed offline text when the device is not connected. Exceptions from ReadValue or
    ''' from the Single conversion are not caught here, so they propagate to the caller.
    ''' </summary>
    Private Function OnGetPresentValue(ByVal resourceWrapper As ResourceWrapper) As Object
      If Not Me.Application.DevicePlatform.DeviceIsOnline Then Return "Device is offline"

      Dim Constants As ShortStackObjectConstantResource : Constants = CType(resourceWrapper.Resource, ShortStackObjectConstantResource)
      If Constants.ResourceFormat Is Nothing Then
        Return Constants.ReadValue(False)
      Else
        Return Constants.ResourceFormat.GetFormattedText(CSng(Constants.ReadValue(False)), Me.Application.ProjectManager.Project)
      End If
    End Function

    ''' <summary>
    ''' The Type column shows the display name of the wrapper's resource type, not anything stored
    ''' on the resource itself.
    ''' </summary>
    Private Function OnGetObjectType(ByVal resourceWrapper As ResourceWrapper) As Object
      Return Model.Configuration.ResourceManager.GetResourceDisplayName(resourceWrapper.ResourceType)
    End Function

  End Class

End Namespace
