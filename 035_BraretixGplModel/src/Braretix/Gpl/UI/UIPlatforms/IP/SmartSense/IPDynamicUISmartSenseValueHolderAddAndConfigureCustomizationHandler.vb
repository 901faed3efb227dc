' Adds an Add button and a Configure link beside a SmartSenseValueHolder's ReferenceIndexProperty
' editor, letting the user create or edit the referenced SmartSenseValue in a
' SmartSenseValueConfigurationForm. CustomizePropertyEditor builds both controls, tags each with
' the holder, and passes them with the holder to the base class. The base class's added and
' removed callbacks then subscribe to and unsubscribe from the holder's index changes; those
' events keep the link enabled only while the holder resolves to a value. Add creates a value and,
' on OK, points the holder's index at it; otherwise it removes the value again. Configure edits
' the current value, then saves or cancels it according to the dialog result.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Infragistics.Win.Misc

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense

  Public Class IPDynamicUISmartSenseValueHolderAddAndConfigureCustomizationHandler
    Inherits CommonDynamicUIEditorAddAndConfigureCustomizationHandler

    ''' <summary>
    ''' Extends the base info with the holder, so the index-change handler can call GetValue again
    ''' for the editor it finds.
    ''' </summary>
    Private Class EditorCustomizationInfo
      Inherits CommonDynamicUIEditorAddAndConfigureCustomizationHandler.CommonEditorCustomizationInfo

      Public Property ValueHolder As SmartSenseValueHolder

    End Class

    Public Sub New(ByVal dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)
    End Sub

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor) As Boolean
      Return TypeOf prop.Owner Is SmartSenseValueHolder AndAlso prop Is DirectCast(prop.Owner, SmartSenseValueHolder).ReferenceIndexProperty
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor)
      If NotifyPropertyEditorCustomizing(prop, editor) Then
        Dim valueHolder As SmartSenseValueHolder = TryCast(prop.Owner, SmartSenseValueHolder)
        ' A holder without a ValueManager gets no controls, and its editor is left uncustomized.
        If valueHolder?.ValueManager IsNot Nothing Then
          Dim addButton = CreateAddButton()
          addButton.Tag = valueHolder

          Dim configureLink = CreateConfigureLink()
          configureLink.Tag = valueHolder
          ' Sets the initial state only. OnValueIndexChanged keeps the link in step afterwards.
          configureLink.Enabled = valueHolder.GetValue() IsNot Nothing

          Dim customizationInfo As New EditorCustomizationInfo With
          {
            .ValueHolder = valueHolder,
            .AddButton = addButton,
            .ConfigureLink = configureLink
          }

          AddEditorCustomization(editor, customizationInfo)
        End If
      End If
    End Sub

    Protected Overrides Sub OnEditorCustomizationAdded(ByVal editor As Network.Win.PropertyEditor, ByVal customizationInfo As Network.Win.ObjectTree.DynamicUIEditorCustomizationInfo)
      MyBase.OnEditorCustomizationAdded(editor, customizationInfo)
      ' Subscription is tied to the base class's add and remove callbacks, so each subscription is
      ' matched by exactly one removal when the customization goes away.
      RegisterEditorCustomizationHandlers(editor, DirectCast(customizationInfo, EditorCustomizationInfo))
    End Sub

    Protected Overrides Sub OnEditorCustomizationRemoved(ByVal editor As Network.Win.PropertyEditor, ByVal customizationInfo As Network.Win.ObjectTree.DynamicUIEditorCustomizationInfo)
      MyBase.OnEditorCustomizationRemoved(editor, customizationInfo)
      UnregisterEditorCustomizationHandlers(editor, DirectCast(customizationInfo, EditorCustomizationInfo))
    End Sub

    Private Sub RegisterEditorCustomizationHandlers(ByVal editor As Network.Win.PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
      AddHandler customizationInfo.ValueHolder.ReferenceIndexProperty.ValueChanged, AddressOf OnValueIndexChanged
    End Sub

    Private Sub UnregisterEditorCustomizationHandlers(ByVal editor As Network.Win.PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
      RemoveHandler customizationInfo.ValueHolder.ReferenceIndexProperty.ValueChanged, AddressOf OnValueIndexChanged
    End Sub

    Private Sub OnValueIndexChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
      ' Finds the editor bound to the property that changed. Each holder has its own
      ' ReferenceIndexProperty, so the loop stops at the first match.
      For Each editor In EditorCustomizationInfos.Keys
        If editor.BoundProperty Is e.RootEvent.Property Then
          Dim info = DirectCast(EditorCustomizationInfos(editor), EditorCustomizationInfo)
          info.ConfigureLink.Enabled = info.ValueHolder.GetValue() IsNot Nothing
          Exit Sub
        End If
      Next
    End Sub

    Protected Overrides Sub OnAddButtonClick(ByVal button As UltraButton)
      Dim valueHolder As SmartSenseValueHolder = DirectCast(button.Tag, SmartSenseValueHolder)
      ' Clicks on a holder without a ValueManager do nothing, since the cancel path below removes
      ' the new value through that manager.
      If valueHolder.ValueManager Is Nothing Then Exit Sub

      Dim value = valueHolder.CreateValue()
      If value Is Nothing Then Exit Sub

      Using frm As New SmartSenseValueConfigurationForm()
        frm.Text = $"New {valueHolder.Name.Value} Value"
        frm.Application = Application
        ' The category is locked in the form whenever the holder prescribes one, meaning any
        ' category other than Unspecified.
        frm.FreezeCategory = valueHolder.ValueCategory.Value <> SmartSenseCategory.Unspecified
        frm.Value = value
        Dim dr = frm.ShowDialog()

        ' On OK the holder is pointed at the new value through its index. Any other result removes
        ' the created value from the manager's Values, so a cancelled add leaves nothing behind.
        If dr = Windows.Forms.DialogResult.OK Then
          valueHolder.ReferenceIndexProperty.Value = frm.Value.Index
        Else
          valueHolder.ValueManager.Values.Remove(value)
        End If
      End Using

    End Sub

    Protected Overrides Sub OnConfigureLinkClick(ByVal link As LinkLabel)
      Dim valueHolder As SmartSenseValueHolder = DirectCast(link.Tag, SmartSenseValueHolder)
      If valueHolder.ValueManager Is Nothing Then Exit Sub

      Dim value = valueHolder.GetValue()
      If value Is Nothing Then Exit Sub

      Dim dr As DialogResult
      Using frm As New SmartSenseValueConfigurationForm()
        frm.Text = $"Edit {valueHolder.Name.Value} Value"
        frm.Application = Application
        frm.FreezeCategory = valueHolder.ValueCategory.Value <> SmartSenseCategory.Unspecified
        frm.Value = value
        ' The result is captured inside the Using block, so the form is disposed before Save or
        ' Cancel runs on the value.
        dr = frm.ShowDialog()
      End Using

      ' Dialog results other than OK and Cancel leave the value neither saved nor cancelled.
      Select Case dr
        Case DialogResult.OK
          value.Save()
        Case DialogResult.Cancel
          value.Cancel()
      End Select

    End Sub

  End Class

End Namespace
