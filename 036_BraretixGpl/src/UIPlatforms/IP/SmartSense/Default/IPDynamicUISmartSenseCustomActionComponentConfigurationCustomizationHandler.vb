' Adds a configuration icon to the editor of a SmartSense simple configuration's ShowCustomActions
' property, so the user can open a modal form that edits the resource's custom action component.
' CanCustomizePropertyEditor picks out that property, and CustomizePropertyEditor builds the icon
' and records it with AddEditorCustomization. The added and removed overrides attach and detach a
' ValueChanged listener on the same property, which keeps the icon's Enabled state equal to the
' property's Boolean value. The click and validate overrides read the component back from the
' icon's Tag.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Imports Braretix.Network
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties


Namespace UIPlatforms.IP.SmartSense.Default

    Public Class IPDynamicUISmartSenseCustomActionComponentConfigurationCustomizationHandler
        Inherits CommonDynamicUIEditorConfigurationIconCustomizationHandler


        ''' <summary>
        ''' Extends the common customization record with the property whose Boolean value drives the
        ''' icon's Enabled state. OnValueEnabledPropertyChanged matches changed properties against
        ''' it by reference.
        ''' </summary>
        Protected Class EditorCustomizationInfo
            Inherits CommonDynamicUIEditorConfigurationIconCustomizationHandler.CommonEditorCustomizationInfo


            Public Property EnabledProperty As ObjectProperty
        End Class


        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub


        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            ' Maps the owner type to 1 for a SmartSenseSimpleConfigurationResource and to 0 for
            ' anything else, so every other owner falls to Case Else and is not customized.
            Select Case If(TypeOf (prop.Owner) Is SmartSenseSimpleConfigurationResource, 1, 0)

                Case 1
                    'Configurator component editor
                    Return CanCustomizeSimpleConfigurationPropertyEditor(prop, editor, DirectCast(prop.Owner, SmartSenseSimpleConfigurationResource))

                Case Else
                    Return False
            End Select
        End Function

        Private Function CanCustomizeSimpleConfigurationPropertyEditor(prop As ObjectProperty, editor As PropertyEditor, simpleConfig As SmartSenseSimpleConfigurationResource) As Boolean
            ' Compared by reference, so only the ShowCustomActions property instance of this
            ' particular resource qualifies.
            If (prop Is simpleConfig.ShowCustomActions) Then Return True

            Return False
        End Function


        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' When the base notification returns False, the editor is left untouched and no icon
            ' or listener is added.
            If Not NotifyPropertyEditorCustomizing(prop, editor) Then Exit Sub

            ' Owners of any other type are ignored without error, matching the check in
            ' CanCustomizePropertyEditor.
            Select Case If(TypeOf (prop.Owner) Is SmartSenseSimpleConfigurationResource, 1, 0)

                Case 1
                    CustomizeSimpleConfigurationPropertyEditor(prop, editor, DirectCast(prop.Owner, SmartSenseSimpleConfigurationResource))
            End Select
        End Sub

        Private Sub CustomizeSimpleConfigurationPropertyEditor(prop As ObjectProperty, editor As PropertyEditor, simpleConfig As SmartSenseSimpleConfigurationResource)
            ' Starts as Nothing, so a property other than ShowCustomActions, or a resource whose
            ' CustomActionComponent has no value, reaches the early exit below and gets no icon.
            Dim configurationComponent As SmartSenseCustomActionComponent = Nothing
            Dim configurationIcon As CommonConfigurationIcon
            Dim editorCustomizationInfo As EditorCustomizationInfo

            If (prop Is simpleConfig.ShowCustomActions) Then
                configurationComponent = simpleConfig.CustomActionComponent.Value
            End If

            If (configurationComponent Is Nothing) Then Exit Sub

            ' OnConfigurationIconClick and ValidateConfigurationIcon cast icon.Tag back to
            ' SmartSenseCustomActionComponent, so they rely on the icon carrying the component
            ' passed here.
            configurationIcon = CreateConfigurationIcon(configurationComponent)
            ' The initial Enabled state comes from the current value of ShowCustomActions. Later
            ' changes are applied by OnValueEnabledPropertyChanged.
            configurationIcon.Enabled = EvaluateConfigurationIconEnabledStateFromProperty(configurationIcon, prop)
            configurationIcon.TooltipMessage = "Configure custom action(s)..."

            ' EnabledProperty is set to prop, so the listener attached in
            ' OnEditorCustomizationAdded watches the same property that produced the initial
            ' Enabled state.
            editorCustomizationInfo = New EditorCustomizationInfo() With {
                .Icon = configurationIcon,
                .EnabledProperty = prop
                }

            AddEditorCustomization(editor, editorCustomizationInfo)
        End Sub


        Protected Overrides Sub OnEditorCustomizationAdded(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
            MyBase.OnEditorCustomizationAdded(editor, customizationInfo)

            ' The cast assumes each customization this handler records is its own
            ' EditorCustomizationInfo. Any other info type would throw InvalidCastException.
            RegisterEditorCustomizationHandlers(editor, DirectCast(customizationInfo, EditorCustomizationInfo))
        End Sub

        Protected Overrides Sub OnEditorCustomizationRemoved(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
            MyBase.OnEditorCustomizationRemoved(editor, customizationInfo)

            ' RemoveHandler with the same AddressOf delegate detaches the subscription made when
            ' the customization was added, so a discarded editor stops receiving updates.
            UnregisterEditorCustomizationHandlers(editor, DirectCast(customizationInfo, EditorCustomizationInfo))
        End Sub

        Private Sub RegisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
            If (customizationInfo.EnabledProperty IsNot Nothing) Then AddHandler customizationInfo.EnabledProperty.ValueChanged, AddressOf OnValueEnabledPropertyChanged
        End Sub

        Private Sub UnregisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
            If (customizationInfo.EnabledProperty IsNot Nothing) Then RemoveHandler customizationInfo.EnabledProperty.ValueChanged, AddressOf OnValueEnabledPropertyChanged
        End Sub


        Private Sub OnValueEnabledPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
            ' A missing or disposed control leaves no UI to update, and BeginInvoke on a disposed
            ' control would fail.
            If (DynamicUIControl Is Nothing) OrElse (DynamicUIControl.IsDisposed) Then Exit Sub

            If DynamicUIControl.InvokeRequired Then
                ' ValueChanged may arrive on another thread. The call is posted asynchronously to
                ' the control's UI thread with the same sender and arguments, and the re-entered
                ' call then takes the Else branch.
                DynamicUIControl.BeginInvoke(Sub(s2 As Object, e2 As Object) OnValueEnabledPropertyChanged(s2, DirectCast(e2, PropertyValueChangedEventArgs)), sender, e)
            Else
                'Value enabled property changed
                If e.RootEvent.ValueChanged Then
                    ' Scans the recorded customizations for the one tied to the changed property
                    ' and stops at the first match. For example, if ShowCustomActions goes from
                    ' True to False, that icon's Enabled is recomputed as False.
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
            Dim customActionComponent As SmartSenseCustomActionComponent = DirectCast(icon.Tag, SmartSenseCustomActionComponent)

            ' The Using block disposes the form once the modal dialog has closed.
            Using customActionComponentConfigurationForm As New Braretix.Gpl.UI.UIPlatforms.IP.SmartSense.SmartSenseCustomActionComponentConfigurationForm()
                customActionComponentConfigurationForm.Text = "Custom Actions Configuration"
                customActionComponentConfigurationForm.Application = Application
                customActionComponentConfigurationForm.CustomActionComponent = customActionComponent

                'Add only the IP Dynamic UI Smart Sense Default custom action holder handler
                customActionComponentConfigurationForm.UICustomizationHandlersRegistrationCallback =
                    Sub(dynamicUIControl As PropertyContainerDynamicUI)
                        dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseCustomActionHolderAddAndConfigureCustomizationHandler(dynamicUIControl))
                    End Sub

                ' ShowDialog blocks until the user closes the form, so all edits to the component
                ' are done before the error message is refreshed below.
                customActionComponentConfigurationForm.ShowDialog()
            End Using

            ' Recomputed after the dialog so that the icon reflects the component as the form left
            ' it.
            icon.ErrorMessage = GetConfigurationIconErrorMessage(icon)
        End Sub


        Protected Overrides Sub ValidateConfigurationIcon(icon As CommonConfigurationIcon)
            Dim customActionComponent As SmartSenseCustomActionComponent = DirectCast(icon.Tag, SmartSenseCustomActionComponent)

            Try
                ' Any exception from ValidateProperties is replaced by a generic "Invalid
                ' configuration" exception, so the original type and message do not reach the
                ' caller.
                customActionComponent.ValidateProperties()

            Catch ex As Exception
                Throw New Exception("Invalid configuration")
            End Try
        End Sub


        Private Function EvaluateConfigurationIconEnabledStateFromProperty(icon As CommonConfigurationIcon, prop As ObjectProperty) As Boolean
            ' CBool converts the property's value: True enables the icon and False disables it. A
            ' value that cannot be converted to Boolean throws.
            Return CBool(prop.Value)
        End Function
    End Class
End Namespace
