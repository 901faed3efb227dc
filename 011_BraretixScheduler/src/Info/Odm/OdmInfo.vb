Namespace Info.Odm

    ''' <summary>
    ''' The Scheduler's own branding: the names that differ from the GPL designer's. Everything
    ''' else (company, device program ids, help on connecting) is read from Braretix.Gpl.Info.Odm.OdmInfo.
    ''' </summary>
    Public NotInheritable Class OdmInfo

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ProductName As String = "GPL Scheduler"
        Public Shared ReadOnly Property ExecutableName As String = "RALNEZO.Scheduler.exe"
        Public Shared ReadOnly Property ActiveXLauncherName As String = "Gpl.SchedulerPluginLauncher"
        Public Shared ReadOnly Property DeviceCommandName As String = "Edit Schedules"
        Public Shared ReadOnly Property HelpFileName As String = "Scheduler.chm"
    End Class
End Namespace
