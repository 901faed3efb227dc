Namespace Utils

    ''' <summary>
    ''' The Scheduler's logger names, "Scheduler." plus the layer: the data model or the user interface.
    ''' </summary>
    Public NotInheritable Class LoggerNameProvider

        Private Shared _AsemblyLogginName As Object = "Scheduler"

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Model() As String
            Get
                Return _AsemblyLogginName & ".Model"
            End Get
        End Property

        Public Shared ReadOnly Property UI() As String
            Get
                Return _AsemblyLogginName & ".UI"
            End Get
        End Property
    End Class
End Namespace
