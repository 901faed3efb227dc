' Adds a "Configure..." link next to the editor of a resource reference's ResourceInstance
' property. The link is enabled only while the reference's GetResourceReference returns a
' resource. Handlers on the reference's ResourceTypeName and ResourceInstance ValueChanged events
' work this out again whenever either value changes. These handlers are attached when the
' customization is added and detached when it is removed. Clicking the link looks up the tree
' object that displays the resolved resource and asks the tree manager to select it.
#Region " Imports "

Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

#End Region

Namespace UIPlatforms.Common.Configuration

    Public Class CommonDynamicUIResourceReferenceCustomizationHandler
        Inherits CommonDynamicUIEditorCustomizationHandler

#Region " Nested Types "

        Protected Class ResourceReferenceEditorCustomizationInfo
            Inherits DynamicUIEditorCustomizationInfo

#Region " Properties "

            Public Property ResourceReference As ResourceReference

#End Region

        End Class

        ''' <summary>
        ''' Adds the link on top of the reference, so the change handlers can reach both the
        ''' property being watched and the control to enable.
        ''' </summary>
        Protected Class ResourceInstanceEditorCustomizationInfo
            Inherits ResourceReferenceEditorCustomizationInfo

#Region " Properties "

            Public Property ConfigureLink As LinkLabel

#End Region

        End Class

#End Region

