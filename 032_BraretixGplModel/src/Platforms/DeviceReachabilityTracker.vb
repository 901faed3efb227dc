' Tracks whether one device is reachable and raises ReachabilityStateChanged when that state
' changes. Derived classes supply the start and stop hooks and the reachability test.
' StartTracking runs the start hook, marks tracking enabled, then forces one notification with the
' current state. RefreshReachabilityState evaluates under the lock only while tracking is enabled,
' and UpdateReachabilityState compares the result with the last recorded state so the event fires
' only on a change unless forced.
Imports Braretix.Network.Data

Namespace Platforms
	Public Class DeviceReachabilityStateChangedEventArgs
		Inherits EventArgs

#Region "Fields"
		Private _Device As IDevice
		Private _IsReachable As Boolean
#End Region

#Region "Properties"
		Public ReadOnly Property Device As IDevice
			Get
				Return _Device
			End Get
		End Property

		Public ReadOnly Property IsReachable As Boolean
			Get
				Return _IsReachable
			End Get
		End Property
#End Region

#Region "Constructors"
		Public Sub New(device As IDevice, IsReachable As Boolean)
			_Device = device
			_IsReachable = IsReachable
		End Sub
#End Region

	End Class

	Public MustInherit Class DeviceReachabilityTracker
		Implements IDisposable

#Region "Events"
		Public Event ReachabilityStateChanged(sender As Object, e As DeviceReachabilityStateChangedEventArgs)
#End Region

#Region "Fields"
		Private m_WasReachable As Boolean
		Private m_Device As IDevice
		Private m_IsTrackingEnabled As Boolean
#End Region

#Region "Properties"
		Public ReadOnly Property Device As IDevice
			Get
				Return m_Device
			End Get
		End Property

		Public ReadOnly Property IsTrackingEnabled As Boolean
			Get
				Return m_IsTrackingEnabled
			End Get
		End Property
#End Region

#Region "Constructors"
		Public Sub New(device As IDevice)
			Me.New(device, False)
		End Sub

		''' <summary>
		''' With start True, tracking begins inside this base constructor, so InternalStartTracking
		''' and EvaluateReachabilityState run before any derived constructor body.
		''' </summary>
		Public Sub New(device As IDevice, start As Boolean)
			m_Device = device
			If start = True Then
				StartTracking()
			End If

		End Sub
#End Region

#Region "IDisposable"
		''' <summary>
		''' Only stops tracking when it is on; event handlers stay attached.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			If IsTrackingEnabled = True Then
				StopTracking()
			End If
		End Sub
#End Region

#Region "Methods"
		Public MustOverride Sub InternalStartTracking()
		Public MustOverride Sub InternalStopTracking()
		Protected MustOverride Function EvaluateReachabilityState() As Boolean

		''' <summary>
		''' The forced refresh runs after the lock is released, so the first call always reports the
		''' current state, even when it equals the initial False of m_WasReachable.
		''' </summary>
		Public Sub StartTracking()
			SyncLock Me
				InternalStartTracking()
				m_IsTrackingEnabled = True
			End SyncLock
			RefreshReachabilityState(True)
		End Sub

		Public Sub StopTracking()
			SyncLock Me
				InternalStopTracking()
				m_IsTrackingEnabled = False
			End SyncLock
		End Sub

		''' <summary>
		''' Returns without evaluating or raising anything while tracking is disabled; forceUpdate
		''' True raises the event even when the state is unchanged.
		''' </summary>
		Protected Sub RefreshReachabilityState(forceUpdate As Boolean)
			Dim evalOk As Boolean
			SyncLock Me
				If (IsTrackingEnabled = False) Then
					Return
				End If
				evalOk = EvaluateReachabilityState()
			End SyncLock

			UpdateReachabilityState(evalOk, forceUpdate)
		End Sub

		''' <summary>
		''' Example: last state False, new state True, not forced: records True and raises the
		''' event; last True, new True, not forced: returns with no event.
		''' </summary>
		Private Sub UpdateReachabilityState(isReachable As Boolean, forceUpdate As Boolean)
			SyncLock Me
				If (forceUpdate = False AndAlso m_WasReachable = isReachable) Then
					Return
				End If
				m_WasReachable = isReachable
			End SyncLock

			' Raised outside the lock, so handlers run without holding it.
			OnReachabilityStateChanged(New DeviceReachabilityStateChangedEventArgs(Device, isReachable))
		End Sub

		Private Sub OnReachabilityStateChanged(e As DeviceReachabilityStateChangedEventArgs)
			RaiseEvent ReachabilityStateChanged(Me, e)
		End Sub
#End Region
	End Class
End Namespace
