' Attaches an add button and a configure link to the property editor of a SmartSense group
' definition holder's reference index. This lets a user create a group definition of the holder's
' type or edit the one the index points to. CustomizePropertyEditor tags both controls with the
' holder and registers them with the base class. The added and removed overrides subscribe to and
' unsubscribe from the index property's ValueChanged event. The click overrides open
' SmartSenseGroupDefinitionConfigurationForm, titled from the holder's Name, and each index change
' re-enables or disables the configure link depending on whether the holder still resolves to a
' definition.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Public Class IPDynamicUISmartSenseGroupDefinitionHolderAddAndConfigureCustomizationHandler
  Inherits Common.Configuration.CommonDynamicUIEditorAddAndConfigureCustomizationHandler

  ''' <summary>
  ''' Per-editor state kept by the base class; the holder is needed later to re-check whether its
  ''' index still resolves to a group definition.
  ''' </summary>
  Private Class EditorCustomizationInfo
    Inherits Common.Configuration.CommonDynamicUIEditorAddAndConfigureCustomizationHandler.CommonEditorCustomizationInfo

#Region "Properties"
    Public Property GroupDefinitionHolder As SmartSenseGroupDefinitionHolder
#End Region
  End Class

#Region "Constructors"
  Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
    MyBase.New(dynamicUIControl)
  End Sub
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Matches only the ReferenceIndexProperty of a SmartSenseGroupDefinitionHolder.
  ''' </summary>
  Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
    If (TypeOf prop.Owner Is SmartSenseGroupDefinitionHolder) Then
      Dim holder = CType(prop.Owner, SmartSenseGroupDefinitionHolder)
      If (prop Is holder.ReferenceIndexProperty) Then
        Return True
      End If
    End If

    Return False
  End Function

  Public Overrides Sub CustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor)
    If (Not MyBase.NotifyPropertyEditorCustomizing(prop, editor)) Then
      Return
    End If

    Dim groupDefinitionHolder = TryCast(prop.Owner, SmartSenseGroupDefinitionHolder)
    ' Without a GroupDefinitionManager nothing can be created or looked up, so the editor is left
    ' unchanged; the null-conditional also covers an owner that is not a holder.
    If (groupDefinitionHolder?.GroupDefinitionManager Is Nothing) Then
      Return
    End If

    Dim addButton As Infragistics.Win.Misc.UltraButton = MyBase.CreateAddButton()
    addButton.Tag = groupDefinitionHolder

    Dim configureLink = MyBase.CreateConfigureLink()
    configureLink.Tag = groupDefinitionHolder
    ' Enabled only when the current index resolves to an existing definition;
    ' OnGroupDefinitionIndexChanged updates it afterwards.
    configureLink.Enabled = (groupDefinitionHolder.GetGroupDefinition Is Nothing = False)

    Dim customizationInfo = New EditorCustomizationInfo()
    customizationInfo.GroupDefinitionHolder = groupDefinitionHolder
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
    ' Unsubscribes the index-change handler so the holder of a removed editor no longer drives
    ' link updates through this handler.
    UnregisterEditorCustomizationHandlers(editor, customizationInfo)
  End Sub

  Protected Overrides Sub OnAddButtonClick(ByVal button As Infragistics.Win.Misc.UltraButton)
    Dim groupDefinitionHolder = CType(button.Tag, SmartSenseGroupDefinitionHolder)
    If (groupDefinitionHolder.GroupDefinitionManager Is Nothing) Then
      Return
    End If

    ' The definition is created in the manager with the holder's GroupDefinitionType before the
    ' dialog opens, so a dialog that is not confirmed must remove it again.
    Dim groupDefinition = groupDefinitionHolder.GroupDefinitionManager.CreateGroupDefinition(groupDefinitionHolder.GroupDefinitionType)
    If (groupDefinition Is Nothing) Then
      Return
    End If

    Using configurationForm As New SmartSenseGroupDefinitionConfigurationForm()
      ' The title uses the holder's Name value, so a holder named Zones gives "New Zones".
      configurationForm.Text = "New " & groupDefinitionHolder.Name.Value
      configurationForm.Application = Me.Application
      configurationForm.GroupDefinition = groupDefinition

      Dim dlgRes = configurationForm.ShowDialog()
      If (dlgRes = Windows.Forms.DialogResult.OK) Then
        ' The index is read from the form's Container, which DirectCast requires to be a
        ' SmartSenseGroupDefinition; setting it raises ValueChanged and enables the configure
        ' link.
        groupDefinitionHolder.ReferenceIndexProperty.Value = DirectCast(configurationForm.Container, SmartSenseGroupDefinition).Index
      Else
        ' Any result other than OK discards the draft so it does not remain in the manager's
        ' collection.
        groupDefinitionHolder.GroupDefinitionManager.GroupDefinitions.Remove(groupDefinition)
      End If
    End Using
  End Sub

  Protected Overrides Sub OnConfigureLinkClick(ByVal link As LinkLabel)
    ' TryCast and the null-conditional end the click quietly when the Tag is not a holder or the
    ' holder has no manager.
    Dim groupDefinitionHolder = TryCast(link.Tag, SmartSenseGroupDefinitionHolder)
    If (groupDefinitionHolder?.GroupDefinitionManager Is Nothing) Then
      Return
    End If

    Dim groupDefinition = groupDefinitionHolder.GetGroupDefinition()
    If (groupDefinition Is Nothing) Then
      Return
    End If

    ' Declared outside the Using block so the result survives the form's disposal.
    Dim dlgRes As Windows.Forms.DialogResult

    Using configurationForm As New SmartSenseGroupDefinitionConfigurationForm()
      configurationForm.Text = "Edit " & groupDefinitionHolder.Name.Value
      configurationForm.Application = Me.Application
      configurationForm.GroupDefinition = groupDefinition

      dlgRes = configurationForm.ShowDialog()

    End Using

    ' OK commits the edits to the definition and Cancel rolls them back; other dialog results call
    ' neither.
    If (dlgRes = Windows.Forms.DialogResult.OK) Then
      groupDefinition.Save()
      Return
    End If

    If (dlgRes = Windows.Forms.DialogResult.Cancel) Then
      groupDefinition.Cancel()
      Return
    End If

  End Sub
#End Region

#Region "Member Methods"
  Private Sub RegisterEditorCustomizationHandlers(ByVal editor As PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
    AddHandler customizationInfo.GroupDefinitionHolder.ReferenceIndexProperty.ValueChanged, AddressOf OnGroupDefinitionIndexChanged
  End Sub

  Private Sub UnregisterEditorCustomizationHandlers(ByVal editor As PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
    RemoveHandler customizationInfo.GroupDefinitionHolder.ReferenceIndexProperty.ValueChanged, AddressOf OnGroupDefinitionIndexChanged
  End Sub

  ''' <summary>
  ''' One handler serves every customized editor, so the editor is found by matching its bound
  ''' property against the property that raised the root event; only the first match is refreshed.
  ''' </summary>
  Private Sub OnGroupDefinitionIndexChanged(sender As Object, e As PropertyValueChangedEventArgs)
    For Each editor As PropertyEditor In MyBase.EditorCustomizationInfos.Keys
      If (editor.BoundProperty Is e.RootEvent.Property) Then
        Dim customizationInfo = CType(MyBase.EditorCustomizationInfos(editor), EditorCustomizationInfo)
        customizationInfo.ConfigureLink.Enabled = (customizationInfo.GroupDefinitionHolder.GetGroupDefinition Is Nothing = False)
        Return
      End If
    Next
  End Sub
#End Region
End Class
End Namespace
