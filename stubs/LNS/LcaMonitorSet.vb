' Stand-in for the Echelon LNS object server COM library (Echelon.LNS.Interop), which can't be had here:
' monitor sets and points. An enabled network variable point reports its value when enabled and on each change.
Imports System.Runtime.InteropServices

Namespace Echelon.LNS.Interop

    Public Class LcaNvMonitorOptions
        ''' <summary>
        ''' None of these options is ever read in this stub, so it never polls: a point reports only
        ''' when it or its set is enabled and when its variable changes. The library polls at this
        ''' interval.
        ''' </summary>
        Public Property PollInterval As Integer
        Public Property Priority As Boolean
        Public Property ReportByException As Short
        Public Property Retries As Short
        Public Property ServiceType As Short
        Public Property SuppressPollingIfBound As Short
    End Class

    Public Class LcaMsgMonitorOptions
        Inherits LcaNvMonitorOptions

        Public Property FilterBySource As Boolean
    End Class

    Public Class LcaMonitorSet
        Inherits LcaObject

        Private Shared ReadOnly s_EnabledSets As New List(Of LcaMonitorSet)

        Public ReadOnly Property NvMonitorPoints As New LcaNvMonitorPoints
        Public ReadOnly Property MsgMonitorPoints As New LcaMsgMonitorPoints
        Public Property NvOptions As New LcaNvMonitorOptions
        Public Property MsgOptions As New LcaMsgMonitorOptions
        Public ReadOnly Property IsEnabled As Boolean

        Public Sub New()
            NvMonitorPoints.Parent = Me
            MsgMonitorPoints.Parent = Me
        End Sub

        Public Sub Enable(enabled As Boolean)
            _IsEnabled = enabled
            SyncLock s_EnabledSets
                s_EnabledSets.Remove(Me)
                If enabled Then s_EnabledSets.Add(Me)
            End SyncLock
            If enabled Then
                For Each point As LcaNvMonitorPoint In NvMonitorPoints
                    If point.IsEnabled Then point.Report()
                Next
            End If
        End Sub

        Friend Shared Sub NotifyNvChanged(nv As LcaNetworkVariable)
            Dim sets As LcaMonitorSet()
            SyncLock s_EnabledSets
                sets = s_EnabledSets.ToArray()
            End SyncLock
            For Each monitorSet As LcaMonitorSet In sets
                For Each point As LcaNvMonitorPoint In monitorSet.NvMonitorPoints
                    If point.IsEnabled AndAlso point.Variable Is nv Then point.Report()
                Next
            Next
        End Sub
    End Class

    Public Class LcaNvMonitorPoint
        Inherits LcaObject

        Friend Variable As LcaNetworkVariable
        Friend ReadOnly Property IsEnabled As Boolean

        Public Property Tag As Object
        Public Property CurrentOptions As Object = New LcaNvMonitorOptions

        Public ReadOnly Property _Name As String
            Get
                Return Name
            End Get
        End Property

        Public Sub Enable(Optional reportNow As Boolean = False)
            _IsEnabled = True
            If CType(CType(Parent, LcaNvMonitorPoints).Parent, LcaMonitorSet).IsEnabled Then Report()
        End Sub

        Public Sub Disable()
            _IsEnabled = False
        End Sub

        Friend Sub Report()
            If LcaObjectServer.Current IsNot Nothing Then LcaObjectServer.Current.RaiseNvUpdate(Me, Variable.GetDataPoint(0))
        End Sub
    End Class

    Public Class LcaNvMonitorPoints
        Inherits LcaCollection(Of LcaNvMonitorPoint)

        Public Function Add(name As String, networkVariable As Object, options As Object) As LcaNvMonitorPoint
            Return Append(New LcaNvMonitorPoint With {.Name = name, .Variable = CType(networkVariable, LcaNetworkVariable)})
        End Function
    End Class

    ''' <summary>A message point of a device: sends explicit messages and receives the device's messages.</summary>
    Public Class LcaMsgMonitorPoint
        Inherits LcaObject

        Friend Device As LcaAppDevice
        Friend ReadOnly Property IsEnabled As Boolean

        Public Property Tag As Object
        Public Property CurrentOptions As Object = New LcaMsgMonitorOptions
        Public ReadOnly Property RequestDataPoint As New LcaDataPoint(Nothing, Nothing)
        Public ReadOnly Property OutputDataPoint As New LcaDataPoint(Nothing, Nothing)

        Public ReadOnly Property _Name As String
            Get
                Return Name
            End Get
        End Property

        ''' <summary>
        ''' Enabling only sets a flag. No code in these stubs raises OnMsgMonitorPointUpdateEvent,
        ''' so an enabled message point never reports incoming messages, whereas the library
        ''' delivers a device's messages through that event.
        ''' </summary>
        Public Sub Enable(Optional reportNow As Boolean = False)
            _IsEnabled = True
        End Sub

        Public Sub Disable()
            _IsEnabled = False
        End Sub

        ''' <summary>
        ''' The in-memory devices run no application: a request gets the response its device's Message element of that code and
        ''' request gives (as the COM library hands it: a one-based array one element longer than the response's data), else none.
        ''' </summary>
        Public Function SendMsgWait(request As Object) As LcaDataPoint
            Dim point As LcaDataPoint = CType(request, LcaDataPoint)
            Dim data As Byte() = LcaDataPoint.FromComArray(point.RawValue)
            For Each message As Tuple(Of Integer, Byte(), Byte()) In Device.Messages
                If message.Item1 = point.MessageCode AndAlso data.Take(message.Item2.Length).SequenceEqual(message.Item2) Then
                    Dim response As New LcaDataPoint(Nothing, Nothing) With {.MessageCode = point.MessageCode}
                    response.RawValue = LcaDataPoint.ToComArray(message.Item3.Concat(New Byte() {0}).ToArray())
                    Return response
                End If
            Next
            Throw New COMException("The device '" & Device.Name & "' did not respond.", &H80040000 Or 4141)
        End Function
    End Class

    Public Class LcaMsgMonitorPoints
        Inherits LcaCollection(Of LcaMsgMonitorPoint)

        Public Function Add(name As String, device As Object, options As Object) As LcaMsgMonitorPoint
            Return Append(New LcaMsgMonitorPoint With {.Name = name, .Device = CType(device, LcaAppDevice)})
        End Function
    End Class

End Namespace
