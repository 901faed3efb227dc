' Connects a device's message tag to the network interface's "msg_in" message tag through LNS and
' creates a message monitor point, so that updates for this object can be monitored.
' StartMonitoring looks up the tag on the device and skips all setup if the object server already
' has this object registered. Otherwise it adds the target, connects, registers with the object
' server to get a key, and adds and enables a monitor point under that key. StopMonitoring
' unregisters first and disables the point only when the object server reports that the object was
' registered. Received updates arrive through NotifyMessageTagUpdateReceived and are raised by the
' base class.
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime


Namespace Lon.Lns
    Public Class LnsMessageTagMonitor

        Inherits MessageTagMonitor
        Implements ILnsMonitorable

#Region "Fields"

        ''' <summary>
        ''' Only written through the MonitoringKey setter; StopMonitoring reads it to look up the
        ''' monitor point.
        ''' </summary>
        Private m_MonitoringKey As String

#End Region

#Region "Properties"

        Friend Property MonitoringKey() As String Implements ILnsMonitorable.MonitoringKey
            Get
                Return m_MonitoringKey
            End Get
            Set(ByVal value As String)
                m_MonitoringKey = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Sub New(ByVal device As LnsDevice, ByVal messageTagName As String, ByVal messageCode As Integer)
            MyBase.New(device, messageTagName, messageCode)
        End Sub

        Public Overrides Sub StartMonitoring()
            Dim monitorable As Echelon.LNS.Interop.LcaMessageTag
            Try
                ' A COM failure while looking up the tag by name is rethrown as an
                ' ArgumentException, with the tag name as the parameter name and the COM error as
                ' the inner exception.
                monitorable = CType(Me.Device, LnsDevice).LnsInteropDevice.Interface.MessageTags(Me.MessageTagName)
            Catch oEx As Runtime.InteropServices.COMException
                Throw New ArgumentException("Error while getting message tag object. See InnerException for details.", Me.MessageTagName, oEx)
            End Try

            ' A registered object already has its monitor point, so returning here avoids adding a
            ' second target and a second point.
            If CType(device.ObjectServer, LnsObjectServer).IsMonitorObjectRegistered(Me) Then
                Exit Sub
            End If

            Dim monSet As Echelon.LNS.Interop.LcaMonitorSet = CType(Me.Device.Network, LnsNetwork).LnsInteropSessionMonitorSet
            Try
                Dim newTarget As Echelon.LNS.Interop.LcaMessageTag = CType(Me.Device.Network, LnsNetwork).LnsInteropVni.Interface.MessageTags.Item("msg_in")
                monitorable.AddTarget(newTarget)
                monitorable.Connect()
                ' Registration happens before the point is added, because the key it returns names
                ' the monitor point and is stored in its Tag.
                Dim monitorKey As String = CType(device.ObjectServer, LnsObjectServer).RegisterMonitoredObject(Me)
                Dim monitorpoint As Echelon.LNS.Interop.LcaMsgMonitorPoint = monSet.MsgMonitorPoints.Add(monitorKey, CType(Me.Device, LnsDevice).LnsInteropDevice, Nothing)
                monitorpoint.Tag = monitorKey
                monitorpoint.Enable()

            Catch ex As Exception
                ' On any failure the registration is rolled back and the error is logged before it
                ' is rethrown.
                CType(device.ObjectServer, LnsObjectServer).UnregisterMonitoredObject(Me)
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            Finally
                ' The session monitor set is re-enabled whether or not setup succeeded.
                monSet.Enable(True)
            End Try
        End Sub

        Public Overrides Sub StopMonitoring()
            Dim key As String = Me.m_MonitoringKey

            ' A False result means the object was not registered, so there is no monitor point to
            ' look up.
            If Not CType(device.ObjectServer, LnsObjectServer).UnregisterMonitoredObject(Me) Then
                Exit Sub
            End If

            Dim monSet As Echelon.LNS.Interop.LcaMonitorSet = CType(Me.Device.Network, LnsNetwork).LnsInteropSessionMonitorSet
            ' Any failure while finding or disabling the point is swallowed, so stopping never
            ' throws from this block.
            Try
                Dim monPoint As Echelon.LNS.Interop.LcaMsgMonitorPoint = monSet.MsgMonitorPoints.Item(key)
                monPoint.Disable()
            Catch ex As Exception
                ' do nothing
            End Try
        End Sub

        ''' <summary>
        ''' Both overrides are empty, so message codes cause no extra LNS calls in this class.
        ''' </summary>
        Protected Overrides Sub InternalRegisterMessageCode(ByVal code As Integer)
        End Sub

        Protected Overrides Sub InternalUnRegisterMessageCode(ByVal code As Integer)
        End Sub

        ''' <summary>
        ''' Forwards to OnUpdateReceived so that base-class subscribers receive the update.
        ''' </summary>
        Friend Sub NotifyMessageTagUpdateReceived(ByVal e As MessageTagUpdateReceivedEventArgs)
            OnUpdateReceived(e)
        End Sub

#End Region

    End Class
End Namespace
