' Adds two controls beside the property editor of a SmartSense module's Configuration property: a
' plus button that creates a new simple configuration resource, and a "Configure..." link that
' asks the object tree to select the referenced configuration. If the module has no configuration,
' the link targets the configuration resource group instead. CanCustomizePropertyEditor accepts
' only that property. CustomizePropertyEditor builds both controls, records them per editor in a
' dictionary, and subscribes to the property's ValueChanged and the editor's Disposed events. A
' value change recomputes both enabled states. Disposal of the editor, or of this handler, removes
' the subscriptions and drops the record.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.UI
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree

Namespace UIPlatforms.IP.SmartSense.Default
#Region "SmartSense Configuration Link Custom Handler"
  Public Class IPDynamicUISmartSenseConfigurationLinkCustomizationHandler
    Inherits DynamicUICustomizationHandler
    
#Region "Customized editor info definition"
    ''' <summary>
    ''' Holds the module resource and the two controls added to one editor, so the change handler
    ''' can refresh exactly those controls later.
    ''' </summary>
    Private Class EditorCustomizationInfo
      Public Property Resource As SmartSenseModuleResource
      Public Property AddButton As Infragistics.Win.Misc.UltraButton
      Public Property ConfigureLink As System.Windows.Forms.LinkLabel
    End Class
#End Region

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)
    End Sub

    ''' <summary>
    ''' Unsubscribes every still-tracked editor and property before clearing; the IsDisposed guard
    ''' makes a repeated call do nothing.
    ''' </summary>
    Public Overrides Sub Dispose()
      If Not IsDisposed Then
        For Each entry In CustomizedEditorInfos
          UnregisterEditorCustomizationHandlers(entry.Key, entry.Value)
        Next
        CustomizedEditorInfos.Clear()
        MyBase.Dispose()
      End If
    End Sub

    ''' <summary>
    ''' Reached through the tree manager cast to DisplayableResourceManager, so the cast throws if
    ''' the tree manager is of another type; serves both the limit check and resource creation.
    ''' </summary>
    Private ReadOnly Property ResourceManager As Braretix.Gpl.Model.Configuration.ResourceManager
      Get
        Return CType(Me.DynamicUIControl.TreeManager, UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceManager).Application.ProjectManager.Project.ResourceManager
      End Get
    End Property