#Region " Properties "

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        ''' <summary>
        ''' Checks by reference identity: only the ResourceInstance property object of a
        ''' ResourceReference qualifies. Other properties of the reference, and properties with any
        ''' other owner, are rejected.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            If Not TypeOf prop.Owner Is ResourceReference Then
                Return False
            End If

            Dim reference As ResourceReference = CType(prop.Owner, ResourceReference)

            If prop Is reference.ResourceInstance Then
                Return True
            End If

            Return False
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' If the notification returns False, the customization is cancelled. The owner is
            ' checked again with TryCast, so a property with a different owner is ignored rather
            ' than causing an error.
            If Not NotifyPropertyEditorCustomizing(prop, editor) Then
                Exit Sub
            End If

            Dim reference As ResourceReference = TryCast(prop.Owner, ResourceReference)

            If reference IsNot Nothing Then
                If prop Is reference.ResourceInstance Then
                    CustomizeResourceInstanceEditor(reference, prop, editor)
                End If
            End If
        End Sub

        Protected Overrides Sub InternalAddEditorCustomization(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
            MyBase.InternalAddEditorCustomization(editor, customizationInfo)
            ' TryCast lets infos of other types go through with only the base handling.
            Dim resourceInstanceCustomizationInfo As ResourceInstanceEditorCustomizationInfo = TryCast(customizationInfo, ResourceInstanceEditorCustomizationInfo)

            If resourceInstanceCustomizationInfo IsNot Nothing Then
                If resourceInstanceCustomizationInfo.ConfigureLink IsNot Nothing Then
                    editor.ExtraControls.Add(resourceInstanceCustomizationInfo.ConfigureLink)
                End If
            End If
        End Sub

        Private Sub CustomizeResourceInstanceEditor(reference As ResourceReference, prop As ObjectProperty, editor As PropertyEditor)
            Dim configureLink As LinkLabel = CreateConfigureLink()
            ' The Tag holds the property so that the click handler can get back to the
            ' ResourceReference that owns it.
            configureLink.Tag = prop
            ' The initial state is computed here; later changes come from the ValueChanged
            ' handlers.
            configureLink.Enabled = (reference.GetResourceReference IsNot Nothing)

            Dim customizationInfo As New ResourceInstanceEditorCustomizationInfo
            customizationInfo.ConfigureLink = configureLink
            customizationInfo.ResourceReference = reference
            AddEditorCustomization(editor, customizationInfo)
        End Sub

        Protected Overrides Sub OnEditorCustomizationAdded(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
            MyBase.OnEditorCustomizationAdded(editor, customizationInfo)
            ' CType expects the ResourceInstanceEditorCustomizationInfo that
            ' CustomizeResourceInstanceEditor passes in; any other info type throws
            ' InvalidCastException.
            RegisterEditorCustomizationHandlers(editor, CType(customizationInfo, ResourceInstanceEditorCustomizationInfo))
        End Sub

        Protected Overrides Sub OnEditorCustomizationRemoved(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
            MyBase.OnEditorCustomizationRemoved(editor, customizationInfo)
            UnregisterEditorCustomizationHandlers(editor, CType(customizationInfo, ResourceInstanceEditorCustomizationInfo))
        End Sub

        Private Sub RegisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As ResourceInstanceEditorCustomizationInfo)
            ' Each customized reference subscribes these same two methods to its own properties.
            ' The methods therefore scan every editor to find the one whose reference raised the
            ' event.
            AddHandler customizationInfo.ResourceReference.ResourceTypeName.ValueChanged, AddressOf OnResourceTypeChanged
            AddHandler customizationInfo.ResourceReference.ResourceInstance.ValueChanged, AddressOf OnResourceInstanceChanged
        End Sub

        Private Sub UnregisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As ResourceInstanceEditorCustomizationInfo)
            ' This must mirror the registration exactly; otherwise the reference's events keep
            ' calling into this handler after the editor's customization is gone.
            RemoveHandler customizationInfo.ResourceReference.ResourceTypeName.ValueChanged, AddressOf OnResourceTypeChanged
            RemoveHandler customizationInfo.ResourceReference.ResourceInstance.ValueChanged, AddressOf OnResourceInstanceChanged
        End Sub

        ''' <summary>
        ''' A type change can make the reference resolve or stop resolving, so the link state is
        ''' recomputed. Only the first editor whose reference owns the root event's type-name
        ''' property is updated.
        ''' </summary>
        Private Sub OnResourceTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            For Each editor As PropertyEditor In EditorCustomizationInfos.Keys
                ' The cast requires every entry in EditorCustomizationInfos to be a
                ' ResourceInstanceEditorCustomizationInfo.
                Dim customizationInfo As ResourceInstanceEditorCustomizationInfo = CType(EditorCustomizationInfos.Item(editor), ResourceInstanceEditorCustomizationInfo)
                If customizationInfo.ResourceReference.ResourceTypeName Is e.RootEvent.Property Then
                    customizationInfo.ConfigureLink.Enabled = (customizationInfo.ResourceReference.GetResourceReference IsNot Nothing)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' The editor is matched on its BoundProperty, which is the ResourceInstance property the
        ''' link was created for. Only the first editor bound to the changed property has its link
        ''' state recomputed.
        ''' </summary>
        Private Sub OnResourceInstanceChanged(sender As Object, e As PropertyValueChangedEventArgs)
            For Each editor As PropertyEditor In EditorCustomizationInfos.Keys
                If editor.BoundProperty Is e.RootEvent.Property Then
                    Dim customizationInfo As ResourceInstanceEditorCustomizationInfo = CType(EditorCustomizationInfos.Item(editor), ResourceInstanceEditorCustomizationInfo)
                    customizationInfo.ConfigureLink.Enabled = (customizationInfo.ResourceReference.GetResourceReference IsNot Nothing)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' The link looks and behaves like the base handler's link, but its clicks go to this
        ''' class's OnConfigureLinkClick.
        ''' </summary>
        Private Function CreateConfigureLink() As LinkLabel
            Dim link As New LinkLabel
            link.AutoSize = True
            link.Cursor = Cursors.Hand
            link.Text = "Configure..."
            link.Font = New Font("Tahoma", 8)
            link.LinkColor = Color.CornflowerBlue
            AddHandler link.Click, Sub(clickSender As Object, clickEvent As EventArgs) OnConfigureLinkClick(link)
            Return link
        End Function

        Private Sub OnConfigureLinkClick(link As LinkLabel)
            ' If the Tag holds no ObjectProperty, the click does nothing.
            Dim property_ As ObjectProperty = TryCast(link.Tag, ObjectProperty)

            If property_ IsNot Nothing Then
                ' CType requires the tagged property's owner to be a ResourceReference.
                Dim resourceUsage As ResourceUsageInfo = CType(property_.Owner, ResourceReference).GetResourceReference
                ' Searches the tree's displayable objects for a DisplayableResource whose Resource
                ' is the same instance as the resolved resource.
                Dim resourceUI As DisplayableResource = DynamicUIControl.TreeManager.FindObject(Of DisplayableResource)(DynamicUIControl.TreeManager.DisplayableObjects, Function(displayableResource As DisplayableResource) displayableResource.Resource Is resourceUsage)
                DynamicUIControl.TreeManager.RequestSelection(New IDisplayableObject() {resourceUI})
            End If
        End Sub

#End Region

    End Class

End Namespace
