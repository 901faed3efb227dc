' Names one network variable by its owning device and its index on that device, with both values
' fixed at construction.
Namespace Lon
    Public Class NetworkVariableIdentifier
        Private m_Device As LonDevice
        Private m_NetworkVariableIndex As Integer

        Public ReadOnly Property Device() As LonDevice
            Get
                Return m_Device
            End Get
        End Property

        Public ReadOnly Property NetworkVariableIndex() As Integer
            Get
                Return m_NetworkVariableIndex
            End Get
        End Property

        Public Sub New(ByVal device As LonDevice, ByVal networkVariableIndex As Integer)
            m_Device = device
            m_NetworkVariableIndex = networkVariableIndex
        End Sub
    End Class
End Namespace
