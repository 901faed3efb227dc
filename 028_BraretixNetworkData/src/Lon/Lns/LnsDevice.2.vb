Imports Braretix.Shared.Win32
Imports Braretix.Network.Data.Lon.Drf
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Braretix.Shared.Runtime
Imports System.Collections.Generic
Imports Echelon.LNS.Interop
Imports System.IO
Imports Braretix.Network.Data.Lon

Namespace Lon.Lns
  ''' <summary>
  ''' This class represent a LonMark device. It inherits from LonDevice
  ''' and provides additional features that do not fit in a super class. The functionalities
  ''' of this class interact with the LNS network.
  ''' </summary>
  Public Class LnsDevice : Inherits LonDevice
    Implements ILnsEntity

    ''Declaration
#Region "Declaration"

    ''' <summary>
    ''' Reference to the LCA interop object for this instance.
    ''' </summary>
    Private m_LnsDevice As LcaAppDevice

    ''' <summary>
    ''' Holds the device program ID.
    ''' </summary>
    Private m_ProgramId As ProgramIdInfo

    ''' <summary>
    ''' Represent the current state of the device. See <see cref="DeviceState">DeviceState</see> enum
    ''' for possible values.
    ''' </summary>
    Private m_State As DeviceState = DeviceState.Undefined

    ''' <summary>
    ''' The LonMarkObject sub object collection.
    ''' </summary>
    Private m_LonMarkObjects As GenericNetworkObjectCollection(Of ILonMarkObject)

    ''' <summary>
    ''' The NetworkVariables sub object collection.
    ''' </summary>
    Private m_NetworkVariables As GenericNetworkObjectCollection(Of INetworkVariable)

    ''' <summary>
    ''' The list of extensions.
    ''' </summary>
    Private m_Extensions As GenericNetworkObjectCollection(Of DatabaseFile)

    ''' <summary>
    ''' The SNVT descriptor table.
    ''' </summary>
    Private m_SnvtDescriptorTable As LnsSnvtDescriptorTable

    ''' <summary>
    ''' Tri-state cache for IsHostBased: -1 means not read yet, 0 means false, 1 means true.
    ''' </summary>
    Private m_IsHostBased As Int32 = -1

#End Region 'Declaration

    ''Properties
