' Adds an add button and a Configure link beside the Policy editor of IP2 network values.
' CanCustomizePropertyEditor accepts only the Policy property of an IP2BacnetNetworkValueResource.
' CustomizePropertyEditor then builds both controls and stores the owning network value in their
' Tag, which the click handlers read back. Add creates a policy and writes its index into Policy.
' Configure finds the policy's node in the tree manager and asks for it to be selected.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace IP2
    ''' <summary>
    ''' Puts an add button and a Configure link beside the Policy editor of an IP2 network value: Add
    ''' creates a network policy and selects it for the value, Configure shows the selected policy
    ''' in the resource tree.
    ''' </summary>
    Public Class IP2DynamicUINetworkPolicyAddAndConfigureCustomizationHandler
        Inherits CommonDynamicUIEditorAddAndConfigureCustomizationHandler

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
            ' Is compares identity, so only that resource's own Policy property object matches,
            ' not some other property that happens to share the name.
            Return TypeOf prop.Owner Is IP2BacnetNetworkValueResource AndAlso prop Is DirectCast(prop.Owner, IP2BacnetNetworkValueResource).Policy
        End Function

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
            ' The base class can refuse the customization, and in that case the editor is left
            ' unchanged.
            If Not MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
                Return
            End If

            Dim customizationInfo As New CommonEditorCustomizationInfo()
            customizationInfo.AddButton = MyBase.CreateAddButton()
            ' The Tag carries the owner, so the click handlers know which network value to act on.
            customizationInfo.AddButton.Tag = prop.Owner
            customizationInfo.ConfigureLink = MyBase.CreateConfigureLink()
            customizationInfo.ConfigureLink.Tag = prop.Owner

            MyBase.AddEditorCustomization(editor, customizationInfo)
        End Sub

        Protected Overrides Sub OnAddButtonClick(ByVal button As Infragistics.Win.Misc.UltraButton)
            Dim networkValue As IP2BacnetNetworkValueResource = DirectCast(button.Tag, IP2BacnetNetworkValueResource)
            Dim policy As IP2BacnetNetworkPolicyResource = networkValue.CreateNetworkPolicyResource()
            ' If no policy was created, Policy keeps its current value.
            If policy IsNot Nothing Then
                ' Policy stores the new policy's Index, not the resource itself.
                networkValue.Policy.Value = policy.Index
            End If
        End Sub

        Protected Overrides Sub OnConfigureLinkClick(ByVal link As LinkLabel)
            Dim policy As ResourceUsageInfo = DirectCast(link.Tag, IP2BacnetNetworkValueResource).GetNetworkPolicyResource()
            ' With no policy selected on the value, the link does nothing.
            If policy Is Nothing Then
                Return
            End If

            ' The node is matched by its Resource being that same policy instance.
            Dim resourceUI As DisplayableResource = DynamicUIControl.TreeManager.FindObject(Of DisplayableResource)(DynamicUIControl.TreeManager.DisplayableObjects, Function(displayableResource As DisplayableResource) displayableResource.Resource Is policy)
            ' If the policy has no node in the tree, the current selection is left as it is.
            If resourceUI IsNot Nothing Then
                DynamicUIControl.TreeManager.RequestSelection(New IDisplayableObject() {resourceUI})
            End If
        End Sub

    End Class
End Namespace
