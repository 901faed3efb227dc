' Binds a PID resource and its control to the application. It reads PID data, overrides the
' setpoint, or returns the setpoint to automatic.
Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms
Public Interface IPidControlHelper
    ReadOnly Property Application As GplApplication
    ReadOnly Property Control As Control
    ReadOnly Property PidResource As AdvancedConfigurableResource
    Function ReadData() As PidData
    Sub OverrideSetpoint(ByVal value As Single)
    Sub ReturnSetpointToAuto()
End Interface
End Namespace
