Namespace Logging
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Provides access to the various Loggers shared instances
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public NotInheritable Class LoggerNameProvider
        '//////////////////////////////////////////////////////////////////////////////// 
        '************************ PRIVATE/PROTECTED ATTRIBUTES
        Private Shared _AsemblyLogginName = "Network.Win"

        '************************ END PRIVATE/PROTECTED ATTRIBUTES
        '////////////////////////////////////////////////////////////////////////////////

        Private Sub New()

        End Sub
    End Class
End Namespace
