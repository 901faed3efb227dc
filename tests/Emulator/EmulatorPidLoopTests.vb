Imports Braretix.Emulator.Device.Configuration.Common

''' <summary>The device emulator's PID loop (014 PidLoopCore), as its PID resources run it.</summary>
Public Class EmulatorPidLoopTests

    Private Shared Function OutputFor(action As Single, input As Single, setpoint As Single) As Single
        Dim loopCore As New PidLoopCore()
        loopCore.SetValue(PropertyType.Action, action)
        loopCore.SetValue(PropertyType.ControlledVariableValue, input)
        loopCore.SetValue(PropertyType.Setpoint, setpoint)
        Return loopCore.GetValue(PropertyType.PresentValue)
    End Function

    <Fact>
    Public Sub PidLoopOutputSaturatesByTheErrorAndTheAction()
        ' 5 above the setpoint with the default 4 proportional band: a direct loop drives fully, a reverse one not at all
        Assert.Equal(100.0F, OutputFor(0, 25, 20))
        Assert.Equal(0.0F, OutputFor(1, 25, 20))
        Assert.Equal(100.0F, OutputFor(1, 15, 20))
    End Sub

End Class
