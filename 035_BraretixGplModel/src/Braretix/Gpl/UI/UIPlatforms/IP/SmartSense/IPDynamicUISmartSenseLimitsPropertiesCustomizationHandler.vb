' Rebuilds a dynamic property UI whenever a SmartSense limits object's limit mode really changes.
' The handler claims only the LimitMode editor of an ISmartSenseLimits owner. Customizing that
' editor subscribes once per owner to LimitMode.ValueChanged and records the owner in a set. A
' change event starts an asynchronous UI rebuild, and Dispose detaches every recorded subscription
' before the base class disposes.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Common

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense

  Public Class IPDynamicUISmartSenseLimitsPropertiesCustomizationHandler
    Inherits Network.Win.ObjectTree.DynamicUICustomizationHandler

    ''' <summary>
    ''' Owners whose LimitMode.ValueChanged is currently subscribed. Editors are recreated on each
    ''' rebuild, so this set stops a second subscription to the same owner and tells Dispose what to
    ''' detach.
    ''' </summary>
    Private m_RegisteredLimitsComponents As HashSet(Of ISmartSenseLimits)

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
      Get
        Return True
      End Get
    End Property

    Public Sub New(ByVal dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)
      m_RegisteredLimitsComponents = New HashSet(Of ISmartSenseLimits)
    End Sub

    Public Overrides Sub Dispose()
      ' ToList iterates over a copy because unregistering removes entries from the set during the
      ' loop.
      For Each limitsComponent In m_RegisteredLimitsComponents.ToList
        UnregisterLimitsComponentsHandlers(limitsComponent)
      Next
      MyBase.Dispose()
    End Sub

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor) As Boolean
      If Not TypeOf prop.Owner Is ISmartSenseLimits Then Return False

      Dim limitsComponent = DirectCast(prop.Owner, ISmartSenseLimits)

      Return prop Is limitsComponent.LimitMode
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor)
      Dim limitsComponent = TryCast(prop.Owner, ISmartSenseLimits)
      If limitsComponent IsNot Nothing Then
        RegisterLimitsComponentHandlers(limitsComponent)
      End If
    End Sub

    Private Sub RegisterLimitsComponentHandlers(ByVal limitsComponent As ISmartSenseLimits)
      ' An owner that is already registered is skipped, so one owner never gets two handlers and
      ' one change never triggers two rebuilds.
      If m_RegisteredLimitsComponents.Contains(limitsComponent) Then Exit Sub

      AddHandler limitsComponent.LimitMode.ValueChanged, AddressOf OnLimitModeChanged
      m_RegisteredLimitsComponents.Add(limitsComponent)
    End Sub

    Private Sub UnregisterLimitsComponentsHandlers(ByVal limitsComponent As ISmartSenseLimits)
      If m_RegisteredLimitsComponents.Contains(limitsComponent) Then
        RemoveHandler limitsComponent.LimitMode.ValueChanged, AddressOf OnLimitModeChanged
        m_RegisteredLimitsComponents.Remove(limitsComponent)
      End If
    End Sub

    Private Sub OnLimitModeChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
      If Not (TypeOf e.RootEvent.Property.Owner Is ISmartSenseLimits) Then Exit Sub

      Dim limitsComponent = DirectCast(e.RootEvent.Property.Owner, ISmartSenseLimits)
      ' Events for other properties of the owner, and events raised without an actual value
      ' change, are ignored. Only a real LimitMode change rebuilds the UI.
      If e.RootEvent.Property IsNot limitsComponent.LimitMode OrElse Not e.RootEvent.ValueChanged Then Exit Sub

      RebuildUI()
    End Sub

    Private Sub RebuildUI()
      DynamicUIControl.BuildUIAsync()
    End Sub


  End Class

End Namespace
