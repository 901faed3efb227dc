Imports Braretix.Network.Data

Namespace Configuration.Common

''' <summary>
''' The configuration processing types found for devices, kept by device. Without a maximum size
''' the cache grows without bound; with one, adding past it forgets the oldest entry first.
''' Callers lock <see cref="LockObject"/> around their use.
''' </summary>
Public Class DeviceConfigurationProcessingTypeCache

    Private ReadOnly m_Entries As New Dictionary(Of IDevice, DeviceConfigurationProcessingType)
    Private ReadOnly m_Order As New LinkedList(Of IDevice)
    Private m_MaxSize As Integer = Integer.MaxValue

    Public ReadOnly Property LockObject As Object = New Object()

    Public Sub SetMaxSize(ByVal maxSize As Integer)
        m_MaxSize = maxSize
        While m_Order.Count > m_MaxSize
            RemoveDeviceEntry(m_Order.First.Value)
        End While
    End Sub

    Public Function TryGetDeviceProcessingType(ByVal device As IDevice, ByRef processingType As DeviceConfigurationProcessingType) As Boolean
        Return m_Entries.TryGetValue(device, processingType)
    End Function

    ''' <summary>
    ''' Adds or replaces the entry of a device; a replaced entry counts as the newest.
    ''' </summary>
    Public Sub AddDeviceEntry(ByVal device As IDevice, ByVal processingType As DeviceConfigurationProcessingType)
        RemoveDeviceEntry(device)
        While m_Order.Count > 0 AndAlso m_Order.Count >= m_MaxSize
            RemoveDeviceEntry(m_Order.First.Value)
        End While
        m_Entries.Add(device, processingType)
        m_Order.AddLast(device)
    End Sub

    Public Function RemoveDeviceEntry(ByVal device As IDevice) As Boolean
        If Not m_Entries.Remove(device) Then Return False
        m_Order.Remove(device)
        Return True
    End Function

    Public Sub Clear()
        m_Entries.Clear()
        m_Order.Clear()
    End Sub

End Class
End Namespace
