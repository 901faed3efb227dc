' Adds a configuration icon beside the ShowSchedules editor of a SmartSense simple configuration
' resource. The icon is built by the base class from the resource's schedule component, and that
' component is read back from the icon's Tag. The icon's enabled state follows the boolean value
' of ShowSchedules. It is kept current by a ValueChanged subscription that is added when the base
' class reports the customization added and removed when it reports it removed. Clicking the icon
' opens a modal schedules form; OK saves the component, Cancel reverts it, and the icon's error
' message is then recomputed.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default

Namespace UIPlatforms.IP.SmartSense.Default
#Region "SmartSense Schedule Component Configuration Customization Handler"

  Public Class IPDynamicUISmartSenseScheduleComponentConfigurationCustomizationHandler
    Inherits UI.UIPlatforms.Common.Configuration.CommonDynamicUIEditorConfigurationIconCustomizationHandler

    ''' <summary>
    ''' Adds the property whose boolean value drives the icon's Enabled state.
    ''' </summary>
    Protected Class EditorCustomizationInfo
      Inherits UI.UIPlatforms.Common.Configuration.CommonDynamicUIEditorConfigurationIconCustomizationHandler.CommonEditorCustomizationInfo
      Public Property EnabledProperty As Braretix.Shared.Properties.ObjectProperty
    End Class

    Public Sub New(dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)
    End Sub

#Region "ICustomizationHandler Overrides"
    ''' <summary>
    ''' Only properties owned by a simple configuration resource are considered, then narrowed to
    ''' its ShowSchedules property.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As Network.Win.PropertyEditor) As Boolean
      If TypeOf prop.Owner Is SmartSenseSimpleConfigurationResource Then
        Return CanCustomizeSimpleConfigurationPropertyEditor(prop, editor, CType(prop.Owner, SmartSenseSimpleConfigurationResource))
      End If

      Return False
    End Function

    Private Function CanCustomizeSimpleConfigurationPropertyEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As Network.Win.PropertyEditor, simpleConfig As SmartSenseSimpleConfigurationResource) As Boolean
      ' Reference comparison against that resource's own ShowSchedules property object.
      If prop Is simpleConfig.ShowSchedules Then
        Return True
      End If
      Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As Network.Win.PropertyEditor)
      ' The base notification can veto customization.
      If Me.NotifyPropertyEditorCustomizing(prop, editor) = False Then
        Exit Sub
      End If

      If TypeOf prop.Owner Is SmartSenseSimpleConfigurationResource Then
        CustomizeSimpleConfigurationPropertyEditor(prop, editor, CType(prop.Owner, SmartSenseSimpleConfigurationResource))
      End If

    End Sub

    Private Sub CustomizeSimpleConfigurationPropertyEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As Network.Win.PropertyEditor, simpleConfig As SmartSenseSimpleConfigurationResource)
      ' Stays Nothing unless prop is ShowSchedules and the resource holds a schedule component; in
      ' either case no icon is added.
      Dim scheduleComponent As SmartSenseScheduleComponent = Nothing

      If prop Is simpleConfig.ShowSchedules Then
        scheduleComponent = simpleConfig.ScheduleComponent.Value
      End If

      If scheduleComponent Is Nothing = False Then
        Dim icon = Me.CreateConfigurationIcon(scheduleComponent)
        ' Sets the initial state from the current ShowSchedules value; later changes arrive
        ' through OnValueEnabledPropertyChanged.
        icon.Enabled = EvaluateConfigurationIconEnabledStateFromProperty(icon, prop)
        icon.TooltipMessage = "Configure schedule(s)..."

        Dim customInfo As New EditorCustomizationInfo()
        customInfo.Icon = icon
        customInfo.EnabledProperty = prop
        ' Hands the record to the base class; this handler subscribes to the property when the
        ' base class reports the customization added.
        Me.AddEditorCustomization(editor, customInfo)
      End If
    End Sub

    ''' <summary>
    ''' Base bookkeeping runs first; the cast relies on every record from this handler being the
    ''' EditorCustomizationInfo built in CustomizeSimpleConfigurationPropertyEditor.
    ''' </summary>
    Protected Overrides Sub OnEditorCustomizationAdded(editor As Network.Win.PropertyEditor, customizationInfo As Network.Win.ObjectTree.DynamicUIEditorCustomizationInfo)
      MyBase.OnEditorCustomizationAdded(editor, customizationInfo)
      Me.RegisterEditorCustomizationHandlers(editor, CType(customizationInfo, EditorCustomizationInfo))
    End Sub

    Protected Overrides Sub OnEditorCustomizationRemoved(editor As Network.Win.PropertyEditor, customizationInfo As Network.Win.ObjectTree.DynamicUIEditorCustomizationInfo)
      MyBase.OnEditorCustomizationRemoved(editor, customizationInfo)
      ' Mirrors the registration, so a removed editor's property no longer updates any icon.
      Me.UnregisterEditorCustomizationHandlers(editor, CType(customizationInfo, EditorCustomizationInfo))
    End Sub

    Private Sub RegisterEditorCustomizationHandlers(editor As Network.Win.PropertyEditor, customizationInfo As EditorCustomizationInfo)
      ' Records without a property get no subscription, so unregistering applies the same test.
      If customizationInfo.EnabledProperty IsNot Nothing Then
        'register for any changes of enabled state
        AddHandler customizationInfo.EnabledProperty.ValueChanged, AddressOf OnValueEnabledPropertyChanged
      End If
    End Sub

    Private Sub UnregisterEditorCustomizationHandlers(editor As Network.Win.PropertyEditor, customizationInfo As EditorCustomizationInfo)
      If customizationInfo.EnabledProperty IsNot Nothing Then
        'unregister from changes of enabled state
        RemoveHandler customizationInfo.EnabledProperty.ValueChanged, AddressOf OnValueEnabledPropertyChanged
      End If
    End Sub

    Private Sub OnValueEnabledPropertyChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
      If Me.DynamicUIControl IsNot Nothing AndAlso Me.DynamicUIControl.IsDisposed = False Then
        ' A change raised off the UI thread is re-posted to the control's thread with the same
        ' arguments, and that second call performs the update.
        If Me.DynamicUIControl.InvokeRequired Then
          Me.DynamicUIControl.BeginInvoke(Sub(s2, e2) OnValueEnabledPropertyChanged(s2, e2), {sender, e})
        Else
          ' Only real value changes are handled; the first record bound to the changed property is
          ' updated and the loop ends.
          If e.RootEvent.ValueChanged Then
            For Each entry In Me.EditorCustomizationInfos
              Dim customInfo As EditorCustomizationInfo = CType(entry.Value, EditorCustomizationInfo)
              If customInfo.EnabledProperty Is e.RootEvent.Property Then
                ' For example, ShowSchedules becoming False disables the icon.
                customInfo.Icon.Enabled = EvaluateConfigurationIconEnabledStateFromProperty(customInfo.Icon, customInfo.EnabledProperty)
                Exit Sub
              End If
            Next
          End If
        End If
      End If
    End Sub

    Protected Overrides Sub OnConfigurationIconClick(icon As UI.UIPlatforms.Common.Configuration.CommonConfigurationIcon)
      ' The Tag carries the schedule component the icon was created for.
      Dim scheduleComponent As SmartSenseScheduleComponent = CType(icon.Tag, SmartSenseScheduleComponent)
      'show configuration popup form...
      Dim result As System.Windows.Forms.DialogResult
      Using popupForm As UI.UIPlatforms.IP.SmartSense.SmartSenseScheduleComponentConfigurationForm = New UI.UIPlatforms.IP.SmartSense.SmartSenseScheduleComponentConfigurationForm()
        popupForm.Text = "Schedules Configuration"
        popupForm.Application = Me.Application
        popupForm.ScheduleComponent = scheduleComponent
        ' Lets the form's own dynamic UI register the schedule component and schedule
        ' configuration handlers.
        popupForm.UICustomizationHandlersRegistrationCallback = Sub(dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)
                                                                  dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseScheduleComponentCustomizationHandler(dynamicUIControl))
                                                                  'Register schedule configuration customization handler
                                                                  dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseScheduleConfigurationCustomizationHandler(dynamicUIControl))
                                                                End Sub
        ' Modal; the result is kept after the Using block has disposed the form.
        result = popupForm.ShowDialog()
      End Using
      'Handle save / cancel
      Select Case result
        Case System.Windows.Forms.DialogResult.OK
          scheduleComponent.Save()
        Case System.Windows.Forms.DialogResult.Cancel
          scheduleComponent.Cancel()
      End Select
      'update error message - normally only in case cancel
      icon.ErrorMessage = Me.GetConfigurationIconErrorMessage(icon)
    End Sub

    Protected Overrides Sub ValidateConfigurationIcon(icon As Gpl.UI.UIPlatforms.Common.Configuration.CommonConfigurationIcon)
      Dim scheduleComponent As SmartSenseScheduleComponent = CType(icon.Tag, SmartSenseScheduleComponent)
      Try
        ' Any validation failure is replaced by a generic "Invalid configuration" exception, which
        ' discards the original message.
        scheduleComponent.ValidateProperties()
      Catch e As Exception
        Throw New Exception("Invalid configuration")
      End Try
    End Sub
#End Region

    Private Function EvaluateConfigurationIconEnabledStateFromProperty(icon As UI.UIPlatforms.Common.Configuration.CommonConfigurationIcon, prop As Braretix.Shared.Properties.ObjectProperty) As Boolean
      ' CBool turns a Nothing value into False, so an unset property disables the icon.
      Return CBool(prop.Value)
    End Function

  End Class

#End Region

End Namespace