#Region "Properties"

    Public Overrides Property Name() As String
      Get
        Try
          Return Me.m_LnsDevice.Name
        Catch ex As Exception
          Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
      Set(ByVal value As String)
        Try
          Me.m_LnsDevice.Name = value
        Catch ex As Exception
          Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Set
    End Property
    ''' <summary>
    ''' Gets the LCA device handle.
    ''' </summary>
    Public ReadOnly Property Handle() As Integer
      Get
        Try
          Return Me.m_LnsDevice.Handle
        Catch ex As Exception
          Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
    End Property
    ''' <summary>
    ''' Gets the device program ID.
    ''' </summary>
    ''' <value>
    ''' The program ID.
    ''' </value>
    Public Overrides ReadOnly Property ProgramId() As ProgramIdInfo
      Get
        ' Without XML template data, the program ID is built from the LNS device template on every
        ' call and is not stored.
        If m_ProgramId Is Nothing Then
          Try
            Return New ProgramIdInfo(CStr(Me.m_LnsDevice.DeviceTemplate.ProgramId))
          Catch ex As Exception
            Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
          End Try
        End If
        Return Me.m_ProgramId
      End Get
    End Property
    ''' <summary>
    ''' Gets the state of the device. See <see cref="DeviceState">DeviceState</see> enum
    ''' for possible values.
    ''' </summary>
    ''' <value>The state of the device.</value>
    ''' <seealso cref="DeviceState"></seealso>
    Public Overrides ReadOnly Property State() As DeviceState
      Get
        Return Me.m_State
      End Get
    End Property
    ''' <summary>
    ''' Gets the value indicating whether the device has been commissionned (is part of a Subnet/Node) ot not.
    ''' </summary>
    ''' <value>
    ''' Returns True if the device has been commissionned.
    ''' </value>
    Public Overrides ReadOnly Property Commissionned() As Boolean
      Get
        Try
          Return Me.m_LnsDevice.HasBeenCommissioned
        Catch ex As Exception
          Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
    End Property
    ''' <summary>
    ''' Gets the <see cref="NeuronId">Neuron ID</see> of the device.
    ''' </summary>
    ''' <value>The <see cref="NeuronId">Neuron ID</see> of the device.</value>
    ''' <seealso cref="Commissionned"></seealso>
    Public Overrides ReadOnly Property NeuronId() As String
      Get
        Try
          Return Me.m_LnsDevice.NeuronId
        Catch ex As Exception
          Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
    End Property
    ''' <summary>
    ''' Gets the ID of the subnet that the device belongs to.
    ''' </summary>
    ''' <value>The ID of the subnet of the DeviceBase.</value>
    Public Overrides ReadOnly Property SubnetId() As Integer
      Get
        Return Me.m_LnsDevice.SubnetId
      End Get
    End Property
    ''' <summary>
    ''' Gets the LCA node id of this instance.
    ''' </summary>
    ''' <value>The LCA node id of this instance.</value>
    Public Overrides ReadOnly Property NodeId() As Integer
      Get
        Return Me.m_LnsDevice.NodeId
      End Get
    End Property

    Public ReadOnly Property IsHostBased() As Boolean
      Get
        ' The template's HostSelect is read only once. Any nonzero value means host based.
        If Me.m_IsHostBased = -1 Then
          Dim hostBased As Boolean

          hostBased = DirectCast(Me.m_LnsDevice.DeviceTemplate, Echelon.LNS.Interop.LcaDeviceTemplate).HostSelect <> 0

          Me.m_IsHostBased = CInt(IIf(hostBased, 1, 0))
        End If

        Return Me.m_IsHostBased <> 0
      End Get
    End Property

    ''' <summary>
    ''' Gets the device associated to this object.
    ''' </summary>
    ''' <value>The device associated to this object.</value>
    Friend ReadOnly Property LnsInteropDevice() As Echelon.LNS.Interop.LcaAppDevice
      Get
        Return Me.m_LnsDevice
      End Get
    End Property

    ''' <summary>
    ''' Gets the list of LonMark objects that this device contains.
    ''' </summary>
    ''' <value>
    ''' The list of LonMark objects that this device contains.
    ''' </value>
    Public Overrides ReadOnly Property LonMarkObjects() As GenericNetworkObjectCollection(Of ILonMarkObject)
      Get
        Return m_LonMarkObjects
      End Get
    End Property

    ''' <summary>
    ''' Gets the list of network variables of a this device.
    ''' </summary>
    ''' <value>
    '''Gets the list of network variables of a this device.
    ''' </value>
    Public Overrides ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of INetworkVariable)
      Get
        Return m_NetworkVariables
      End Get
    End Property
    ''' <summary>
    ''' Gets the list of wth database files of a this device.
    ''' </summary>
    ''' <value>
    '''Gets the list of wth database files of a this device.
    ''' </value>
    Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
      Get
        Return m_Extensions
      End Get
    End Property

    Public Overrides ReadOnly Property IsEnabledForCommunication() As Boolean
      Get
        ' Only commissioned devices count as able to communicate.
        Return Commissionned
      End Get
    End Property

#End Region 'Properties

    ''Public Shared Methods
#Region "Public Shared Methods"


#End Region 'Public Shared Methods

    ''Constructor
