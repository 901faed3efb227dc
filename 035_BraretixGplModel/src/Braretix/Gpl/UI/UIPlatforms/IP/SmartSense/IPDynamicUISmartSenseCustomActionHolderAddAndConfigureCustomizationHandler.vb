' Attaches an add button and a configure link to the property editor of a SmartSense custom action
' holder's reference index. This lets a user create a new custom action or edit the one the index
' points to. CustomizePropertyEditor builds both controls, tags each with the holder, and hands
' them to the base class in an EditorCustomizationInfo. The added and removed overrides then
' subscribe to and unsubscribe from the index property's ValueChanged event. The click overrides
' read the holder back from the control's Tag and open SmartSenseCustomActionConfigurationForm,
' and each index change re-enables or disables the configure link depending on whether the holder
' still resolves to an action.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Public Class IPDynamicUISmartSenseCustomActionHolderAddAndConfigureCustomizationHandler
  Inherits Common.Configuration.CommonDynamicUIEditorAddAndConfigureCustomizationHandler

  ''' <summary>
  ''' Per-editor state kept by the base class; the holder is stored here so the index-change handler
  ''' can re-check which action it currently resolves to.
  ''' </summary>
  Private Class EditorCustomizationInfo
    Inherits Common.Configuration.CommonDynamicUIEditorAddAndConfigureCustomizationHandler.CommonEditorCustomizationInfo

#Region "Properties"
    Public Property CustomActionHolder As SmartSenseCustomActionHolder
#End Region
  End Class

#Region "Constructors"
  Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
    MyBase.New(dynamicUIControl)
  End Sub
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Matches only the ReferenceIndexProperty of a SmartSenseCustomActionHolder; any other property
  ''' of the holder, or any other owner type, is left to other handlers.
  ''' </summary>
  Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
    If (TypeOf prop.Owner Is SmartSenseCustomActionHolder) Then
      Dim holder = CType(prop.Owner, SmartSenseCustomActionHolder)
      If (prop Is holder.ReferenceIndexProperty) Then
        Return True
      End If
    End If

    Return False
  End Function

  Public Overrides Sub CustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor)
    ' The base notification can veto the customization, in which case no controls are created.
    If (Not MyBase.NotifyPropertyEditorCustomizing(prop, editor)) Then
      Return
    End If

    Dim customActionHolder = TryCast(prop.Owner, SmartSenseCustomActionHolder)
    ' Without a CustomActionManager there is nowhere to create or look up actions, so the editor
    ' is left unchanged; the null-conditional also covers an owner that is not a holder.
    If (customActionHolder?.CustomActionManager Is Nothing) Then
      Return
    End If

    Dim addButton As Infragistics.Win.Misc.UltraButton = MyBase.CreateAddButton()
    addButton.Tag = customActionHolder

    Dim configureLink = MyBase.CreateConfigureLink()
    configureLink.Tag = customActionHolder
    ' Enabled only when the current index resolves to an existing action, since there is nothing
    ' to edit otherwise; OnCustomActionIdChanged keeps this in step afterwards.
    configureLink.Enabled = (customActionHolder.GetCustomAction Is Nothing = False)

    Dim customizationInfo = New EditorCustomizationInfo()
    customizationInfo.CustomActionHolder = customActionHolder
    customizationInfo.AddButton = addButton
    customizationInfo.ConfigureLink = configureLink

    MyBase.AddEditorCustomization(editor, customizationInfo)
  End Sub
#End Region

