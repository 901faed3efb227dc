' Stand-in for the Echelon LNS object server COM library (Echelon.LNS.Interop), which can't be had here:
' an in-memory LNS object server. Open loads its networks from an XML database file (see LnsStandInDatabase).
Imports System.Runtime.InteropServices

Namespace Echelon.LNS.Interop

    Public Class LcaObjectServer
        Inherits LcaObject

        Private m_IsOpen As Boolean
        Private ReadOnly m_Networks As New LcaCollection(Of LcaNetwork)
        Private ReadOnly m_NetworkInterfaces As New LcaCollection(Of LcaNetworkInterface)
        Private ReadOnly m_Extensions As New LcaExtensions
        Private ReadOnly m_ComponentApps As New LcaComponentApps

        Public Sub New()
            m_ComponentApps.Parent = Me
        End Sub

        ''' <summary>The open server that raises the monitor and management mode events.</summary>
        Friend Shared Property Current As LcaObjectServer

        Public Event OnNvMonitorPointUpdateEvent(NvMonitorPoint As Object, DataPoint As Object, SrcAddr As Object)
        Public Event OnMsgMonitorPointUpdateEvent(MsgMonitorPoint As Object, UpdateType As Short, InputDp As Object, OutputDp As Object, Src As Object)
        Public Event OnSystemMgmtModeChangeEvent(NetworkHandle As Integer, SystemHandle As Integer, newMgmtMode As Short)

        Public Property Flags As Integer
        Public Property RemoteFlag As Boolean
        Public Property SingleUserMode As Boolean
        Public Property ActiveRemoteNI As LcaNetworkInterface

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return m_IsOpen
            End Get
        End Property

        Public ReadOnly Property Version As String
            Get
                ' Always gives this fixed text, whereas the library reports the version of the
                ' object server that is installed.
                Return "3.20"
            End Get
        End Property

        Public ReadOnly Property Networks As LcaCollection(Of LcaNetwork)
            Get
                CheckOpen()
                Return m_Networks
            End Get
        End Property

        Public ReadOnly Property NetworkInterfaces As LcaCollection(Of LcaNetworkInterface)
            Get
                CheckOpen()
                Return m_NetworkInterfaces
            End Get
        End Property

        Public ReadOnly Property Extensions As LcaExtensions
            Get
                Return m_Extensions
            End Get
        End Property

        Public ReadOnly Property ComponentApps As LcaComponentApps
            Get
                Return m_ComponentApps
            End Get
        End Property

        Public Sub Open()
            If m_IsOpen Then Return
            LnsStandInDatabase.Load(LnsStandInDatabase.DatabasePath, m_Networks, m_NetworkInterfaces)
            m_IsOpen = True
            Current = Me
        End Sub

        Public Sub Close()
            m_IsOpen = False
            If Current Is Me Then Current = Nothing
        End Sub

        Private Sub CheckOpen()
            If Not m_IsOpen Then Throw New COMException("The object server is not open.", &H80040000 Or 4002)
        End Sub

        Friend Sub RaiseNvUpdate(point As LcaNvMonitorPoint, dataPoint As LcaDataPoint)
            RaiseEvent OnNvMonitorPointUpdateEvent(point, dataPoint, Nothing)
        End Sub

        Friend Sub RaiseMgmtModeChange(network As LcaNetwork, system As LcaSystem)
            RaiseEvent OnSystemMgmtModeChangeEvent(network.Handle, system.Handle, system.MgmtMode)
        End Sub
    End Class

    Public Class LcaNetworkInterface
        Inherits LcaObject
    End Class

    Public Class LcaNetworkServiceDevice
        Inherits LcaObject

        Public Property NetworkInterface As LcaNetworkInterface
    End Class

    Public Class LcaChannel
        Inherits LcaObject
    End Class

    Public Class LcaNetwork
        Inherits LcaObject

        Private m_IsOpen As Boolean
        Private m_MonitorSets As New List(Of LcaMonitorSet)

        Public ReadOnly Property Systems As New LcaCollection(Of LcaSystem)
        Public ReadOnly Property Channels As New LcaCollection(Of LcaChannel)
        Public ReadOnly Property Extensions As New LcaExtensions
        ''' <summary>The host's own virtual network interface device, with the msg_in message tag.</summary>
        Public ReadOnly Property MyVNI As LcaAppDevice

        Public Sub New()
            Systems.Parent = Me
            MyVNI = New LcaAppDevice With {.Name = "VNI", .NodeId = 127, .SubnetId = 1}
            MyVNI.Interface.MessageTags.Append(New LcaMessageTag With {.Name = "msg_in"})
        End Sub

        Public Sub Open()
            ' Only sets a flag, while the library opens the network's database here. The networks
            ' are already filled in by LcaObjectServer.Open.
            m_IsOpen = True
        End Sub

        Public Sub Close()
            For Each monitorSet As LcaMonitorSet In m_MonitorSets
                monitorSet.Enable(False)
            Next
            m_MonitorSets.Clear()
            m_IsOpen = False
        End Sub

        Public Function CreateTemporaryMonitorSet() As LcaMonitorSet
            Dim monitorSet As New LcaMonitorSet With {.Parent = Me}
            m_MonitorSets.Add(monitorSet)
            Return monitorSet
        End Function
    End Class

    Public Class LcaSystem
        Inherits LcaObject

        Private m_MgmtMode As Short
        Private m_ReportModeChanges As Boolean
        Private m_InTransaction As Boolean

        Public ReadOnly Property Subsystems As New LcaCollection(Of LcaSubsystem)
        Public ReadOnly Property TemplateLibrary As New LcaTemplateLibrary
        Public ReadOnly Property NetworkServiceDevice As New LcaNetworkServiceDevice
        Public ReadOnly Property ComponentApps As New LcaComponentApps
        Public Property IsOpen As Boolean

        Public Sub New()
            ComponentApps.Parent = Me
        End Sub

        Friend ReadOnly Property Network As LcaNetwork
            Get
                Return CType(CType(Parent, LcaCollection(Of LcaSystem)).Parent, LcaNetwork)
            End Get
        End Property

        ''' <summary>0 on-net, 1 off-net.</summary>
        Public Property MgmtMode As Short
            Get
                Return m_MgmtMode
            End Get
            Set(value As Short)
                ' Changing the mode here only stores the value and may raise the event. The
                ' library, when a system goes back on-net, also sends the changes that are waiting
                ' to the devices; nothing is sent in this stub.
                If value = m_MgmtMode Then Return
                m_MgmtMode = value
                If m_ReportModeChanges AndAlso LcaObjectServer.Current IsNot Nothing Then LcaObjectServer.Current.RaiseMgmtModeChange(Network, Me)
            End Set
        End Property

        ''' <summary>A new transfer object on each read, holding its own targets.</summary>
        Public ReadOnly Property FileTransfer As LcaFileTransfer
            Get
                Return New LcaFileTransfer()
            End Get
        End Property

        Public Sub Open()
            IsOpen = True
        End Sub

        Public Sub Close()
            IsOpen = False
        End Sub

        Public Sub BeginSystemMgmtModeChangeEvent()
            m_ReportModeChanges = True
        End Sub

        Public Sub EndSystemMgmtModeChangeEvent()
            m_ReportModeChanges = False
        End Sub

        Public Sub StartTransaction()
            If m_InTransaction Then Throw New COMException("A transaction is already in progress.", &H80040000 Or 4022)
            m_InTransaction = True
        End Sub

        Public Sub CommitTransaction()
            ' Only clears the flag. Changes made during the transaction are applied at once in
            ' this stub, so committing has nothing left to do.
            m_InTransaction = False
        End Sub

        Public Sub CancelTransaction()
            ' Only clears the flag and undoes nothing: every change made since StartTransaction
            ' stays in place. The library discards those changes when a transaction is cancelled.
            m_InTransaction = False
        End Sub

        ''' <summary>Reads the program ID line (eight colon-separated hex bytes) of an external interface (.xif) file.</summary>
        Public Function GetProgramId(xifPath As String) As String
            For Each line As String In IO.File.ReadAllLines(xifPath)
                Dim text As String = line.Trim()
                If System.Text.RegularExpressions.Regex.IsMatch(text, "^[0-9A-Fa-f]{2}(:[0-9A-Fa-f]{2}){7}") Then
                    Return text.Substring(0, 23).Replace(":", "").ToUpperInvariant()
                End If
            Next
            Throw New COMException("No program ID in '" & xifPath & "'.", &H80040000 Or 4050)
        End Function
    End Class

    Public Class LcaSubsystem
        Inherits LcaObject

        Public ReadOnly Property Subsystems As New LcaCollection(Of LcaSubsystem)
        Public ReadOnly Property AppDevices As New LcaAppDevices
    End Class

    Public Class LcaAppDevices
        Inherits LcaCollection(Of LcaAppDevice)

        Public Function Add(name As String, template As Object, channel As Object, options As Object) As LcaAppDevice
            If Contains(name) Then Throw New COMException("The device '" & name & "' already exists.", &H80040000 Or 4017)
            Dim deviceTemplate As LcaDeviceTemplate = CType(template, LcaDeviceTemplate)
            Dim device As New LcaAppDevice With {.Name = name, .DeviceTemplate = deviceTemplate, .State = 2}
            If deviceTemplate IsNot Nothing Then device.Interface.CopyFrom(deviceTemplate.Interface)
            Return Append(device)
        End Function
    End Class

    Public Class LcaTemplateLibrary
        Inherits LcaObject

        Public ReadOnly Property DeviceTemplates As New LcaDeviceTemplates
    End Class

    Public Class LcaDeviceTemplates
        Inherits LcaCollection(Of LcaDeviceTemplate)

        Public Function Add(name As Object, index As Object) As LcaDeviceTemplate
            If Contains(CStr(name)) Then Throw New COMException("The template '" & CStr(name) & "' already exists.", &H80040000 Or 4017)
            Return Append(New LcaDeviceTemplate With {.Name = CStr(name)})
        End Function
    End Class

    Public Class LcaDeviceTemplate
        Inherits LcaObject

        Public Property ProgramId As String = String.Empty
        Public Property XifPath As String = String.Empty
        Public Property HostSelect As Short
        Public ReadOnly Property [Interface] As New LcaInterface
        Public ReadOnly Property Extensions As New LcaExtensions
        Public ReadOnly Property ComponentApps As New LcaComponentApps

        Public Sub New()
            ComponentApps.Parent = Me
        End Sub

        ''' <summary>Takes the program ID of the external interface file; the interface itself is not read.</summary>
        Public Sub Import(xifPath As String)
            ProgramId = New LcaSystem().GetProgramId(xifPath)
            Me.XifPath = xifPath
        End Sub
    End Class

    ''' <summary>Plug-in registration records (component applications).</summary>
    Public Class LcaComponentApp
        Inherits LcaObject

        ' Typed Object: the code sets them by reflection with values of several types.
        Public Property CommandId As Object = 0
        Public Property ComponentClassId As Object = 0S
        Public Property DefaultAppFlag As Object = False
        Public Property Description As Object = String.Empty
        Public Property ManufacturerId As Object = 0
        Public Property RegisteredServer As Object = String.Empty
        Public Property VersionNumber As Object = 0
    End Class

    Public Class LcaComponentApps
        Inherits LcaCollection(Of LcaComponentApp)

        Public Function Add(name As Object, registeredServer As Object, classId As Object) As LcaComponentApp
            If Contains(CStr(name)) Then Throw New COMException("The command '" & CStr(name) & "' already exists.", &H80040000 Or 4017)
            Return Append(New LcaComponentApp With {.Name = CStr(name), .RegisteredServer = registeredServer, .ComponentClassId = classId})
        End Function
    End Class

    ''' <summary>File transfer to and from the in-memory files of the target devices.</summary>
    Public Class LcaFileTransfer
        Private ReadOnly m_Targets As New List(Of LcaAppDevice)

        Public Property FileIndex As Short
        Public Property HostTimeOut As Short
        Public Property ReadBufferLength As Integer
        Public Property RetryCount As Short
        Public Property RxTimeOut As Short
        Public Property TxTimeOut As Short
        Public Property StartPosition As Integer

        Public Sub AddTarget(device As Object)
            m_Targets.Add(CType(device, LcaAppDevice))
        End Sub

        Public Sub WriteFile(data As Object)
            Dim bytes As Byte() = LcaDataPoint.FromComArray(CType(data, Array))
            For Each device As LcaAppDevice In m_Targets
                Dim file As Byte() = device.GetFile(FileIndex)
                If file.Length < StartPosition + bytes.Length Then ReDim Preserve file(StartPosition + bytes.Length - 1)
                Array.Copy(bytes, 0, file, StartPosition, bytes.Length)
                device.Files(FileIndex) = file
                LnsStandInDatabase.SaveFile(device, FileIndex, file)
            Next
        End Sub

        Public Function ReadFile() As Object
            If m_Targets.Count = 0 Then Throw New COMException("No target device.", &H80040000 Or 4120)
            Dim file As Byte() = m_Targets(0).GetFile(FileIndex)
            Dim count As Integer = Math.Max(0, Math.Min(ReadBufferLength, file.Length - StartPosition))
            Dim result(count - 1) As Byte
            If count > 0 Then Array.Copy(file, StartPosition, result, 0, count)
            Return LcaDataPoint.ToComArray(result)
        End Function
    End Class

End Namespace
