' A BACnet analog value resource is edited on this form, with the alarm low and high limit editors
' kept showing the same unit as the selected object unit. On load, a handler is hooked to the
' resource's object unit change event, and it is unhooked again on close. The alarms tab is either
' torn down or bound to the resource. After that, the limit unit text is refreshed once when the
' form is shown and again on each unit change, but only while the alarms tab still exists.
Imports Braretix.Gpl.Model
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet
''' <summary>
''' Implementation form for editing the configuration of an analog value resource element.
''' </summary>
Partial Public Class AnalogValueConfiguration
    Inherits BacnetResourceConfiguration

    Private Sub HardwareOutputConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim analogValueResource As Model.Configuration.Bacnet.BacnetAnalogValueResource

        'setup the help file
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        'Register for property changed
        AddHandler CType(Me.Resource, Model.Configuration.Bacnet.BacnetAnalogValueResource).ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged

        analogValueResource = Me.Resource


        ' The alarms tab is removed if either the device platform lacks "Alarms" support or the
        ' resource has no priority table.
        If Not Me.Application.DevicePlatform.SupportsRequirement("Alarms") OrElse Not analogValueResource.HasPriorityTable() Then
            Dim alarmTab As TabPage = Me.tabAnalogValue.TabPages("tabpAlarms")
            If Not alarmTab Is Nothing Then
                ' Disposing a child control takes it out of the tab's Controls collection, so
                ' counting down keeps the remaining indices valid.
                For i As Integer = alarmTab.Controls.Count - 1 To 0 Step -1
                    alarmTab.Controls(i).Dispose()
                Next i
                alarmTab.Controls.Clear()
                Me.tabAnalogValue.TabPages.RemoveByKey("tabpAlarms")
                alarmTab.Dispose()
            End If
        Else
            Me.ObjectPanel1.ObjectToBind = analogValueResource
            Me.AnalogValueAlarmConfigurator1.Application = Me.Application
        End If

        'If resource has no priority table, display the "relinquish default"
        If Not analogValueResource.HasPriorityTable Then
            Me.NumericPropertyEditor1.PropertyName = "Initial value:"
        End If

    End Sub

    Private Sub HardwareOutputConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Without this, the resource's event would keep a reference to the closed form and keep
        ' calling it.
        RemoveHandler CType(Me.Resource, Model.Configuration.Bacnet.BacnetAnalogValueResource).ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
    End Sub

    Private Sub HardwareOutputConfiguration_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Shown follows Load, so the limit editors get the current unit before any user change.
        OnObjectUnitChanged()
    End Sub

    Private Sub OnObjectUnitChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        OnObjectUnitChanged()
    End Sub

    ''' <summary>
    ''' Handles the unit change
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnObjectUnitChanged()

        Dim unitname As String

        'if analog value resource has priority table
        If Me.tabAnalogValue.TabPages("tabpAlarms") IsNot Nothing Then

            ' A missing unit or no_units gives a single space, so the limit editors show no unit
            ' text.
            If peObjectUnit.SelectedUnit Is Nothing OrElse peObjectUnit.SelectedUnit.Id = Network.Data.Units.EngineeringUnits.no_units Then
                unitname = " "
            Else
                unitname = peObjectUnit.SelectedUnit.ShortName
            End If

            AnalogValueAlarmConfigurator1.npeLowLimit.CustomUnits = unitname
            AnalogValueAlarmConfigurator1.npeHighLimit.CustomUnits = unitname
        End If

    End Sub

End Class
End Namespace
