Namespace Logging

    ''' <summary>
    ''' Names of the UI's loggers. Every name starts with "UI.", so one NLog rule on "UI.*" covers
    ''' all of them. Only shared members; the private constructor prevents instances.
    ''' </summary>
    Public NotInheritable Class LoggerNameProvider

        Private Sub New()
        End Sub

        Private Shared _AssemblyLoggingName As String = "UI"

        Public Shared ReadOnly Property GplApplication As String
            Get
                Return _AssemblyLoggingName + ".GplApplication"
            End Get
        End Property

        Public Shared ReadOnly Property XmlDrfBuilder As String
            Get
                Return _AssemblyLoggingName + ".XmlDrfBuilder"
            End Get
        End Property

        Public Shared ReadOnly Property UpgradeFirmware As String
            Get
                Return _AssemblyLoggingName + ".UpgradeFirmware"
            End Get
        End Property

        Public Shared ReadOnly Property ResourcesViewer As String
            Get
                Return _AssemblyLoggingName + ".ResourcesViewer"
            End Get
        End Property

    End Class

End Namespace
