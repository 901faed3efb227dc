Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default]

Namespace Model.Configuration.IP.SmartSense.Compilation.Default

   Partial Public Class SmartSenseCompilationSimpleBLEProfileBuilder

      ''' <summary>
      ''' Builds the schedules configuration of the profile. The simple profile's configuration
      ''' service holds no schedules characteristic (global, light groups, sunblind groups and
      ''' custom actions only): the schedule setpoints reach the device through the value registers
      ''' that BuildProfileGlobalLiveData points at, so there is nothing to add here.
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileSchedulesConfiguration(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
      End Sub

   End Class

End Namespace
