' Rebuilds a dynamic property UI whenever a SmartSenseValue's data source type really changes. The
' handler claims only the DataSourceType editor of a SmartSenseValue owner. Customizing that
' editor subscribes once per value to DataSourceType.ValueChanged and records the value in a set.
' A change event starts an asynchronous UI rebuild, and Dispose detaches every recorded
' subscription before the base class disposes.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Win.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Common.ObjectTree

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense

  Public Class IPDynamicUISmartSenseValueCustomizationHandler
    Inherits Network.Win.ObjectTree.DynamicUICustomizationHandler

    ''' <summary>
    ''' Values whose DataSourceType.ValueChanged is currently subscribed. Because editors are
    ''' recreated on each rebuild, this set keeps each value to a single handler and tells Dispose
    ''' what to detach.
    ''' </summary>
    Private m_RegisteredSmartSenseValues As HashSet(Of SmartSenseValue)

#Region "Interface - DynamicUICustomizationHandler"

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
      Get
        Return True
      End Get
    End Property

#End Region

    Public Sub New(ByVal dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)
      m_RegisteredSmartSenseValues = New HashSet(Of SmartSenseValue)
    End Sub

    Public Overrides Sub Dispose()
      ' ToList iterates over a copy because unregistering removes entries from the set during the
      ' loop.
      For Each value In m_RegisteredSmartSenseValues.ToList
        UnregisterValueHandlers(value)
      Next
      MyBase.Dispose()
    End Sub

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor) As Boolean

      If Not TypeOf prop.Owner Is SmartSenseValue Then Return False

      Dim item As SmartSenseValue = DirectCast(prop.Owner, SmartSenseValue)
      ' Only the DataSourceType editor is claimed. The owner's other properties keep their default
      ' editors and never register a handler.
      Return prop Is item.DataSourceType

    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor)

      Dim item As SmartSenseValue = TryCast(prop.Owner, SmartSenseValue)
      If item IsNot Nothing Then
        RegisterValueHandlers(item)
      End If

    End Sub

    Private Sub RegisterValueHandlers(ByVal value As SmartSenseValue)
      ' A value that is already registered is skipped, so one change never starts two rebuilds.
      If m_RegisteredSmartSenseValues.Contains(value) Then Exit Sub

      AddHandler value.DataSourceType.ValueChanged, AddressOf OnDataSourceTypeChanged
      m_RegisteredSmartSenseValues.Add(value)
    End Sub

    Private Sub UnregisterValueHandlers(ByVal value As SmartSenseValue)
      If m_RegisteredSmartSenseValues.Contains(value) Then
        RemoveHandler value.DataSourceType.ValueChanged, AddressOf OnDataSourceTypeChanged
        m_RegisteredSmartSenseValues.Remove(value)
      End If
    End Sub

    Private Sub OnDataSourceTypeChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
      If Not (TypeOf e.RootEvent.Property.Owner Is SmartSenseValue) Then Exit Sub

      Dim item = DirectCast(e.RootEvent.Property.Owner, SmartSenseValue)
      ' Events for other properties, and events raised without an actual value change, are
      ' ignored. Only a real DataSourceType change rebuilds the UI.
      If item Is Nothing OrElse e.RootEvent.Property IsNot item.DataSourceType OrElse Not e.RootEvent.ValueChanged Then Exit Sub

      RebuildUI()
    End Sub

    Private Sub RebuildUI()
      DynamicUIControl.BuildUIAsync()
    End Sub

  End Class

End Namespace
