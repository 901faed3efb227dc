Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet
''' <summary>
'''  Keeps the configuration processing type found for each device. Without a maximum size the
'''  cache is unbounded; with one, adding past it forgets the device added first.
''' </summary>
Public Class DeviceConfigurationProcessingTypeCache

    Private ReadOnly m_LockObject As New Object()
    Private ReadOnly m_Entries As New Dictionary(Of IDevice, DeviceConfigurationProcessingType)
    Private ReadOnly m_Order As New LinkedList(Of IDevice)
    Private m_MaxSize As Integer = -1

    Public ReadOnly Property LockObject As Object
        Get
            Return m_LockObject
        End Get
    End Property

    Public Sub SetMaxSize(ByVal maxSize As Integer)
        SyncLock m_LockObject
            m_MaxSize = maxSize
            TrimToMaxSize()
        End SyncLock
    End Sub

    Public Function TryGetDeviceProcessingType(ByVal device As IDevice, ByRef processingType As DeviceConfigurationProcessingType) As Boolean
        SyncLock m_LockObject
            Return m_Entries.TryGetValue(device, processingType)
        End SyncLock
    End Function

    Public Sub AddDeviceEntry(ByVal device As IDevice, ByVal processingType As DeviceConfigurationProcessingType)
        SyncLock m_LockObject
            If m_Entries.ContainsKey(device) Then
                m_Order.Remove(device)
            End If
            m_Entries(device) = processingType
            m_Order.AddLast(device)
            TrimToMaxSize()
        End SyncLock
    End Sub

    Public Function RemoveDeviceEntry(ByVal device As IDevice) As Boolean
        SyncLock m_LockObject
            m_Order.Remove(device)
            Return m_Entries.Remove(device)
        End SyncLock
    End Function

    Public Sub Clear()
        SyncLock m_LockObject
            m_Entries.Clear()
            m_Order.Clear()
        End SyncLock
    End Sub

    Private Sub TrimToMaxSize()
        While m_MaxSize >= 0 AndAlso m_Order.Count > m_MaxSize
            m_Entries.Remove(m_Order.First.Value)
            m_Order.RemoveFirst()
        End While
    End Sub

End Class
End Namespace
