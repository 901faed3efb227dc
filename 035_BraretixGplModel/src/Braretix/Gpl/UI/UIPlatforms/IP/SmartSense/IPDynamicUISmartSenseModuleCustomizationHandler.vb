' Flags SmartSense module resources whose MAC address is already used by another BLE room device,
' and defines a grid editor for listing such resources. The handler claims a resource's MacAddress
' editor unless the dynamic UI is a BacnetIPMultiplePropertyContainerConfiguration. It records the
' resource in a set when customization proceeds. On each EvaluateChildErrors event of the control,
' it sets or clears the custom error on the MAC editor of each recorded resource. The grid editor
' shows number, name, model and a Subnet ID column bound to the MAC address value.
Imports Braretix.Gpl.Model
Imports System.Windows.Forms
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Win.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Common.ObjectTree
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Resources

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense

  Partial Public Class IPDynamicUISmartSenseModuleCustomizationHandler
    Inherits Network.Win.ObjectTree.DynamicUICustomizationHandler

#Region "Interface - DynamicUICustomizationHandler"

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
      Get
        Return True
      End Get
    End Property

#End Region

    Public Sub New(ByVal dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)
      m_RegisteredResources = New HashSet(Of SmartSenseModuleResource)
      ' This subscription lasts for the handler's lifetime and is removed in Dispose, so the
      ' control stops calling into the handler once it is disposed.
      AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
    End Sub

    Public Overrides Sub Dispose()
      ' The guard makes the cleanup run only on the first Dispose. MyBase.Dispose still runs on
      ' every call.
      If Not IsDisposed Then

        RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        For Each resource As SmartSenseModuleResource In m_RegisteredResources.ToList
          UnregisterResource(resource)
        Next

      End If

      MyBase.Dispose()
    End Sub

    Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
      For Each m_RegisteredResource In m_RegisteredResources
        ' A resource whose MAC editor is not currently present in the control is skipped and
        ' receives no error.
        Dim editor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, m_RegisteredResource.MacAddress)
        If editor Is Nothing Then Continue For

        ' Any earlier error is cleared first. A resource whose address conflict has since been
        ' resolved therefore loses its message on the next evaluation.
        editor.CustomError = String.Empty

        If m_RegisteredResource.IsMacAddressAlreadyInUse() Then
          editor.CustomError = $"The {m_RegisteredResource.MacAddress.DisplayName} is already used by another BLE Room Device."
        End If
      Next
    End Sub

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor) As Boolean

      If Not TypeOf prop.Owner Is SmartSenseModuleResource Then Return False

      Dim resource = DirectCast(prop.Owner, SmartSenseModuleResource)
      ' Inside the BACnet IP multiple-property container configuration, the MAC editor is not
      ' claimed. Resources shown there are never registered and never get a duplicate-address
      ' error.
      If prop Is resource.MacAddress AndAlso
         Not TypeOf DynamicUIControl Is BacnetIPMultiplePropertyContainerConfiguration Then Return True

      Return False

    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor)

      If NotifyPropertyEditorCustomizing(prop, editor) Then
        Dim resource = TryCast(prop.Owner, SmartSenseModuleResource)
        If resource IsNot Nothing Then
          RegisterResource(resource)
        End If
      End If

    End Sub

    Private Sub RegisterResource(ByVal resource As SmartSenseModuleResource)
      If m_RegisteredResources.Contains(resource) Then Exit Sub

      m_RegisteredResources.Add(resource)
    End Sub

    Private Sub UnregisterResource(ByVal resource As SmartSenseModuleResource)
      If m_RegisteredResources.Contains(resource) Then
        m_RegisteredResources.Remove(resource)
      End If
    End Sub

  End Class


  Public Class GridViewSmartSenseModuleResourceEditor
    Inherits GridViewLimitedResourceEditor
    Public Sub New(ByVal application As GplApplication, ByVal resourceType As Type)
      MyBase.New(application, resourceType)
      ' The last argument names what each column reads from a resource. The Number column calls
      ' GetModuleResourceNameToDisplay, and the other columns read property values.
      ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetModuleResourceNameToDisplay()"))
      ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
      ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Model", "Model", "ModelType/Value"))
      ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SubnetId", "Subnet ID", "MacAddress/Value"))
    End Sub
    ''' <summary>
    ''' Left empty so the base class adds no number column of its own. The Number column added in
    ''' the constructor takes its place.
    ''' </summary>
    Protected Overrides Sub AddNumberColumn()
    End Sub
  End Class

End Namespace
