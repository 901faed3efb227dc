Imports NLog
Namespace Logging
Public NotInheritable Class LoggerNameProvider


    ''' <summary>
    ''' The private constructor means this class is only used through its Shared members.
    ''' </summary>
    Private Sub New()

    End Sub
    Private Shared _AsemblyLogginName = "Win"


    ''' <summary>
    ''' Logger name for resource access object tracking
    ''' </summary>
    ''' <value>Sting at Win.ResourceAccessManager</value>
    ''' <returns>Sting at Win.ResourceAccessManager</returns>
    ''' <remarks>Use 'Win.ResourceAccessManager' for the log source field filter in the log viewer</remarks>
    Public Shared ReadOnly Property ResourceAccessManager() As String
        Get
            ' Yields "Win.ResourceAccessManager", which log-viewer source filters must match
            ' exactly.
            Return _AsemblyLogginName & ".ResourceAccessManager"
        End Get
    End Property


End Class
End Namespace