#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LnsDevice"/> class.
    ''' </summary>
    ''' <param name="owner">The owner of this instance.</param>
    ''' <param name="lnsDevice">LNS device.</param>
    Public Sub New(ByVal owner As IDeviceContainer, ByVal lnsDevice As Echelon.LNS.Interop.LcaAppDevice)
      MyBase.New(owner)
      Me.m_LnsDevice = lnsDevice
      ' A stored XML template replaces the LNS-backed loaders for LonMark objects and network
      ' variables. Extensions always come from LNS.
      If Not InitializeFromXmlDeviceTemplate() Then
        Dim loader As LnsEntityCollectionLoader
        ' LonMark objects and network variables are loaded from the device's interface, while
        ' extensions are loaded from the device itself.
        loader = New LnsEntityCollectionLoader(Me.m_LnsDevice.Interface, "LonMarkObjects", GetType(LnsLonMarkObject))
        Me.m_LonMarkObjects = New GenericNetworkObjectCollection(Of ILonMarkObject)(Me, "LonMark Objects", loader)
        SubObjects.Add(m_LonMarkObjects)

        loader = New LnsEntityCollectionLoader(Me.m_LnsDevice.Interface, "NetworkVariables", GetType(LnsNetworkVariable))
        Me.m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables", loader)
        SubObjects.Add(m_NetworkVariables)
      End If

      Dim objectLoader As New LnsEntityCollectionLoader(Me.m_LnsDevice, "Extensions", GetType(LnsDatabaseFile))
      Me.m_Extensions = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Extensions", objectLoader)
      SubObjects.Add(m_Extensions)
    End Sub

    Private Function InitializeFromXmlDeviceTemplate() As Boolean
      ' m_ProgramId is not set yet at this point, so the lookup uses the program ID from the LNS
      ' device template.
      Dim data As String = LonXmlDeviceTemplateManager.GetTemplate(ProgramId)
      If String.IsNullOrEmpty(data) Then Return False
      InitializeFromDeviceTemplate(data)
      Return True
    End Function

#End Region 'Constructor

    Public Overrides Sub InitializeFromDeviceTemplate(templateFileXml As String)
      ' Repeated calls do nothing, so the first template applied is the one kept.
      If m_HasBeenInitializedWithTemplate Then Return

      Dim doc As New XmlDocument()
      doc.LoadXml(templateFileXml)
      Dim deviceNode As XmlNode = doc.SelectSingleNode("/DeviceTemplate")
      Me.m_ProgramId = New ProgramIdInfo(XmlTools.GetAttributeValue("programId", deviceNode))

      ' Collections are created only if the constructor did not already create them. Either way,
      ' their loaders are replaced by XML-backed ones.
      If m_LonMarkObjects Is Nothing Then
        m_LonMarkObjects = New GenericNetworkObjectCollection(Of ILonMarkObject)(Me, "LonMarkObjects")
        SubObjects.Add(m_LonMarkObjects)
      End If

      If m_NetworkVariables Is Nothing Then
        m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables")
        SubObjects.Add(m_NetworkVariables)
      End If
      LonMarkObjects.CollectionLoader = New LonXmlEntityCollectionLoader(doc, "/DeviceTemplate/LMOS/LMO", GetType(LnsLonMarkObject))
      NetworkVariables.CollectionLoader = New LonXmlEntityCollectionLoader(doc, "/DeviceTemplate/NVS/NV", GetType(LnsNetworkVariable))

      m_HasBeenInitializedWithTemplate = True
    End Sub

    ''Friend Methods
#Region "Friend Methods"

    ''' <summary>
    ''' Determines whether a network object is a valid child in a certain collection.
    ''' </summary>
    ''' <typeparam name="T">The type of the object member of the collection.</typeparam>
    ''' <param name="collection">The collection.</param>
    ''' <param name="child">The child.</param>
    ''' <returns>
    ''' 	<c>true</c> if object the specified collection is a valid child in a certain collection; otherwise, <c>false</c>.
    ''' </returns>
    Friend Overrides Function IsChildValidInCollection(Of T)(ByVal collection As GenericNetworkObjectCollection(Of T), ByVal child As INetworkObject) As Boolean
      ' Variables that belong to a LonMark object are kept out of the device-level variable list.
      ' Other collections accept any child.
      If collection Is m_NetworkVariables Then
        Return Not DirectCast(child, LnsNetworkVariable).IsUnderLonMarkObject
      End If

      Return True
    End Function

