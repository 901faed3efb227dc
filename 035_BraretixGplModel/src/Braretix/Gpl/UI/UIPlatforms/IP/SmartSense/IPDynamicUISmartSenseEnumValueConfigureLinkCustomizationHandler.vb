' Adds a "Configure..." link beside the editor of a SmartSense enumeration holder's
' EnumerationName property. Clicking the link opens the custom enumeration picker, and on OK with
' a selection it writes the chosen enumeration's full key into the holder's EnumerationFullKey
' property. Unlike the add-and-configure handlers, it keeps no per-editor state, because each
' link's click lambda captures its own holder.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Public Class IPDynamicUISmartSenseEnumValueConfigureLinkCustomizationHandler
  Inherits DynamicUICustomizationHandler

#Region "Properties"
  ''' <summary>
  ''' Tells the dynamic UI that this handler works on property editors, so the editor methods below
  ''' are consulted.
  ''' </summary>
  Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
    Get
      Return True
    End Get
  End Property
#End Region

#Region "Constructors"
  Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
    MyBase.New(dynamicUIControl)
  End Sub
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Matches only the EnumerationName property of a SmartSenseEnumerationHolder.
  ''' </summary>
  Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
    If (TypeOf prop.Owner Is SmartSenseEnumerationHolder) Then
      Dim holder = CType(prop.Owner, SmartSenseEnumerationHolder)
      If (prop Is holder.EnumerationName) Then
        Return True
      End If
    End If

    Return False
  End Function

  Public Overrides Sub CustomizePropertyEditor(ByVal prop As [Shared].Properties.ObjectProperty, ByVal editor As Network.Win.PropertyEditor)
    ' The base notification can veto the customization, leaving the editor untouched.
    If (Not MyBase.NotifyPropertyEditorCustomizing(prop, editor)) Then
      Return
    End If

    Dim enumerationHolder = TryCast(prop.Owner, SmartSenseEnumerationHolder)
    If (enumerationHolder Is Nothing) Then
      Return
    End If

    editor.DisplayMode = PropertyEditorDisplayMode.Standard
    Dim configureLink As New LinkLabel()
    configureLink.AutoSize = True
    configureLink.Cursor = Cursors.Hand
    configureLink.Text = "Configure..."
    configureLink.Font = New System.Drawing.Font("Tahoma", 8.0!)
    configureLink.LinkColor = Drawing.Color.CornflowerBlue
    configureLink.Enabled = True

    ' The lambda captures this editor's holder, so each link configures the holder it was created
    ' for.
    AddHandler configureLink.Click, Sub(clickSender As Object, clickEvent As EventArgs) ConfigureEnumeration(enumerationHolder)

    editor.ExtraControls.Add(configureLink)
  End Sub
#End Region

#Region "Member Methods"
  Private Sub ConfigureEnumeration(ByVal enumerationHolder As SmartSenseEnumerationHolder)
    Using enumerationForm As New UIPlatforms.ConfigureCustomEnumerations()
      ' The form's Application comes from the dynamic UI control when it is a
      ' CommonPropertyContainerDynamicUI, otherwise from its tree manager when that is a
      ' DisplayableResourceManager; if neither applies, it stays unset.
      If TypeOf (Me.DynamicUIControl) Is Common.Configuration.ObjectTree.CommonPropertyContainerDynamicUI Then
        enumerationForm.Application = CType(Me.DynamicUIControl, Common.Configuration.ObjectTree.CommonPropertyContainerDynamicUI).Application
      ElseIf (Me.DynamicUIControl IsNot Nothing) AndAlso TypeOf (Me.DynamicUIControl.TreeManager) Is Common.Configuration.ObjectTree.DisplayableResourceManager Then
        enumerationForm.Application = CType(Me.DynamicUIControl.TreeManager, Common.Configuration.ObjectTree.DisplayableResourceManager).Application
      End If
      enumerationForm.NeedEnumerationSelectedForOK = True
      ' The holder's current enumeration is preselected so the picker opens on the stored choice.
      enumerationForm.SelectedEnumeration = enumerationHolder.GetEnumeration()
      enumerationForm.ShowDialog()

      ' The selection is checked for Nothing as well, so an OK without a selected enumeration
      ' leaves the stored key unchanged; the stored key combines the enumeration's manager key and
      ' its own key.
      If (enumerationForm.DialogResult = Windows.Forms.DialogResult.OK AndAlso (enumerationForm.SelectedEnumeration IsNot Nothing)) Then
        enumerationHolder.EnumerationFullKey.Value = Model.CustomEnumerations.EnumerationHelper.GetEnumerationFullKey(enumerationForm.SelectedEnumeration.ManagerKey, enumerationForm.SelectedEnumeration.Key)
      End If
    End Using
  End Sub
#End Region
End Class
End Namespace