#Region "Overridden Methods"
  Protected Overrides Sub OnEditorCustomizationAdded(editor As PropertyEditor, customizationInfo As Network.Win.ObjectTree.DynamicUIEditorCustomizationInfo)
    MyBase.OnEditorCustomizationAdded(editor, customizationInfo)

    RegisterEditorCustomizationHandlers(editor, customizationInfo)
  End Sub

  Protected Overrides Sub OnEditorCustomizationRemoved(editor As PropertyEditor, customizationInfo As Network.Win.ObjectTree.DynamicUIEditorCustomizationInfo)
    MyBase.OnEditorCustomizationRemoved(editor, customizationInfo)

    UnregisterEditorCustomizationHandlers(editor, customizationInfo)
  End Sub

  Protected Overrides Sub OnAddButtonClick(ByVal button As Infragistics.Win.Misc.UltraButton)
    ' The Tag was set to the holder in CustomizePropertyEditor, and the direct cast relies on
    ' that.
    Dim customActionHolder = CType(button.Tag, SmartSenseCustomActionHolder)
    If (customActionHolder.CustomActionManager Is Nothing) Then
      Return
    End If

    ' The action is created inside the manager before the dialog opens, so a dialog that is not
    ' confirmed has to remove it again below.
    Dim customAction = customActionHolder.CustomActionManager.CreateCustomAction("Custom Action")
    If (customAction Is Nothing) Then
      Return
    End If

    Using configurationForm As New SmartSenseCustomActionConfigurationForm()
      configurationForm.Text = "New Custom Action"
      configurationForm.Application = Me.Application
      configurationForm.CustomAction = customAction

      Dim dlgRes = configurationForm.ShowDialog()
      If (dlgRes = Windows.Forms.DialogResult.OK) Then
        ' Pointing the holder at the new ActionId raises ValueChanged, which enables the configure
        ' link through OnCustomActionIdChanged.
        customActionHolder.ReferenceIndexProperty.Value = configurationForm.CustomAction.ActionId
      Else
        ' Any result other than OK discards the draft so it does not stay in the manager's
        ' collection with nothing referring to it.
        customActionHolder.CustomActionManager.CustomActions.Remove(customAction)
      End If
    End Using
  End Sub

  Protected Overrides Sub OnConfigureLinkClick(ByVal link As LinkLabel)
    Dim customActionHolder = CType(link.Tag, SmartSenseCustomActionHolder)
    If (customActionHolder.CustomActionManager Is Nothing) Then
      Return
    End If

    Dim customAction = customActionHolder.GetCustomAction()
    If (customAction Is Nothing) Then
      Return
    End If

    ' Declared outside the Using block so the result can still be read after the form is disposed.
    Dim dlgRes As Windows.Forms.DialogResult

    Using configurationForm As New SmartSenseCustomActionConfigurationForm()
      configurationForm.Text = "Edit Custom Action"
      configurationForm.Application = Me.Application
      configurationForm.CustomAction = customAction

      dlgRes = configurationForm.ShowDialog()

    End Using

    ' OK commits the form's edits to the action and Cancel rolls them back; any other dialog
    ' result calls neither.
    If (dlgRes = Windows.Forms.DialogResult.OK) Then
      customAction.Save()
      Return
    End If

    If (dlgRes = Windows.Forms.DialogResult.Cancel) Then
      customAction.Cancel()
      Return
    End If

  End Sub
#End Region

#Region "Member Methods"
  Private Sub RegisterEditorCustomizationHandlers(ByVal editor As PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
    AddHandler customizationInfo.CustomActionHolder.ReferenceIndexProperty.ValueChanged, AddressOf OnCustomActionIdChanged
  End Sub

  Private Sub UnregisterEditorCustomizationHandlers(ByVal editor As PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
    RemoveHandler customizationInfo.CustomActionHolder.ReferenceIndexProperty.ValueChanged, AddressOf OnCustomActionIdChanged
  End Sub

  ''' <summary>
  ''' One handler serves every customized editor, so the right editor is found by comparing each
  ''' bound property with the property that raised the root event; only the first match is
  ''' refreshed.
  ''' </summary>
  Private Sub OnCustomActionIdChanged(sender As Object, e As PropertyValueChangedEventArgs)
    For Each editor As PropertyEditor In MyBase.EditorCustomizationInfos.Keys
      If (editor.BoundProperty Is e.RootEvent.Property) Then
        Dim customizationInfo = CType(MyBase.EditorCustomizationInfos(editor), EditorCustomizationInfo)
        customizationInfo.ConfigureLink.Enabled = (customizationInfo.CustomActionHolder.GetCustomAction Is Nothing = False)
        Return
      End If
    Next
  End Sub
#End Region
End Class
End Namespace
