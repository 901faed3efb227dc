' Adds a "Select group..." icon to the editors of a SmartSense simple configuration's ShowLight
' and ShowSunblind properties. Clicking it opens a reference selection form over the matching
' group definition property. The chosen property is wrapped in a list that becomes the icon's Tag,
' which the click and validate overrides read back. A ValueChanged listener, attached when the
' customization is added and detached when it is removed, keeps the icon's Enabled state equal to
' the Show property's Boolean value.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.IP.SmartSense

Namespace UIPlatforms.IP.SmartSense.Default

    Public Class IPDynamicUISmartSenseGroupDefinitionSelectionCustomizationHandler
        Inherits CommonDynamicUIEditorConfigurationIconCustomizationHandler


        ''' <summary>
        ''' Carries the Show property whose Boolean value enables or disables the icon. Change
        ''' notifications are matched against it by reference.
        ''' </summary>
        Protected Class EditorCustomizationInfo
            Inherits CommonDynamicUIEditorConfigurationIconCustomizationHandler.CommonEditorCustomizationInfo


            Public Property EnabledProperty As ObjectProperty
        End Class


        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub


        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            ' Yields 1 only when the owner is a SmartSenseSimpleConfigurationResource, and 0 for
            ' anything else. Case Else then declines every other owner.
            Select Case If(TypeOf (prop.Owner) Is SmartSenseSimpleConfigurationResource, 1, 0)

                Case 1
                    'Configurator component editor
                    Return CanCustomizeSimpleConfigurationPropertyEditor(prop, editor, DirectCast(prop.Owner, SmartSenseSimpleConfigurationResource))

                Case Else
                    Return False
            End Select
        End Function

        Private Function CanCustomizeSimpleConfigurationPropertyEditor(prop As ObjectProperty, editor As PropertyEditor, simpleConfig As SmartSenseSimpleConfigurationResource) As Boolean
            ' Only these two property instances of this resource qualify, because both checks
            ' compare references.
            If (prop Is simpleConfig.ShowLight) OrElse (prop Is simpleConfig.ShowSunblind) Then Return True

            Return False
        End Function


        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' If the base notification returns False, nothing is added to the editor.
            If Not NotifyPropertyEditorCustomizing(prop, editor) Then Exit Sub

            Select Case If(TypeOf (prop.Owner) Is SmartSenseSimpleConfigurationResource, 1, 0)

                Case 1
                    CustomizeSimpleConfigurationPropertyEditor(prop, editor, DirectCast(prop.Owner, SmartSenseSimpleConfigurationResource))
            End Select
        End Sub

        Private Sub CustomizeSimpleConfigurationPropertyEditor(prop As ObjectProperty, editor As PropertyEditor, simpleConfig As SmartSenseSimpleConfigurationResource)
            ' A list is used because the click and validate overrides work on a List(Of
            ' ObjectProperty) taken from the icon's Tag. Each Show property contributes exactly
            ' one entry: ShowLight maps to LightGroupDefinition and ShowSunblind maps to
            ' SunblindGroupDefinition.
            Dim groupDefinitionProps As New List(Of ObjectProperty)()
            Dim configurationIcon As CommonConfigurationIcon
            Dim editorCustomizationInfo As EditorCustomizationInfo

            If (prop Is simpleConfig.ShowLight) Then
                groupDefinitionProps.Add(simpleConfig.LightGroupDefinition)

            ElseIf (prop Is simpleConfig.ShowSunblind) Then
                groupDefinitionProps.Add(simpleConfig.SunblindGroupDefinition)
            End If

            ' An empty list means the property is neither Show property, so no icon is created.
            If (groupDefinitionProps.Count = 0) Then Exit Sub

            ' The list passed here is what OnConfigurationIconClick and ValidateConfigurationIcon
            ' cast back from icon.Tag.
            configurationIcon = CreateConfigurationIcon(groupDefinitionProps)
            ' The icon starts enabled only when the Show property currently holds True. Later
            ' changes go through OnValueEnabledPropertyChanged.
            configurationIcon.Enabled = EvaluateConfigurationIconEnabledStateFromProperty(configurationIcon, prop)
            configurationIcon.TooltipMessage = "Select group..."

            editorCustomizationInfo = New EditorCustomizationInfo() With {
                .Icon = configurationIcon,
                .EnabledProperty = prop
                }

            ' The record ties the icon to the Show property, so the listener attached in
            ' OnEditorCustomizationAdded updates this icon.
            AddEditorCustomization(editor, editorCustomizationInfo)
        End Sub


        Protected Overrides Sub OnEditorCustomizationAdded(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
            MyBase.OnEditorCustomizationAdded(editor, customizationInfo)

            ' The cast requires each recorded customization to be this handler's
            ' EditorCustomizationInfo.
            RegisterEditorCustomizationHandlers(editor, DirectCast(customizationInfo, EditorCustomizationInfo))
        End Sub

        Protected Overrides Sub OnEditorCustomizationRemoved(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
            ' Detaches the ValueChanged listener that was attached when this customization was
            ' added.
            UnregisterEditorCustomizationHandlers(editor, DirectCast(customizationInfo, EditorCustomizationInfo))
        End Sub

        Private Sub RegisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
            If (customizationInfo.EnabledProperty IsNot Nothing) Then AddHandler customizationInfo.EnabledProperty.ValueChanged, AddressOf OnValueEnabledPropertyChanged
        End Sub

        Private Sub UnregisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
            If (customizationInfo.EnabledProperty IsNot Nothing) Then RemoveHandler customizationInfo.EnabledProperty.ValueChanged, AddressOf OnValueEnabledPropertyChanged
        End Sub


        Private Sub OnValueEnabledPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
            ' There is nothing to update once the control is gone or disposed, and marshalling to
            ' a disposed control would fail.
            If (DynamicUIControl Is Nothing) OrElse (DynamicUIControl.IsDisposed) Then Exit Sub

            If DynamicUIControl.InvokeRequired Then
                ' Events raised off the UI thread are re-posted asynchronously to the control's
                ' thread with the same arguments. The re-entered call then runs the Else branch
                ' there.
                DynamicUIControl.BeginInvoke(Sub(s2 As Object, e2 As Object) OnValueEnabledPropertyChanged(s2, DirectCast(e2, PropertyValueChangedEventArgs)), sender, e)
            Else
                'Value enabled property changed
                If e.RootEvent.ValueChanged Then
                    ' Finds the customization whose Show property raised the change and recomputes
                    ' that icon's Enabled state. For example, setting ShowLight to True enables
                    ' the light icon. Only the first match is updated.
                    For Each customizationInfo As KeyValuePair(Of PropertyEditor, DynamicUIEditorCustomizationInfo) In EditorCustomizationInfos
                        Dim concreteCustomizationInfo As EditorCustomizationInfo = DirectCast(customizationInfo.Value, EditorCustomizationInfo)

                        If (concreteCustomizationInfo.EnabledProperty Is e.RootEvent.Property) Then
                            'Update the configuration icon enabled state
                            concreteCustomizationInfo.Icon.Enabled = EvaluateConfigurationIconEnabledStateFromProperty(concreteCustomizationInfo.Icon, concreteCustomizationInfo.EnabledProperty)
                            Exit For
                        End If
                    Next
                End If
            End If
        End Sub


        Protected Overrides Sub OnConfigurationIconClick(icon As CommonConfigurationIcon)
            Dim smartSenseGroupDefinitionHolderProps As List(Of ObjectProperty) = DirectCast(icon.Tag, List(Of ObjectProperty))

            ' Disposed by the Using block after the modal dialog closes.
            Using groupDefinitionSelectionForm As New SmartSenseReferenceSelectionForm()
                groupDefinitionSelectionForm.Text = "Group Definition Selector"
                groupDefinitionSelectionForm.Application = Application
                ' The selection form shares the tree manager of the hosting dynamic UI.
                groupDefinitionSelectionForm.TreeManager = DynamicUIControl.TreeManager
                groupDefinitionSelectionForm.ConfigureHelp("2201")

                'Add only the IP Dynamic UI Smart Sense Default group definitions holder handler
                groupDefinitionSelectionForm.UICustomizationHandlersRegistrationCallback =
                    Sub(dynamicUIControl As PropertyContainerDynamicUI)
                        dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseGroupDefinitionHolderAddAndConfigureCustomizationHandler(dynamicUIControl))
                    End Sub

                ' The group definition property from the Tag becomes the form's reference holder,
                ' so selections made in the form apply to it.
                groupDefinitionSelectionForm.ReferenceHolderProperties.AddRange(smartSenseGroupDefinitionHolderProps)

                ' Blocks until the user closes the selector, so the error message below sees the
                ' final selection.
                groupDefinitionSelectionForm.ShowDialog()
            End Using

            ' Refreshed after the dialog so the icon shows the state of the group definition as
            ' left by the form.
            icon.ErrorMessage = GetConfigurationIconErrorMessage(icon)
        End Sub


        Protected Overrides Sub ValidateConfigurationIcon(icon As CommonConfigurationIcon)
            Dim smartSenseGroupDefinitionHolders As List(Of ObjectProperty) = DirectCast(icon.Tag, List(Of ObjectProperty))

            ' Validates each holder in order. The first one that fails stops the loop.
            For Each groupDefinitionHolder As ObjectProperty In smartSenseGroupDefinitionHolders
                Try
                    groupDefinitionHolder.Validate()

                Catch ex As Exception
                    ' The original exception is discarded, and the new message names the failing
                    ' property by its DisplayName.
                    Throw New Exception(String.Format("Invalid configuration of {0} property", groupDefinitionHolder.DisplayName))
                End Try
            Next
        End Sub


        Private Function EvaluateConfigurationIconEnabledStateFromProperty(icon As CommonConfigurationIcon, prop As ObjectProperty) As Boolean
            ' A True value enables the icon and False disables it. A value that CBool cannot
            ' convert throws.
            Return CBool(prop.Value)
        End Function
    End Class
End Namespace
