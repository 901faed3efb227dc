' Holds one sample of a PID loop: its input, setpoint and output. The monitoring form plots these
' three values side by side.
Namespace UIPlatforms
    Public Class PidData
        Public Property Input As Single
        Public Property Setpoint As Single
        Public Property Output As Single

        Public Sub New(ByVal input As Single, ByVal setpoint As Single, ByVal output As Single)
            Me.Input = input
            Me.Setpoint = setpoint
            Me.Output = output
        End Sub
    End Class
End Namespace
