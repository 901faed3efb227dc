' Carries one device's status change as event data: the constructor stores the device with its
' earlier and later status, and the three read-only properties return them.
Imports System
''' <summary>
''' Status transition for one device. All values are fixed at construction.
''' </summary>
Public Class DeviceStatusChangedEventArgs
	Inherits EventArgs
	Private m_Device As BacnetDevice
	Private m_OldStatus As DeviceStatus
	Private m_NewStatus As DeviceStatus

	Public ReadOnly Property Device() As BacnetDevice
		Get
			Return m_Device
		End Get
	End Property

	Public ReadOnly Property OldStatus() As DeviceStatus
		Get
			Return m_OldStatus
		End Get
	End Property

	Public ReadOnly Property NewStatus() As DeviceStatus
		Get
			Return m_NewStatus
		End Get
	End Property

	''' <summary>
	''' No check is made that device is non-null or that the two statuses differ, so handlers see
	''' exactly what the raiser passed.
	''' </summary>
	Public Sub New(ByVal device As BacnetDevice, ByVal oldStatus As DeviceStatus, ByVal newStatus As DeviceStatus)
		m_Device = device
		m_OldStatus = oldStatus
		m_NewStatus = newStatus
	End Sub
End Class
