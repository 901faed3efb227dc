' Sets up the editor for a BACnet binary value resource when it loads: it drops the Alarms tab
' unless the platform supports alarms and the resource has a priority table, and it relabels the
' default value when there is no priority table. It then runs an enumeration editor helper in
' binary mode, keeps it in a field and disposes of it along with the control.
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.Bacnet
Public Partial Class BinaryValueConfiguration


#Region "Fields"
    ''' <summary>
    ''' Stays Nothing if Load never ran, which is why OnDisposed checks it before disposing.
    ''' </summary>
    Private m_EnumHelper As BacnetEnumerationEditorHelper
#End Region

#Region "Methods"
    Private Sub BinaryValueConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        ' CType throws InvalidCastException here if Resource is some other resource type.
        Dim bacnetBinaryValueResource As BacnetBinaryValueResource = CType(Me.Resource, BacnetBinaryValueResource)

        'Manage existence of bacnet alarm sub configurator tab,
        'Alarms tab shall not be displayed if priority table is not activated
        If Not Application.DevicePlatform.SupportsRequirement("Alarms") OrElse _
                    Not bacnetBinaryValueResource.HasPriorityTable Then
            Dim tmpTabPage As TabPage = tabBinaryValue.TabPages("tabpAlarms")
            If Not tmpTabPage Is Nothing Then
                ' Runs backwards because disposing a child removes it from Controls, so counting
                ' upwards would skip controls.
                For i As Integer = tmpTabPage.Controls.Count - 1 To 0 Step -1
                    tmpTabPage.Controls(i).Dispose()
                Next
                tmpTabPage.Controls.Clear()
                tabBinaryValue.TabPages.RemoveByKey("tabpAlarms")
            End If
        Else
            ' The alarm configurator gets the application only when its tab is kept.
            BinaryValueAlarmConfigurator1.Application = Me.Application
        End If

        If Not bacnetBinaryValueResource.HasPriorityTable Then
            epeDefaultValue.PropertyName = "Initial value:"
        End If

        m_EnumHelper = New BacnetEnumerationEditorHelper(Me.Application, _
                                                  CType(Me.Resource, IEnumerationResource), _
                                                  epeEnumeration, _
                                                  epeDefaultValue, _
                                                  lnkConfigure)

        m_EnumHelper.BinaryMode = True
        m_EnumHelper.Run()
    End Sub

    Protected Overrides Sub OnDisposed(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not m_EnumHelper Is Nothing Then
            m_EnumHelper.Dispose()
        End If


        MyBase.OnDisposed(sender, e)
    End Sub
#End Region

End Class
End Namespace
