Imports NLog

''' <summary>
''' Implements a simplified and limited logging capabilities.
''' </summary>
Friend Class LoggingProvider

  ''' <summary>
  ''' Concatenated below to the logger names "Gpl.NLight.Default" and "Gpl.NLight.Import".
  ''' </summary>
  Private Shared _AssemblyLogginName As String = "Gpl.NLight"

  ''' <summary>
  ''' Provides common logging for the nLight assembly.
  ''' </summary>
  Friend Shared ReadOnly [Default] As Logger = LogManager.GetLogger(_AssemblyLogginName & ".Default")

  ''' <summary>
  ''' Logs the nLight imports from the device.
  ''' </summary>
  Friend Shared ReadOnly Import As Logger = LogManager.GetLogger(_AssemblyLogginName & ".Import")

End Class
