Namespace Lon.Lns

    ''' <summary>
    ''' Reads and writes the memory of an LNS device through its LNS application device object:
    ''' ReadMemory/WriteMemory take the addressing mode, the offset and the byte count; QuerySnvt
    ''' reads the self-identification data of a host-based device. The calls are late-bound, as the
    ''' rest of this namespace does with LNS objects.
    ''' </summary>
    Friend Class LnsDeviceMemory

        Private m_Device As LnsDevice

        Public Sub New(device As LnsDevice)
            m_Device = device
        End Sub

        Private ReadOnly Property LnsDevice As Object
            Get
                Return m_Device.LnsInteropDevice
            End Get
        End Property

        Public Function Read(mode As DeviceMemoryStructure, offset As Integer, count As Integer) As Byte()
            Return CType(LnsDevice.ReadMemory(CInt(mode), offset, count), Byte())
        End Function

        Public Function QuerySnvt(offset As Integer, count As Integer) As Byte()
            Return CType(LnsDevice.QuerySnvt(offset, count), Byte())
        End Function

        Public Sub Write(mode As DeviceMemoryStructure, offset As Integer, action As DeviceMemoryActions, ParamArray data() As Byte)
            LnsDevice.WriteMemory(CInt(mode), offset, data.Length, data, CInt(action))
        End Sub

    End Class

End Namespace