#Region "ICustomizationHandler Overrides"

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Keyed by editor; Dictionary.Add in CustomizePropertyEditor throws if the same editor is
    ''' customized again before its Disposed event has removed the old entry.
    ''' </summary>
    Private m_CustomizedEditorInfos As New Dictionary(Of PropertyEditor, EditorCustomizationInfo)

    ''' <summary>
    ''' Shared by every link label of every handler instance, so no single handler disposes it.
    ''' </summary>
    Private Shared ReadOnly s_LinkFont As New System.Drawing.Font("Tahoma", 8.0F)

    Private ReadOnly Property CustomizedEditorInfos As Dictionary(Of PropertyEditor, EditorCustomizationInfo)
      Get
        Return m_CustomizedEditorInfos
      End Get
    End Property

    ''' <summary>
    ''' Matching is by reference: only the very Configuration property object of the owning module
    ''' qualifies, not other properties of the same module.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As PropertyEditor) As Boolean
      Dim moduleResource As SmartSenseModuleResource = TryCast(prop.Owner, SmartSenseModuleResource)
      If (moduleResource Is Nothing) Then Return False

      If (prop Is moduleResource.Configuration) Then
        Return True
      End If

      Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As PropertyEditor)
      ' The base notification can veto; on False nothing is added to the editor.
      If (Me.NotifyPropertyEditorCustomizing(prop, editor) = False) Then
        Exit Sub
      End If

      Dim moduleResource As SmartSenseModuleResource = TryCast(prop.Owner, SmartSenseModuleResource)
      If moduleResource Is Nothing Then Exit Sub

      'create add button
      Dim addButton As New Infragistics.Win.Misc.UltraButton()
      addButton.ShowFocusRect = False
      addButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
      addButton.Appearance.Image = GplApplication.GetApplicationImage("Plus")
      ' Makes a square button two pixels under its current height, e.g. a height of 23 gives a 21
      ' by 21 button.
      addButton.Size = New System.Drawing.Size(addButton.Height - 2, addButton.Height - 2)
      ' Disabled once the manager reports the limit for simple configuration resources; recomputed
      ' on every value change of the module's Configuration property.
      addButton.Enabled = Not Me.ResourceManager.MaxNumberOfResourcesReached(GetType(SmartSenseSimpleConfigurationResource))
      ' The lambda captures this module and editor, so each button creates a resource for its own
      ' module.
      AddHandler addButton.Click, Sub(clickSender, clickEvent) AddSmartSenseSimpleConfigurationResource(moduleResource, editor)
      editor.ExtraControls.Add(addButton)
      
      'create configure link label
      Dim configureLabel As System.Windows.Forms.LinkLabel = New System.Windows.Forms.LinkLabel()
      configureLabel.AutoSize = True
      configureLabel.Cursor = System.Windows.Forms.Cursors.Hand
      configureLabel.Text = "Configure..."
      configureLabel.Font = s_LinkFont
      configureLabel.LinkColor = System.Drawing.Color.CornflowerBlue
      ' Enabled only while the module resolves its configuration to a resource object.
      configureLabel.Enabled = moduleResource.GetConfigurationResource() IsNot Nothing
      AddHandler configureLabel.Click, Sub(clickSender, clickEvent) ConfigureSmartSenseConfigurationResource(moduleResource)
      editor.ExtraControls.Add(configureLabel)

      'register info
      Dim customInfo As New EditorCustomizationInfo()
      customInfo.Resource = moduleResource
      customInfo.AddButton = addButton
      customInfo.ConfigureLink = configureLabel
      ' The record must be in the dictionary before the value-changed handler can find this
      ' editor.
      Me.CustomizedEditorInfos.Add(editor, customInfo)

      Me.RegisterEditorCustomizationHandlers(editor, customInfo)
    End Sub

    Private Sub RegisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
      ' One shared handler serves all editors; it locates the right one by comparing each editor's
      ' bound property with the changed property.
      AddHandler customizationInfo.Resource.Configuration.ValueChanged, AddressOf OnSmartSenseConfigurationResourceChanged
      AddHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
    End Sub

    Private Sub UnregisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
      RemoveHandler customizationInfo.Resource.Configuration.ValueChanged, AddressOf OnSmartSenseConfigurationResourceChanged
      RemoveHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
    End Sub

    Private Sub OnSmartSenseConfigurationResourceChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
      For Each editor As PropertyEditor In CustomizedEditorInfos.Keys
        ' Stops at the first editor bound to the changed property, so one event refreshes at most
        ' one editor's controls.
        If editor.BoundProperty Is e.RootEvent.Property Then
          Dim info = CustomizedEditorInfos(editor)
          info.AddButton.Enabled = Not Me.ResourceManager.MaxNumberOfResourcesReached(GetType(SmartSenseSimpleConfigurationResource))
          info.ConfigureLink.Enabled = info.Resource.GetConfigurationResource() IsNot Nothing
          Exit Sub
        End If
      Next
    End Sub

    Private Sub OnCustomizedEditorsDisposed(sender As Object, e As EventArgs)
      Dim customInfo As EditorCustomizationInfo = Nothing
      ' TryGetValue leaves customInfo as Nothing for an editor not in the dictionary, so its
      ' disposal is ignored.
      Me.CustomizedEditorInfos.TryGetValue(CType(sender, PropertyEditor), customInfo)
      If customInfo Is Nothing = False Then
        Me.UnregisterEditorCustomizationHandlers(CType(sender, PropertyEditor), customInfo)
        Me.CustomizedEditorInfos.Remove(CType(sender, PropertyEditor))
      End If
    End Sub

    Private Sub AddSmartSenseSimpleConfigurationResource(moduleResource As SmartSenseModuleResource, editor As PropertyEditor)
      ' If the manager returns Nothing, the module's Configuration value is left untouched.
      Dim usageInfo As Braretix.Gpl.Model.Configuration.ResourceUsageInfo = Me.ResourceManager.CreateNextResource(GetType(SmartSenseSimpleConfigurationResource), Nothing, String.Empty, True, 0, 0)
      If usageInfo IsNot Nothing Then
        ' Stores the new resource's index as the module's configuration; this value change reaches
        ' the subscribed handler, which refreshes the button and link.
        moduleResource.Configuration.Value = usageInfo.Index
      End If
    End Sub

    Private Sub ConfigureSmartSenseConfigurationResource(moduleResource As SmartSenseModuleResource)
      Dim configurationResource As SmartSenseConfigurationResource = moduleResource.GetConfigurationResource()
      If configurationResource IsNot Nothing Then
        ' Requests selection of the tree node whose resource is this exact configuration object.
        Me.DynamicUIControl.TreeManager.RequestSelection(New Network.Win.ObjectTree.IDisplayableObject() {
                                                         Me.DynamicUIControl.TreeManager.FindObject(Of UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource)(Function(obj) obj.Resource Is configurationResource)})
      Else
        ' Without a configuration, falls back to the resource group node whose ResourceType is
        ' SmartSenseConfigurationResource.
        Me.DynamicUIControl.TreeManager.RequestSelection(New Network.Win.ObjectTree.IDisplayableObject() {
                                                         Me.DynamicUIControl.TreeManager.FindObject(Of UI.UIPlatforms.IP.IPDisplayableResourceGroup)(Function(obj As UI.UIPlatforms.IP.IPDisplayableResourceGroup) obj.ResourceType Is GetType(SmartSenseConfigurationResource))})
      End If
    End Sub
#End Region
  End Class
#End Region

End Namespace
