' Edits a BACnet multi-state value resource. On load it either removes the alarms tab or binds the
' alarm configurator, then hands the enumeration and default-value editors to a helper that is
' kept until the form is disposed. Changing the enumeration clears the alarm limits and value
' names.
Imports Braretix.Gpl.UI.Interfaces

Namespace UIPlatforms.Bacnet
Public Class MultiStateValueConfiguration
    Inherits BacnetResourceConfiguration

    Private Sub HardwareOutputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        Dim res As Model.Configuration.Bacnet.BacnetMultiStateValueResource = Me.Resource
        If Not Me.Application.DevicePlatform.SupportsRequirement("Alarms") OrElse Not res.HasPriorityTable Then
            ' The tab is dropped when the platform lacks "Alarms" or the resource has no priority
            ' table, and Item returns Nothing if the tab is already missing.
            Dim tab As TabPage = tabMultiStateValue.TabPages.Item("tabpAlarms")
            If tab IsNot Nothing Then
                ' Going backwards keeps the indexes valid if a disposed control leaves the
                ' collection.
                For i As Integer = tab.Controls.Count - 1 To 0 Step -1
                    tab.Controls(i).Dispose()
                Next
                tab.Controls.Clear()
                tabMultiStateValue.TabPages.RemoveByKey("tabpAlarms")
            End If
        Else
            'Register alarm control
            MultiStateValueAlarmConfigurator1.Resource = Me.Resource
            MultiStateValueAlarmConfigurator1.Application = Me.Application
        End If

        If Not res.HasPriorityTable Then
            'Write to the default value (i.e. Initial value)
            epeDefaultValue.PropertyName = "Initial value:"
        End If

        ' The helper is built after the property name is settled and kept so OnDisposed can
        ' release it.
        m_EnumHelper = New BacnetEnumerationEditorHelper(Me.Application, Me.Resource, Me.epeEnumeration, Me.epeDefaultValue, Me.lnkConfigure)
        m_EnumHelper.Run()

    End Sub

    Private m_EnumHelper As BacnetEnumerationEditorHelper

    Protected Overrides Sub OnDisposed(ByVal sender As Object, ByVal e As System.EventArgs)

        ' This is Nothing if the form is disposed before Load runs.
        If m_EnumHelper IsNot Nothing Then
            m_EnumHelper.Dispose()
        End If
        MyBase.OnDisposed(sender, e)

    End Sub

    Protected Overrides Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As Model.Configuration.ResourcePropertyChangedEventArgs)
        ' This is a reference comparison, so only an enumeration ID change triggers the reset, and
        ' limits and names chosen for the old enumeration are not kept.
        If e.Property Is DirectCast(Me.Resource, Gpl.Model.Configuration.Bacnet.BacnetMultiStateValueResource).EnumID Then
            DirectCast(Me.Resource, Gpl.Model.Configuration.Bacnet.BacnetMultiStateValueResource).AlarmParameters.LowLimit.Value = 0
            DirectCast(Me.Resource, Gpl.Model.Configuration.Bacnet.BacnetMultiStateValueResource).AlarmParameters.HighLimit.Value = 0
            DirectCast(Me.Resource, Gpl.Model.Configuration.Bacnet.BacnetMultiStateValueResource).FaultValueNames.Value = "No values"
            DirectCast(Me.Resource, Gpl.Model.Configuration.Bacnet.BacnetMultiStateValueResource).AlarmValueNames.Value = "No values"
        End If
    End Sub

End Class
End Namespace
