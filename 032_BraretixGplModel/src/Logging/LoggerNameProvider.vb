' Supplies logger names for this assembly's logging categories. Each name is formed by appending a
' suffix to the shared prefix Model, giving for example Model.Configuration or Model.Debugger.
Namespace Logging

    Public NotInheritable Class LoggerNameProvider

        ''' <summary>
        ''' The constructor is private, so names are read only through the shared properties.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Changing this prefix renames every logger name below, because each property concatenates
        ''' it on every read.
        ''' </summary>
        Private Shared _AsemblyLogginName As String = "Model"

        Public Shared ReadOnly Property Configuration As String
            Get
                Return _AsemblyLogginName + ".Configuration"
            End Get
        End Property

        Public Shared ReadOnly Property ResourceWriter As String
            Get
                Return _AsemblyLogginName + ".ResourceWriter"
            End Get
        End Property

        Public Shared ReadOnly Property Synchronization As String
            Get
                ' The suffix here is the short form Sync, not Synchronization.
                Return _AsemblyLogginName + ".Sync"
            End Get
        End Property

        Public Shared ReadOnly Property Platform As String
            Get
                Return _AsemblyLogginName + ".Platform"
            End Get
        End Property
        Public Shared ReadOnly Property UpgradeFirmware As String
            Get
                Return _AsemblyLogginName + ".UpgradeFirmware"
            End Get
        End Property

        Public Shared ReadOnly Property Debugger As String
            Get
                Return _AsemblyLogginName + ".Debugger"
            End Get
        End Property

        Public Shared ReadOnly Property Variables As String
            Get
                Return _AsemblyLogginName + ".Variables"
            End Get
        End Property
    End Class

End Namespace