#End Region 'Friend Methods

    ''Public Methods
#Region "Public Methods"

    ''' <summary>
    ''' Sends a raw explicit message to the device and returns the received raw response.
    ''' </summary>
    ''' <param name="message">The explicit message.</param>
    ''' <returns>The response of the explicit message.</returns>
    Public Overrides Function SendMessage(ByVal message As ExplicitMessage) As ExplicitMessage
      Try
        Dim monitorPoint As LcaMsgMonitorPoint
        Dim options As LcaMsgMonitorOptions
        Dim dataPoint As LcaDataPoint

        ' Message point 0 carries every explicit message, and GetMessagePoint returns the same
        ' point.
        monitorPoint = CType(m_LnsDevice.GetMessagePoint(0), LcaMsgMonitorPoint)
        options = CType(monitorPoint.CurrentOptions, LcaMsgMonitorOptions)
        ' Priority and 15 retries are requested. A failure to apply these options is ignored, and
        ' the message is still sent with whatever options the point already holds.
        options.Priority = True
        options.Retries = 15
        options.ServiceType = CType(message.ServiceType, Short)
        Try
          monitorPoint.CurrentOptions = options
        Catch

        End Try

        ' Reads go through the request point and wait for a reply. All other types go through the
        ' output point without a reply.
        If message.Type = ExplicitMessageType.Read Then
          dataPoint = CType(monitorPoint.RequestDataPoint, LcaDataPoint)
        Else
          dataPoint = CType(monitorPoint.OutputDataPoint, LcaDataPoint)
        End If

        ' Automatic read and write are switched off so the value goes out only through the
        ' explicit send or Write below.
        dataPoint.AutoRead = False
        dataPoint.AutoWrite = False
        dataPoint.MessageCode = CType(message.Code, Short)
        dataPoint.RawValue = message.Data

        If message.Type = ExplicitMessageType.Read Then
          dataPoint = CType(monitorPoint.SendMsgWait(dataPoint), LcaDataPoint)
          Dim rawArray As Array = CType(dataPoint.RawValue, Array)
          Dim responseData(rawArray.Length - 1) As Byte

          Array.Copy(rawArray, 1, responseData, 0, rawArray.Length)
          Return New ExplicitMessage(ExplicitMessageType.Read, CType(dataPoint.MessageCode, ExplicitMessageCode), responseData)
        Else
          dataPoint.Write()
          ' Writes return a Read-typed message that carries only the message code and no data.
          Return New ExplicitMessage(ExplicitMessageType.Read, CType(dataPoint.MessageCode, ExplicitMessageCode), Nothing)
        End If
      Catch ex As Exception
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        Throw
      End Try
    End Function

    ''' <summary>
    ''' Adds a database file to this device.
    ''' </summary>
    ''' <param name="key">The database file key.</param>
    ''' <returns>The database file object.</returns>
    Public Overrides Function AddDatabaseFile(ByVal key As String) As DatabaseFile
      ' The LNS extension is created before the wrapper is added, so a failure in LNS leaves
      ' DatabaseFiles unchanged.
      Dim extension As LcaExtension = CType(CType(Me.m_LnsDevice.Extensions, LcaExtensions).Add(key), LcaExtension)
      Dim databaseFile As New LnsDatabaseFile(Me, extension)
      Me.DatabaseFiles.Add(databaseFile)
      Return databaseFile
    End Function

    ''' <summary>
    ''' Removes a databse file from this device.
    ''' </summary>
    ''' <param name="key">The key of the database file to remove.</param>
    Public Overrides Sub RemoveDatabaseFile(ByVal key As String)
      ' The wrapper is removed from DatabaseFiles first, then the extension is removed from LNS.
      Dim databaseFile As DatabaseFile = Me.DatabaseFiles(key)
      Me.DatabaseFiles.Remove(databaseFile)
      CType(Me.m_LnsDevice.Extensions, LcaExtensions).Remove(key)
    End Sub

    Public Overrides Function CreateMessageTagMonitor(ByVal messageTagName As String, ByVal messageCode As Integer) As MessageTagMonitor
      Return New LnsMessageTagMonitor(Me, messageTagName, messageCode)
    End Function

    ''' <summary>
    ''' Changes the device state to the specified new state.
    ''' </summary>
    ''' <param name="state">The state.</param>
    Public Sub ChangeState(ByVal state As DeviceState)
      Try
        ' The LNS state is written first, and the cached state changes only if that write
        ' succeeds. The conversion to Short can overflow.
        Me.m_LnsDevice.State = CType(state, Short)
        Me.m_State = state
      Catch ex As OverflowException
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        Throw
      Catch ex As Exception
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        Throw
      End Try
    End Sub

    Public Overrides Function CreateMultipleConfigurationPropertyManager() As MultipleConfigurationPropertyManager
      Return New LnsMultipleConfigurationPropertyManager()
    End Function

