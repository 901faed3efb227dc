' Carries a device to the handlers of a state-change event, together with the state it had before
' and the state it has after the change. All three values are set once in the constructor and
' exposed only read-only.
Imports System.ComponentModel

Namespace Lon
Public Class DeviceStateChangedEventArgs
    Inherits EventArgs

    Private m_Device As LonDevice
    Private m_OldState As DeviceState
    Private m_NewState As DeviceState

    Public ReadOnly Property Device() As LonDevice
        Get
            Return m_Device
        End Get
    End Property

    Public ReadOnly Property OldState() As DeviceState
        Get
            Return m_OldState
        End Get
    End Property

    Public ReadOnly Property NewState() As DeviceState
        Get
            Return m_NewState
        End Get
    End Property

    ''' <summary>
    ''' Stores the arguments as given, including a device of Nothing.
    ''' </summary>
    Public Sub New(ByVal device As LonDevice, ByVal oldState As DeviceState, ByVal newState As DeviceState)
        Me.m_Device = device
        Me.m_OldState = oldState
        Me.m_NewState = newState
    End Sub

End Class
End Namespace
