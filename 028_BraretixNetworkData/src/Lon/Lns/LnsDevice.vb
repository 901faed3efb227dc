' Wraps one LNS application device as a LonDevice, passing most property reads and writes straight
' to the LcaAppDevice and logging, then rethrowing, any failure. The constructor copies the subnet
' and node ids. It then builds the LonMark object and network variable collections either from an
' XML device template found by program ID or from lazy LNS loaders, and always builds the
' Extensions collection from the LNS device. Commissioning, image loading, resetting and upgrading
' act on the LNS device directly. State is a cached value that InternalRefreshState recomputes and
' announces when it changes, and SendMessage drives explicit messages through message point 0.
Imports System.Runtime.InteropServices
Imports Echelon.LNS.Interop
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Lon.Lns
    Public Class LnsDevice

        Inherits LonDevice
        Implements ILnsEntity

#Region "Properties"

        Public Overrides Property Name() As String
            Get
                Try
                    Return m_LnsDevice.Name
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsDevice.Name = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Public ReadOnly Property Handle() As Integer
            Get
                Try
                    Return m_LnsDevice.Handle
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' While no XML template has set m_ProgramId, each read builds a new ProgramIdInfo from the
        ''' LNS device template's program id; once InitializeFromDeviceTemplate has run, the value
        ''' parsed from the XML is returned instead.
        ''' </summary>
        Public Overrides ReadOnly Property ProgramId() As ProgramIdInfo
            Get
                If m_ProgramId Is Nothing Then
                    Try
                        Return New ProgramIdInfo(CStr(m_LnsDevice.DeviceTemplate.ProgramId))
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                Else
                    Return m_ProgramId
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reads return only the cached m_State, which starts Undefined and changes through this
        ''' setter or InternalRefreshState; the setter writes to LNS first and updates the cache
        ''' only if that write succeeds.
        ''' </summary>
        Public Overrides Property State() As DeviceState
            Get
                Return m_State
            End Get
            Set(ByVal value As DeviceState)
                Try
                    ' CShort raises OverflowException for an enum value outside Short range, so
                    ' such a value reaches neither LNS nor m_State.
                    m_LnsDevice.State = CShort(value)
                    m_State = value
                Catch ex As OverflowException
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Public Overrides ReadOnly Property Commissionned() As Boolean
            Get
                Try
                    Return m_LnsDevice.HasBeenCommissioned
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        Public Overrides Property NeuronId() As String
            Get
                Try
                    Return m_LnsDevice.NeuronId
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsDevice.NeuronId = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Tri-state cache for IsHostBased: -1 means not yet read, 1 means true, 0 means false.
        ''' </summary>
        Private m_IsHostBased As Integer = -1
        Public ReadOnly Property IsHostBased() As Boolean
            Get
                If m_IsHostBased = -1 Then
                    ' Only the first read reaches LNS: the template is cast to LcaDeviceTemplate
                    ' and any nonzero HostSelect counts as host based, so HostSelect 1 caches 1
                    ' and later reads return True without touching LNS.
                    Dim hostBased As Boolean = CType(Me.m_LnsDevice.DeviceTemplate, LcaDeviceTemplate).HostSelect <> 0
                    m_IsHostBased = CType(IIf(hostBased, 1, 0), Integer)
                End If
                Return m_IsHostBased <> 0
            End Get
        End Property

        Friend ReadOnly Property LnsInteropDevice() As LcaAppDevice
            Get
                Return m_LnsDevice
            End Get
        End Property

        Public Overrides ReadOnly Property LonMarkObjects() As GenericNetworkObjectCollection(Of LonMarkObject)
            Get
                Return m_LonMarkObjects
            End Get
        End Property

        Public Overrides ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of NetworkVariable)
            Get
                Return m_NetworkVariables
            End Get
        End Property

        Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return m_Extensions
            End Get
        End Property

        ''' <summary>
        ''' A device counts as enabled for communication exactly when LNS reports it as
        ''' commissioned.
        ''' </summary>
        Public Overrides ReadOnly Property IsEnabledForCommunication() As Boolean
            Get
                Return Me.Commissionned
            End Get
        End Property

#End Region

        Public Sub New(ByVal owner As IDeviceContainer, ByVal lnsDevice As LcaAppDevice)
            MyBase.New(owner)

            ' The interop device must be stored first because SubnetId, NodeId and the template
            ' lookup through ProgramId all read from it.
            m_LnsDevice = lnsDevice

            ' Subnet and node ids are copied once at construction; nothing in this class copies
            ' them again later.
            MyBase.SubnetId = m_LnsDevice.SubnetId
            MyBase.NodeId = m_LnsDevice.NodeId

            ' When InitializeFromXmlDeviceTemplate finds an XML template, it has already created
            ' both collections with XML loaders, so the LNS loaders here are used only when no
            ' template exists for the program ID.
            If Not Me.InitializeFromXmlDeviceTemplate Then
                Dim lmoLoader As New LnsEntityCollectionLoader(m_LnsDevice.Interface, "LonMarkObjects", GetType(LnsLonMarkObject))
                m_LonMarkObjects = New GenericNetworkObjectCollection(Of LonMarkObject)(Me, "LonMark Objects", lmoLoader)
                Me.SubObjects.Add(m_LonMarkObjects)

                Dim nvLoader As New LnsEntityCollectionLoader(m_LnsDevice.Interface, "NetworkVariables", GetType(LnsNetworkVariable))
                m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables", nvLoader)
                Me.SubObjects.Add(m_NetworkVariables)
            End If

            ' Extensions always come from the LNS device itself, whichever source supplied the
            ' other two collections.
            Dim extLoader As New LnsEntityCollectionLoader(m_LnsDevice, "Extensions", GetType(LnsDatabaseFile))
            m_Extensions = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Extensions", extLoader)
            Me.SubObjects.Add(m_Extensions)
        End Sub

        ''' <summary>
        ''' Returns False with no side effects when the template manager gives Nothing or an empty
        ''' string for this program ID; otherwise it initializes from the XML and returns True.
        ''' </summary>
        Private Function InitializeFromXmlDeviceTemplate() As Boolean
            Dim template As String = LonXmlDeviceTemplateManager.GetTemplate(Me.ProgramId)
            If String.IsNullOrEmpty(template) Then
                Return False
            Else
                Me.InitializeFromDeviceTemplate(template)
                Return True
            End If
        End Function

        Public Overrides Sub InitializeFromDeviceTemplate(ByVal templateFileXml As String)
            ' Runs at most once per instance; the flag is set only at the end, so a call that
            ' fails in LoadXml or later leaves it False and can be retried.
            If m_HasBeenInitializedWithTemplate = True Then Return

            Dim templateFile As New XmlDocument
            templateFile.LoadXml(templateFileXml)
            Dim templateNode As XmlNode = templateFile.SelectSingleNode("/DeviceTemplate")
            ' After this assignment the ProgramId property returns the programId attribute of the
            ' XML template instead of reading LNS.
            m_ProgramId = New ProgramIdInfo(XmlTools.GetAttributeValue("programId", templateNode))

            ' When called from the constructor both collections are still Nothing and are created
            ' here; when called later on an LNS-loaded device, the existing collections are kept
            ' and only their loaders are swapped below.
            If m_LonMarkObjects Is Nothing Then
                m_LonMarkObjects = New GenericNetworkObjectCollection(Of LonMarkObject)(Me, "LonMarkObjects")
                Me.SubObjects.Add(m_LonMarkObjects)
            End If
            If m_NetworkVariables Is Nothing Then
                m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables")
                Me.SubObjects.Add(m_NetworkVariables)
            End If

            ' LonMark objects and network variables are read from the LMOS/LMO and NVS/NV elements
            ' of the template, but are still instantiated as the LNS wrapper types.
            Me.LonMarkObjects.CollectionLoader = New LonXmlEntityCollectionLoader(templateFile, "/DeviceTemplate/LMOS/LMO", GetType(LnsLonMarkObject))
            Me.NetworkVariables.CollectionLoader = New LonXmlEntityCollectionLoader(templateFile, "/DeviceTemplate/NVS/NV", GetType(LnsNetworkVariable))

            Me.m_HasBeenInitializedWithTemplate = True
        End Sub

        Friend Overrides Function IsChildValidInCollection(Of T As INetworkObject)(ByVal collection As GenericNetworkObjectCollection(Of T), ByVal child As INetworkObject) As Boolean
            ' Network variables that belong to a LonMark object are kept out of the device-level
            ' list; the CType assumes every child offered to this collection is an
            ' LnsNetworkVariable, and any other type makes the cast throw.
            If collection Is Me.m_NetworkVariables AndAlso CType(child, LnsNetworkVariable).IsUnderLonMarkObject Then Return False
            Return True
        End Function

        Public Overrides Function SendMessage(ByVal message As ExplicitMessage) As ExplicitMessage
            Try
                Dim dataPoint As LcaDataPoint
                ' Every explicit message goes through message point 0 of the device.
                Dim messagePoint As LcaMsgMonitorPoint = m_LnsDevice.GetMessagePoint(0)
                Dim currentOptions As LcaMsgMonitorOptions = messagePoint.CurrentOptions

                ' The options are copied, changed and written back: priority on, 15 retries, and
                ' the service type taken from the message.
                currentOptions.Priority = True
                currentOptions.Retries = 15
                currentOptions.ServiceType = CType(message.ServiceType, Short)
                Try
                    messagePoint.CurrentOptions = currentOptions
                Catch ex As Exception
                    ' Workaround "Property or indexer 'LCA.MsgMonitorOptions.ReadOnly.set' cannot be assigned to -- it is read only"
                End Try

                ' Read requests go through the request data point and wait for a reply; any other
                ' type goes through the output data point and is written without waiting.
                If message.Type = ExplicitMessageType.Read Then
                    dataPoint = messagePoint.RequestDataPoint
                Else
                    dataPoint = messagePoint.OutputDataPoint
                End If

                ' With automatic read and write turned off, the data point moves data only on the
                ' explicit SendMsgWait or Write below.
                dataPoint.AutoRead = False
                dataPoint.AutoWrite = False
                dataPoint.MessageCode = CType(message.Code, Short)
                dataPoint.RawValue = message.Data

                If message.Type = ExplicitMessageType.Read Then
                    dataPoint = messagePoint.SendMsgWait(dataPoint)
                    'http://msdn.microsoft.com/en-us/library/ms172513(VS.90).aspx
                    Dim lcaResponse As Array = CType(dataPoint.RawValue, Array)
                    'returned byte array has length one greater than the number of bytes in the response
                    Dim data() As Byte = New Byte(lcaResponse.Length - 2) {}
                    ' The first element of the returned array is skipped and the rest is copied,
                    ' so a 5-element response yields elements 1 to 4 as four bytes, and a
                    ' 1-element response yields an empty array.
                    Array.Copy(lcaResponse, 1, data, 0, lcaResponse.Length - 1)
                    Return New ExplicitMessage(ExplicitMessageType.Read, CType(dataPoint.MessageCode, ExplicitMessageCode), data)
                Else
                    dataPoint.Write()
                    Return New ExplicitMessage(ExplicitMessageType.Read, CType(dataPoint.MessageCode, ExplicitMessageCode), Nothing)
                End If

            Catch ex As Exception
                ' Any failure while setting up, sending or copying is logged and rethrown
                ' unchanged.
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Function

        Public Overrides Function AddDatabaseFile(ByVal key As String) As DatabaseFile
            Dim extensions As LcaExtensions = m_LnsDevice.Extensions
            ' The extension is created in LNS first, so if Add fails the local DatabaseFiles
            ' collection is left unchanged; on success the new wrapper is added locally and
            ' returned.
            Dim dbExt As LcaExtension = extensions.Add(key)
            Dim lnsDbExt As New LnsDatabaseFile(Me, dbExt)
            Me.DatabaseFiles.Add(lnsDbExt)
            Return lnsDbExt
        End Function

        Public Overrides Sub RemoveDatabaseFile(ByVal key As String)
            ' Removal runs in the opposite order: the wrapper is looked up by key and removed
            ' locally, and only then is the LNS extension with the same key removed.
            Dim dbFile As DatabaseFile = Me.DatabaseFiles(key)
            Me.DatabaseFiles.Remove(dbFile)

            Dim extensions As LcaExtensions = m_LnsDevice.Extensions
            extensions.Remove(key)
        End Sub

        Public Overrides Function CreateMessageTagMonitor(ByVal messageTagName As String, ByVal messageCode As Integer) As MessageTagMonitor
            Dim monitor As New LnsMessageTagMonitor(Me, messageTagName, messageCode)
            Return monitor
        End Function

        Public Overrides Function CreateMultipleConfigurationPropertyManager() As MultipleConfigurationPropertyManager
            Return New LnsMultipleConfigurationPropertyManager
        End Function

        Protected Overrides Sub InternalRefreshState()
            Dim newState As DeviceState

            ' The checks run in order and the first failing one decides: a closed object server,
            ' an uncommissioned device, or a network that cannot access device data each give
            ' CannotCommunicateWithDevice without asking LNS for the state.
            If Not Me.ObjectServer.IsOpen Then
                newState = DeviceState.CannotCommunicateWithDevice
            ElseIf Not Me.Commissionned Then
                newState = DeviceState.CannotCommunicateWithDevice
            Else
                Dim lnsNetwork As LnsNetwork = CType(Me.Network, LnsNetwork)
                If Not lnsNetwork.CanAccessDeviceData Then
                    newState = DeviceState.CannotCommunicateWithDevice
                Else
                    Try
                        ' Any exception while reading the LNS state is mapped to
                        ' CannotCommunicateWithDevice instead of being propagated.
                        newState = CType(m_LnsDevice.State, DeviceState)
                    Catch ex As Exception
                        newState = DeviceState.CannotCommunicateWithDevice
                    End Try
                End If
            End If

            ' The event fires only on a real change, and m_State is updated before the event is
            ' raised so handlers reading State see the new value; since m_State starts Undefined,
            ' the first refresh that yields any other state raises the event.
            If m_State <> newState Then
                Dim changedEventArgs As New DeviceStateChangedEventArgs(Me, m_State, newState)
                m_State = newState
                Me.OnDeviceStateChanged(changedEventArgs)
            End If
        End Sub

        Public Overrides Sub Reset()
            Try
                m_LnsDevice.Reset()
            Catch ex As COMException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Public Overrides Sub Commission(ByVal neuronId As String, ByVal programId As ProgramIdInfo)
            ' A different program ID is rejected before the device is touched, so only the Neuron
            ' ID can be supplied here.
            If programId <> Me.ProgramId Then
                Throw New NotSupportedException("The program ID of a LNS device cannot be changed.")
            End If

            Try
                ' The Neuron ID is assigned before Commission so LNS commissions the device with
                ' it; a COM failure in either step is logged and rethrown.
                m_LnsDevice.NeuronId = neuronId
                m_LnsDevice.Commission()
            Catch ex As COMException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Public Overrides Sub Decommission()
            Try
                m_LnsDevice.DeCommission()
            Catch ex As COMException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Public Overrides Sub LoadImage(ByVal filePath As String)
            ' A missing file is rejected before the device's image path is changed.
            If Not (IO.File.Exists(filePath)) Then Throw New IO.FileNotFoundException("Could not open the specified application device image file.", filePath)

            Try
                m_LnsDevice.AppImagePath = filePath
                m_LnsDevice.Load()
            Catch ex As COMException
                ErrorManager.LogErrorBackgroundOnly(ex)

                ' A COM error whose ErrorCode minus &H80040000 equals 17011 is rethrown as
                ' InvalidImageFileException carrying the message, file path and inner exception;
                ' every other COM error is rethrown as is.
                If (ex.ErrorCode - (&H80040000) = 17011) Then
                    Throw New InvalidImageFileException(ex.Message, filePath, ex.InnerException)
                Else
                    Throw
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Public Sub Upgrade(ByVal deviceTemplate As LnsDeviceTemplate)
            Try
                ' The upgrade runs inside a network transaction that is committed on success; on
                ' any exception it is cancelled and the exception is rethrown.
                CType(Me.Network, LonNetwork).StartTransaction()
                m_LnsDevice.Upgrade(deviceTemplate.LnsInteropDeviceTemplate, 0)
                CType(Me.Network, LonNetwork).CommitTransaction()
            Catch ex As COMException
                ErrorManager.LogErrorBackgroundOnly(ex)
                CType(Me.Network, LonNetwork).CancelTransaction()
                Throw
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                CType(Me.Network, LonNetwork).CancelTransaction()
                Throw
            End Try
        End Sub

        Public Overrides Function GetSnvtDescriptorTable() As SnvtDescriptorTable
            Dim lnsNetwork As LnsNetwork = CType(Me.Network, LnsNetwork)
            ' The device template is looked up on the network by the string form of this device's
            ' program ID.
            Dim deviceTemplate As LnsDeviceTemplate = lnsNetwork.GetDeviceTemplate(Me.ProgramId.ToString())
            ' Host based device template does not have a snvt table.
            If deviceTemplate.IsHostBased Then Return Nothing

            ' The table template is created lazily on the LnsDeviceTemplate object, while the
            ' descriptor table is created once per device and cached in m_SnvtDescriptorTable, so
            ' later calls return that same table.
            If deviceTemplate.SnvtTableTemplate Is Nothing Then deviceTemplate.SnvtTableTemplate = New LnsSnvtTableTemplate(deviceTemplate)
            If m_SnvtDescriptorTable Is Nothing Then m_SnvtDescriptorTable = New LnsSnvtDescriptorTable(deviceTemplate.SnvtTableTemplate, Me)
            Return Me.m_SnvtDescriptorTable
        End Function

        Friend Function GetMessagePoint() As LcaMsgMonitorPoint
            ' Gives other classes in the assembly the same message point 0 that SendMessage uses.
            Return CType(m_LnsDevice.GetMessagePoint(0), LcaMsgMonitorPoint)
        End Function

#Region "Fields"

        Private m_ProgramId As ProgramIdInfo
        Private m_LonMarkObjects As GenericNetworkObjectCollection(Of LonMarkObject)
        Private m_NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
        Private m_Extensions As GenericNetworkObjectCollection(Of DatabaseFile)
        ''' <summary>
        ''' Set when InitializeFromDeviceTemplate completes, and checked there to block a second
        ''' initialization.
        ''' </summary>
        Private m_HasBeenInitializedWithTemplate As Boolean
        Private m_SnvtDescriptorTable As SnvtDescriptorTable

        ''' <summary>
        ''' Starts Undefined so that the first refresh producing any real state is reported as a
        ''' change.
        ''' </summary>
        Private m_State As DeviceState = DeviceState.Undefined

        Private WithEvents m_LnsDevice As LcaAppDevice
#End Region

        Public Overrides Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
            ' The unique identifier of an LNS device is its Handle as text; the comparison ignores
            ' case, and only this device itself can match, with no child search.
            If uid.Equals(Handle.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                Return Me
            Else
                Return Nothing
            End If
        End Function

    End Class
End Namespace
