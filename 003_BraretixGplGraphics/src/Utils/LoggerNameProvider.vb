' Builds NLog logger names for the graphic editor by adding a fixed suffix to one shared prefix,
' so all its loggers share a common root.
Namespace Utils
    ''' <summary>
    ''' Provides the logger names used by the graphic editor
    ''' </summary>
    Public NotInheritable Class LoggerNameProvider

        Private Shared _AsemblyLogginName = "ErrorManager:GraphicEditor"

        ''' <summary>
        ''' The private constructor stops instances being created, so only the shared properties are
        ''' used.
        ''' </summary>
        Private Sub New()

        End Sub
        Public Shared ReadOnly Property Edit As String
            Get
                Return _AsemblyLogginName & ".Edit"
            End Get
        End Property
        Public Shared ReadOnly Property Shape As String
            Get
                Return _AsemblyLogginName & ".Shape"
            End Get
        End Property

        Public Shared ReadOnly Property Link As String
            Get
                Return _AsemblyLogginName & ".Link"
            End Get
        End Property

        Public Shared ReadOnly Property Mouse As String
            Get
                Return _AsemblyLogginName & ".Mouse"
            End Get
        End Property

    End Class
End Namespace
