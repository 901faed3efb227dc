' Builds the discovery logger name by appending ".Discovery" to the stored "MBus" prefix, giving
' "MBus.Discovery".
Namespace Logging.MBus

    Public NotInheritable Class LoggerNameProvider

        ' Support only one extension for now
        Private Shared _AsemblyLogginName As Object = "MBus"
        Private Sub New()

        End Sub

        Public Shared ReadOnly Property Discovery() As String
            Get
                Return _AsemblyLogginName & ".Discovery"
            End Get
        End Property
    End Class

End Namespace
