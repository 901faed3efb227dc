Namespace Configuration.Synchronization.IP.NLight
''' <summary>
''' This class represents the option used when doing the nLight synchronization.
''' </summary>
Public Class NLightConfigurationSynchronizerOptions
#Region "Properties"

   ''' <summary>
   ''' Defaults to False, so mappings are rewritten only when a caller sets it.
   ''' </summary>
   Public Property UpdateIdentifiers As Boolean

#End Region

End Class
End Namespace