#End Region 'Public Methods

    ''Protected Methods
#Region "Protected Methods"

    ''' <summary>
    ''' Refreshes the state of the device.
    ''' </summary>
    Protected Overrides Sub InternalRefreshState()
      Dim newState As DeviceState

      ' A closed server, an uncommissioned device or no device-data access maps to
      ' CannotCommunicateWithDevice without querying LNS. A failed state read maps the same way.
      If Not Me.ObjectServer.IsOpen Then
        newState = DeviceState.CannotCommunicateWithDevice
      ElseIf Not Me.Commissionned Then
        newState = DeviceState.CannotCommunicateWithDevice
      ElseIf Not CType(Me.Network, LnsNetwork).CanAccessDeviceData Then
        newState = DeviceState.CannotCommunicateWithDevice
      Else
        Try
          newState = CType(Me.m_LnsDevice.State, DeviceState)
        Catch
          newState = DeviceState.CannotCommunicateWithDevice
        End Try
      End If

      ' The event fires only on an actual change, and the cache is updated first, so handlers that
      ' read State see the new value.
      If Me.m_State <> newState Then
        Dim e As New DeviceStateChangedEventArgs(Me, Me.m_State, newState)
        Me.m_State = newState
        OnDeviceStateChanged(e)
      End If
    End Sub

#End Region 'Protected Methods

    ''Public Overridable Methods
#Region "Public Overridable Methods"

    ''' <summary>
    ''' Resets this instance.
    ''' </summary>
    Public Overrides Sub Reset()
      Try
        Me.m_LnsDevice.Reset()
      Catch ex As COMException
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        Throw
      End Try
    End Sub

    ''' <summary>
    ''' Commissions the device using the specified Neuron ID.
    ''' </summary>
    ''' <param name="neuronId">The neuron id.</param>
    ''' <param name="programId">The program id.</param>
    ''' <exception cref="NotSupportedException"></exception>
    Public Overrides Sub Commission(ByVal neuronId As String, ByVal programId As ProgramIdInfo)
      ' The program ID is held by the LNS device template, so only the current one is accepted
      ' here.
      If programId <> Me.ProgramId Then Throw New NotSupportedException("The program ID of a LNS device cannot be changed.")

      Try
        Me.m_LnsDevice.NeuronId = neuronId
        Me.m_LnsDevice.Commission()
      Catch ex As COMException
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        Throw
      End Try
    End Sub

    ''' <summary>
    ''' Decommissions this instance.
    ''' </summary>
    Public Overrides Sub Decommission()
      Try
        Me.m_LnsDevice.DeCommission()
      Catch ex As COMException
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        Throw
      End Try
    End Sub

    ''' <summary>
    ''' Loads the specified image file.
    ''' </summary>
    ''' <param name="filePath">The image file path.</param>
    ''' <exception cref="FileNotFoundException"></exception>
    ''' <exception cref="InvalidImageFileException"></exception>
    Public Overrides Sub LoadImage(ByVal filePath As String)
      ' Checked up front so that a missing file raises FileNotFoundException rather than an LNS
      ' error.
      If Not File.Exists(filePath) Then
        Throw New FileNotFoundException("Could not open the specified application device image file.", filePath)
      End If

      Try
        Me.m_LnsDevice.AppImagePath = filePath
        Me.m_LnsDevice.Load()
      Catch ex As COMException
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        ' The offset from &H80040000 is compared with 17011. That code is turned into
        ' InvalidImageFileException, and every other COM error is rethrown unchanged.
        If ex.ErrorCode - &H80040000 = 17011 Then
          Throw New InvalidImageFileException(ex.Message, filePath, ex.InnerException)
        Else
          Throw
        End If
      Catch ex As Exception
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        Throw
      End Try
    End Sub

#End Region 'Public Overridable Methods

    ''Public Methods
#Region "Public Methods"

    ''' <summary>
    ''' Upgrades the device to the specified device template.
    ''' </summary>
    ''' <param name="deviceTemplate">The new device template.</param>
    Public Sub Upgrade(ByVal deviceTemplate As LnsDeviceTemplate)
      Try
        ' The upgrade runs inside a network transaction, and any failure cancels it before the
        ' exception propagates.
        CType(Me.Network, LonNetwork).StartTransaction()
        Me.m_LnsDevice.Upgrade(deviceTemplate.LnsInteropDeviceTemplate, 0)
        CType(Me.Network, LonNetwork).CommitTransaction()
      Catch ex As COMException
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        CType(Me.Network, LonNetwork).CancelTransaction()
        Throw
      Catch ex As Exception
        Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        CType(Me.Network, LonNetwork).CancelTransaction()
        Throw
      End Try
    End Sub

#End Region 'Public Methods

    ''Overridable Methods
#Region "Overridable Methods"

    Public Overrides Function GetSnvtDescriptorTable() As SnvtDescriptorTable
      ' The template is looked up by program ID text on each call. Host-based templates have no
      ' SNVT table, so Nothing is returned for them.
      Dim deviceTemplate As LnsDeviceTemplate = CType(Network, LnsNetwork).GetDeviceTemplate(ProgramId.ToString())
      If deviceTemplate.IsHostBased Then Return Nothing

      ' The table template is stored on the shared device template and created only once. The
      ' descriptor table is cached per device.
      If deviceTemplate.SnvtTableTemplate Is Nothing Then
        deviceTemplate.SnvtTableTemplate = New LnsSnvtTableTemplate(deviceTemplate)
      End If

      If Me.m_SnvtDescriptorTable Is Nothing Then
        Me.m_SnvtDescriptorTable = New LnsSnvtDescriptorTable(deviceTemplate.SnvtTableTemplate, Me)
      End If

      Return Me.m_SnvtDescriptorTable
    End Function

#End Region 'Overridable Methods

    ''Friend Methods
#Region "Friend Methods"

    Friend Function GetMessagePoint() As LcaMsgMonitorPoint
      Return DirectCast(m_LnsDevice.GetMessagePoint(0), LcaMsgMonitorPoint)
    End Function

#End Region 'Friend Methods

    ''Private Methods
#Region "Private Methods"

#End Region 'Private Methods

    Public Overrides Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
      ' The unique identifier of an LNS device is its LCA handle as text, compared without regard
      ' to case.
      If uid.Equals(Handle.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
        Return Me
      Else
        Return Nothing
      End If
    End Function
  End Class
End Namespace
