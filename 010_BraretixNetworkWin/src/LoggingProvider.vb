Option Strict Off
Option Explicit On 
Option Infer Off

Imports NLog

''' <summary>
''' Implements a simplified and limited logging capabilities.
''' </summary>
Public Class LoggingProvider

  ''' <summary>
  ''' Concatenated below to the logger name "Network.Win.Default".
  ''' </summary>
  Private Shared _AssemblyLogginName As Object = "Network.Win"

  ''' <summary>
  ''' Provides common logging for <b>Network.Win.dll</b> assembly..
  ''' </summary>
  Friend Shared ReadOnly [Default] As Logger = LogManager.GetLogger(_AssemblyLogginName & ".Default")

End Class
