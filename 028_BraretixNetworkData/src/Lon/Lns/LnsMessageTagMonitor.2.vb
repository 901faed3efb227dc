' Watches one message tag of an LNS device and raises its updates on the thread that owns the
' object server. StartMonitoring connects the device's tag to the "msg_in" tag of the network's
' VNI interface. It then registers this monitor with LnsObjectServer to get a key, and creates and
' enables a session message monitor point named and tagged with that key. The object server uses
' the key to route incoming monitor point events back to NotifyMessageTagUpdateReceived.
' StopMonitoring unregisters the key and disables the matching monitor point.
Imports Braretix.Shared.Runtime
Imports Echelon.LNS.Interop
Imports System.Runtime.InteropServices

Namespace Lon.Lns
    Public Class LnsMessageTagMonitor
        Inherits MessageTagMonitor
        Implements ILnsMonitorable

        ' Members
        Private m_MonitoringKey As String

        ' Properties
        Public Shadows ReadOnly Property Device() As LnsDevice
            Get
                ' The base Device narrowed to LnsDevice. The constructor accepts only an
                ' LnsDevice, so the cast holds.
                Return CType(MyBase.Device, LnsDevice)
            End Get
        End Property

        ''' <summary>
        ''' Holds the key issued by LnsObjectServer.RegisterMonitoredObject. The server sets it on
        ''' registration and resets it to an empty string on unregistration, and an empty key means
        ''' not registered.
        ''' </summary>
        Friend Property MonitoringKey() As String Implements ILnsMonitorable.MonitoringKey
            Get
                Return m_MonitoringKey
            End Get
            Set(ByVal value As String)
                m_MonitoringKey = value
            End Set
        End Property

        ' Constructors
        Public Sub New(ByVal device As LnsDevice, ByVal messageTagName As String, ByVal messageCode As Integer)
            MyBase.New(device, messageTagName, messageCode)
        End Sub


        ' Methods
        Public Overrides Sub StartMonitoring()
            Dim lnsMessageTag As LcaMessageTag
            ' A COM failure while looking up the tag by MessageTagName is rethrown as an
            ' ArgumentException that wraps the original error, before any registration happens.
            Try
                ' Get the lns2 message tage
                lnsMessageTag = CType(Device.LnsInteropDevice.Interface.MessageTags(MessageTagName), LcaMessageTag)
            Catch e As COMException
                ' Message tag name probably invalid
                Throw New ArgumentException("Error while getting message tag object. See InnerException for details.", MessageTagName, e)
            End Try

            ' Set-up runs only when this monitor has no registered key, so calling StartMonitoring
            ' a second time leaves the existing monitor point as it is.
            If CType(Device.ObjectServer, LnsObjectServer).IsMonitorObjectRegistered(Me) = False Then
                ' Get Lns setting to enable and disable the monitor set collection
                Dim SessionMonitorSet As LcaMonitorSet = CType(Device.Network, LnsNetwork).LnsInteropSessionMonitorSet
                Try
                    ' Create the monitor set.
                    Dim messageTag2 As LcaMessageTag = CType(CType(Device.Network, LnsNetwork).LnsInteropVni.Interface.MessageTags.Item("msg_in"), LcaMessageTag)
                    lnsMessageTag.AddTarget(messageTag2)
                    lnsMessageTag.Connect()

                    ' Register the monitored object.
                    Dim key As String = CType(Device.ObjectServer, LnsObjectServer).RegisterMonitoredObject(Me)

                    ' The monitor point is named with the registration key. The server's update
                    ' handler reads that name back and looks it up in MonitoredObjects, which is
                    ' how updates reach this instance.
                    Dim lnsMsgMonitorPoint As LcaMsgMonitorPoint = CType(SessionMonitorSet.MsgMonitorPoints.Add(key, Device.LnsInteropDevice, Nothing), LcaMsgMonitorPoint)
                    ' Set the tag
                    lnsMsgMonitorPoint.Tag = key

                    ' Enable the monitor point.
                    lnsMsgMonitorPoint.Enable()
                Catch ex As Exception
                    ' Reset monitoring flags.
                    CType(Device.ObjectServer, LnsObjectServer).UnregisterMonitoredObject(Me)
                    ' Registration has already been undone by this point, so a later
                    ' StartMonitoring retries the whole set-up. The error is then logged and
                    ' rethrown.
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                Finally
                    ' Runs after success and after failure, so the session monitor set is enabled
                    ' whenever set-up was attempted.
                    SessionMonitorSet.Enable(True)
                End Try
            End If
        End Sub

        Public Overrides Sub StopMonitoring()
            ' The key is read first because UnregisterMonitoredObject clears MonitoringKey to an
            ' empty string.
            Dim key As String = m_MonitoringKey

            Dim fireEvent As Boolean = CType(Device.ObjectServer, LnsObjectServer).UnregisterMonitoredObject(Me)

            ' Only a monitor that was actually registered has a monitor point to disable. Errors
            ' while disabling it are ignored.
            If fireEvent Then
                Dim SessionMonitorSet As LcaMonitorSet = CType(Device.Network, LnsNetwork).LnsInteropSessionMonitorSet
                Try
                    CType(SessionMonitorSet.MsgMonitorPoints.Item(key), LcaMsgMonitorPoint).Disable()
                Catch ex As Exception

                End Try
            End If
        End Sub

        Protected Overrides Sub InternalRegisterMessageCode(ByVal code As Integer)

        End Sub

        Protected Overrides Sub InternalUnRegisterMessageCode(ByVal code As Integer)

        End Sub

        ''' <summary>
        ''' Called by LnsObjectServer with the event args it built. If the synchronizer says a
        ''' thread switch is needed, OnUpdateReceived is run through its Invoke; otherwise
        ''' OnUpdateReceived is raised directly.
        ''' </summary>
        Friend Sub NotifyMessageTagUpdateReceived(ByVal e As MessageTagUpdateReceivedEventArgs)
            ' Because this monitor is fired in a COM thread we need to ensure that
            ' it runs on the same thread as the WindowsForm that was used to load
            ' the object server.
            If Device.ObjectServer.Synchronizer IsNot Nothing AndAlso Device.ObjectServer.Synchronizer.InvokeRequired Then
                Device.ObjectServer.Synchronizer.Invoke(Sub(arg As Object) Me.OnUpdateReceived(CType(arg, MessageTagUpdateReceivedEventArgs)), New Object() {e})
            Else
                OnUpdateReceived(e)
            End If
        End Sub

    End Class
End Namespace
