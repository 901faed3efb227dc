' Represents an AX device in the network tree, built from an XML tree node, from a template
' record, or created empty in code. Its LonMark objects and network variables come from one of two
' kinds of loader. If no XML device template exists for the program ID, a count-based loader is
' used. Otherwise InitializeFromDeviceTemplate installs XML entity loaders, guarded by a flag so
' that a template is applied once per program ID. Operations that talk to the device, such as
' state refresh, messages, commissioning, file removal, custom properties and CP refresh, go
' through the communication layer of the object server, which must therefore be an AXObjectServer.
Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Network.Data.Lon.ComponentModel
Imports Braretix.Network.Data.Lon.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml


Namespace Lon.AX

    ''' <summary>
    '''     Represents the implementation of the <see cref="LonDevice" /> class for the
    '''     AX family of devices.
    ''' </summary>
    ''' <remarks>
    '''     This class uses the features provided by the AX device in order to offer the tools (also known as services)
    '''     that the end user needs to manipulate such a device.
    ''' </remarks>
    ''' <seealso cref="Braretix.Network.Data.Lon.LonDevice" />
    ''' <seealso cref="IAXEntity" />
    Public Class AXDevice
        Inherits LonDevice
        Implements IAXEntity
        Implements ICustomPropertyProvider

        ' Fields the members below read and write.
        Private m_Commissionned As Boolean
        Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
        Private m_Handle As String
        ''' <summary>
        ''' True once an XML device template has been applied; while it is set,
        ''' InitializeFromDeviceTemplate does nothing.
        ''' </summary>
        Private m_HasBeenInitializedWithTemplate As Boolean
        Private m_LonMarkObjects As GenericNetworkObjectCollection(Of LonMarkObject)
        Private m_Name As String
        Private m_NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
        Private m_NeuronId As String
        Private m_ProgramId As ProgramIdInfo

        ''' <summary>
        ''' Updated by InternalRefreshState, which raises the state-changed event; the State setter
        ''' below assigns it without raising any event.
        ''' </summary>
        Private m_State As DeviceState = DeviceState.Undefined
        ''' <summary>
        ''' Keyed by network variable index; AddNetworkVariableReference keeps at most one variable
        ''' per index.
        ''' </summary>
        Private m_AllNetworkVariables As New Dictionary(Of Integer, AXNetworkVariable)


#Region " Class Implementation "

#Region " Properties "

        Public Overrides Property Name As String
            Get
                Return Me.m_Name
            End Get
            Set(value As String)
                Me.m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property ProgramId As ProgramIdInfo
            Get
                Return Me.m_ProgramId
            End Get
        End Property

        Public Overrides Property State As DeviceState
            Get
                Return Me.m_State
            End Get
            Set(ByVal value As Data.Lon.DeviceState)
                Me.m_State = value
            End Set
        End Property

        Public Overrides ReadOnly Property Commissionned As Boolean
            Get
                Return Me.m_Commissionned
            End Get
        End Property
        Public Overrides Property NeuronId As String
            Get
                Return Me.m_NeuronId
            End Get
            Set(ByVal value As String)
                Me.m_NeuronId = value
            End Set
        End Property
        Public ReadOnly Property NumberOfLonMarkObjects() As Integer
            Get
                ' The count-based loader gives the count it was told. Once an XML template loader
                ' is installed, or InitializeFromTemplate has cleared the loader, the collection
                ' itself is counted.
                Dim loader As AXLonMarkObjectCollectionLoader = TryCast(Me.LonMarkObjects.CollectionLoader, AXLonMarkObjectCollectionLoader)
                Return If(loader IsNot Nothing, loader.NumberOfLonMarkObjects, Me.LonMarkObjects.Count)
            End Get
        End Property
        Public Overrides ReadOnly Property LonMarkObjects As GenericNetworkObjectCollection(Of LonMarkObject)
            Get
                Return Me.m_LonMarkObjects
            End Get
        End Property
        Public Overrides ReadOnly Property NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
            Get
                Return Me.m_NetworkVariables
            End Get
        End Property
        Public Overrides ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return Me.m_DatabaseFiles
            End Get
        End Property

        Friend ReadOnly Property AllNetworkVariables As Dictionary(Of Integer, AXNetworkVariable)
            Get

                Return Me.m_AllNetworkVariables
            End Get
        End Property


        Public ReadOnly Property Handle As String
            Get
                Return Me.m_Handle
            End Get
        End Property


        Public Overrides ReadOnly Property IsEnabledForCommunication As Boolean
            Get
                ' Only a commissioned device is reported as enabled for communication.
                Return Me.Commissionned
            End Get
        End Property

        Public Overrides ReadOnly Property AccessKeyValue As String

            Get
                ' Produces "address:port-handle" from the object server's endpoint and this
                ' device's Handle; two devices on the same server differ only by handle.
                With DirectCast(Me.ObjectServer, AXObjectServer)
                    Return String.Format("{0}:{1}-{2}",
                                              .ServerEndPoint.Address.ToString(),
                                              .ServerEndPoint.Port.ToString(),
                                              Me.Handle)

                End With

            End Get
        End Property


#End Region

#Region " Constructors "

        ''' <summary>
        '''     Creates a standalone instance of the <see cref="AXDevice" /> class.
        ''' </summary>
        ''' <remarks>
        '''     This constructor is used to programmatically create the <see cref="AXDevice" /> objects.
        ''' </remarks>
        ''' <param name="owner">
        '''     The <see cref="IDeviceContainer" /> object that contains the device to be created.
        ''' </param>
        Public Sub New(ByVal owner As IDeviceContainer)
            ' The empty device starts with a count-based LonMark object loader, whose count
            ' defaults to that loader's own value, and with network variables that have no loader.
            MyBase.New(owner)

            'Create the default collections
            Dim loader As New AXLonMarkObjectCollectionLoader()
            Me.m_LonMarkObjects = New GenericNetworkObjectCollection(Of LonMarkObject)(Me, "LonMarkObjects", loader)
            Me.SubObjects.Add(Me.m_LonMarkObjects)

            Me.m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables")
            Me.SubObjects.Add(Me.m_NetworkVariables)

            Me.m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", New AXDatabaseFilesCollectionLoader)
            ' Database files are always loaded through AXDatabaseFilesCollectionLoader, whichever
            ' constructor runs.
            Me.AddSubObjectCollection(Me.m_DatabaseFiles)
        End Sub

        ''' <summary>
        '''     Creates a sub object instance of the <see cref="AXDevice" /> class.
        ''' </summary>
        ''' <remarks>
        '''     This constructor is used by an object server (or an object collection loader) when building an object tree.
        ''' </remarks>
        ''' <param name="owner">
        '''     The <see cref="DeviceFolder" /> object that contains this device.
        ''' </param>
        ''' <param name="xmlNode">
        '''     The xml node in which the device properties are defined.
        ''' </param>
        Public Sub New(ByVal owner As IDeviceContainer, ByVal xmlNode As System.Xml.XmlNode)
            MyBase.New(owner)

            ' Each attribute name is the description of a NetworkTreeBuildOptions member; missing
            ' attributes fall back to the defaults given here.
            Me.m_Handle = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Handle), xmlNode, String.Empty)
            Me.m_Name = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Name), xmlNode, String.Empty)
            ' The program ID must be set before the template lookup below, because the lookup is
            ' keyed by it.
            Me.m_ProgramId = New ProgramIdInfo(XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.ProgramId), xmlNode, ProgramIdInfo.Empty))
            Me.m_NeuronId = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.NeuronId), xmlNode, String.Empty)
            Me.m_State = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.DeviceState), xmlNode, DeviceState.Undefined)
            Me.m_Commissionned = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Commissionned), xmlNode, False)
            Me.SubnetId = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.LonworksSubnetId), xmlNode, 0)
            Me.NodeId = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.LonworksNodeId), xmlNode, 0)

            ' If a template exists for the program ID, it creates both collections with XML
            ' loaders. Otherwise the count-based loader gets the LMO count from the node,
            ' defaulting to 0.
            If Not Me.InitializeFromXmlDeviceTemplate() Then
                Dim numberOfLmos As Integer
                Dim propertyName As String

                'Create the default collections
                Dim loader As New AXLonMarkObjectCollectionLoader
                Me.m_LonMarkObjects = New GenericNetworkObjectCollection(Of LonMarkObject)(Me, "LonMarkObjects", loader)
                Me.SubObjects.Add(Me.m_LonMarkObjects)

                Me.m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables")
                Me.SubObjects.Add(Me.m_NetworkVariables)

                propertyName = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.LonMarkObjectCount)
                numberOfLmos = XmlTools.GetAttributeValue(propertyName, xmlNode, 0)
                loader.NumberOfLonMarkObjects = numberOfLmos
            End If

            Me.m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", New AXDatabaseFilesCollectionLoader)
            Me.AddSubObjectCollection(Me.m_DatabaseFiles)
        End Sub

        ''' <summary>
        ''' Copies the template record's identity fields first, so that the XML template lookup
        ''' below uses the template's program ID.
        ''' </summary>
        Public Sub InitializeFromTemplate(templateInfo As TemplateDeviceInfo)
            Me.m_Commissionned = templateInfo.Commissionned
            Me.m_Name = templateInfo.Name
            Me.m_NeuronId = templateInfo.NeuronId
            Me.m_ProgramId = New ProgramIdInfo(templateInfo.ProgramId)
            Me.m_State = templateInfo.State
            Me.m_Handle = templateInfo.DeviceHandle

            If Not Me.InitializeFromXmlDeviceTemplate() Then
                ' Needs the count-based loader still in place; this holds after the first
                ' constructor, but the cast fails if the loader has already been replaced or
                ' cleared.
                DirectCast(Me.LonMarkObjects.CollectionLoader, AXLonMarkObjectCollectionLoader).NumberOfLonMarkObjects = templateInfo.NumberOfLonMarkObjects

                For Each lmoInfo In templateInfo.LonMarkObjects
                    ' The loader is removed before each LonMark object is added, so
                    ' NumberOfLonMarkObjects counts the collection from then on.
                    Me.LonMarkObjects.CollectionLoader = Nothing
                    Dim lmo As New AXLonMarkObject(Me)
                    ' The object is added to the collection before it is initialized from its
                    ' template record.
                    Me.LonMarkObjects.FastAdd(lmo)
                    lmo.InitializeFromTemplate(lmoInfo)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns True whenever a template string exists for the current program ID, even if the
        ''' device was already initialized and the call below therefore did nothing.
        ''' </summary>
        Public Function InitializeFromXmlDeviceTemplate() As Boolean
            Dim template As String = LonXmlDeviceTemplateManager.GetTemplate(Me.ProgramId)
            If String.IsNullOrEmpty(template) Then Return False
            Me.InitializeFromDeviceTemplate(template)
            Return True
        End Function
        ''' <summary>
        '''     Initializes this device with the information located in the device template.
        ''' </summary>
        ''' <param name="templateFileXml">
        '''     A string containing the xml device template.
        ''' </param>
        Public Overrides Sub InitializeFromDeviceTemplate(ByVal templateFileXml As String)
            ' Commission and SetProgramId clear the flag, so that a template found for a new
            ' program ID is loaded.
            If Me.m_HasBeenInitializedWithTemplate Then
                'The device has already been initialized from a template
                Exit Sub
            End If

            'Parse the string
            Dim xmlDoc As New System.Xml.XmlDocument
            ' With no resolver, the parser does not fetch external resources referenced by the
            ' template document.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(templateFileXml)
            Dim deviceNode As System.Xml.XmlNode = xmlDoc.SelectSingleNode("/DeviceTemplate")

            ' The program ID is overwritten with the template's own programId attribute.
            Me.m_ProgramId = New ProgramIdInfo(XmlTools.GetAttributeValue("programId", deviceNode))

            'Create the default collections if they are not already.
            If (Me.m_LonMarkObjects Is Nothing) Then
                Me.m_LonMarkObjects = New GenericNetworkObjectCollection(Of LonMarkObject)(Me, "LonMarkObjects")
                Me.SubObjects.Add(Me.m_LonMarkObjects)
            End If

            If (Me.m_NetworkVariables Is Nothing) Then
                Me.m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables")
                Me.SubObjects.Add(Me.m_NetworkVariables)
            End If

            ' Both collections are reinitialized before the XML loaders are installed. The loaders
            ' select LMO and NV entries by XPath and create AXLonMarkObject and AXNetworkVariable
            ' instances.
            Me.LonMarkObjects.Reinitialize()
            Me.NetworkVariables.Reinitialize()

            Me.LonMarkObjects.CollectionLoader = New LonXmlEntityCollectionLoader(xmlDoc, "/DeviceTemplate/LMOS/LMO", GetType(AXLonMarkObject))
            Me.NetworkVariables.CollectionLoader = New LonXmlEntityCollectionLoader(xmlDoc, "/DeviceTemplate/NVS/NV", GetType(AXNetworkVariable))

            ' Set last, so if parsing throws, the flag stays False and a later call tries again.
            Me.m_HasBeenInitializedWithTemplate = True

        End Sub

#End Region

#End Region

#Region " BcuDevice Implementation "
        ''' <summary>
        ''' An existing entry with the same Index is removed first, so that Add does not throw on a
        ''' duplicate key; the newer variable replaces the older one.
        ''' </summary>
        Friend Sub AddNetworkVariableReference(ByVal nv As AXNetworkVariable)

            If (Me.m_AllNetworkVariables.ContainsKey(nv.Index)) Then
                Me.m_AllNetworkVariables.Remove(nv.Index)
            End If

            Me.m_AllNetworkVariables.Add(nv.Index, nv)

        End Sub

        Public Sub RefreshConfigurationProperties()
            DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.RefreshDeviceConfigurationProperties(Me)
        End Sub

#End Region

#Region " LonDevice Implementation "

        ''' <summary>
        '''     Sends an explicit message to the device.
        ''' </summary>
        ''' <param name="message">
        '''     The explicit message to send.
        ''' </param>
        ''' <returns>
        '''     The command result value.
        ''' </returns>
        ''' <exception cref="System.Exception">
        '''     <paramref name="message" /> cannot be sent to the device.
        ''' </exception>
        Public Overrides Function SendMessage(ByVal message As ExplicitMessage) As ExplicitMessage
            ' The reply is whatever the communication layer returns; failures surface as
            ' exceptions from that layer.
            Return DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.SendDeviceMessage(Me, message)
        End Function

        Public Overrides Function CreateMultipleConfigurationPropertyManager() As MultipleConfigurationPropertyManager
            Return New AXMultipleConfigurationPropertyManager()
        End Function

        Public Overrides Function AddDatabaseFile(ByVal filename As String) As DatabaseFile
            ' Adds the file to the local collection only; nothing is written to the device here.
            Dim nv As New AXDatabaseFile(Me, filename)
            Me.DatabaseFiles.Add(nv)

            Return nv
        End Function

        Public Overrides Sub RemoveDatabaseFile(ByVal filename As String)
            ' Removes the file through the communication layer; the local DatabaseFiles collection
            ' is not changed here.
            DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.RemoveDatabaseFile(Me, filename)

        End Sub

        Public Overrides Function CreateMessageTagMonitor(ByVal messageTagName As String, ByVal messageCode As Integer) As MessageTagMonitor

            Return DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.CreateMessageTagMonitor(Me, messageTagName, messageCode)

        End Function

        ''' <summary>
        ''' Without an object server the state is left unchanged and no event is raised.
        ''' </summary>
        Protected Overrides Sub InternalRefreshState()
            If (Me.ObjectServer Is Nothing) Then Exit Sub
            Dim previousState As DeviceState

            Try

                ' A closed server or any exception from the query maps to
                ' CannotCommunicateWithDevice. The exception is not rethrown, so a refresh never
                ' fails from the caller's side.
                If (Me.ObjectServer.IsOpen) Then
                    previousState = DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.GetDeviceState(Me)
                Else
                    previousState = Data.Lon.DeviceState.CannotCommunicateWithDevice
                End If

            Catch ex As Exception
                previousState = Data.Lon.DeviceState.CannotCommunicateWithDevice
            Finally
                ' The event args take the old state before m_State is updated, and the update
                ' happens before OnDeviceStateChanged, so handlers see the new State. No event is
                ' raised when the state is unchanged.
                If (Me.m_State <> previousState) Then
                    Dim args As New DeviceStateChangedEventArgs(Me, Me.m_State, previousState)
                    Me.m_State = previousState
                    Me.OnDeviceStateChanged(args)
                End If
            End Try
        End Sub

        ''' <summary>
        '''     Resets the device application.
        ''' </summary>
        Public Overrides Sub Reset()
            Dim message As New ExplicitMessage(ExplicitMessageType.Write, ExplicitMessageCode.SetDeviceMode)
            ' The message is sent unacknowledged, and the reply from SendMessage is discarded.
            message.ServiceType = ExplicitMessageServiceType.Unacknowledged
            message.Data = {&H2}

            Me.SendMessage(message)
        End Sub

        ''' <summary>
        '''     Commissions the current <see cref="Device" /> object.
        ''' </summary>
        ''' <param name="neuronId">
        '''     The neuron identifier that will be used to commission the device.
        ''' </param>
        ''' <param name="programId">
        '''     The <see cref="ProgramIdInfo">program Id.</see>
        '''     associated with the device <paramref name="neuronId" />.
        ''' </param>
        Public Overrides Sub Commission(ByVal neuronId As String, ByVal programId As ProgramIdInfo)
            ' The device is commissioned first. Only if the program ID differs is the template
            ' reloaded for the new ID.
            DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.CommissionDevice(Me, neuronId, programId)
            If (programId <> Me.ProgramId) Then
                Dim previousProgramId As ProgramIdInfo = Me.m_ProgramId
                ' If loading the template throws, the previous program ID is restored and the
                ' error is rethrown. The template flag stays cleared, so a later call can load a
                ' template again.
                Try
                    Me.m_ProgramId = programId
                    Me.m_HasBeenInitializedWithTemplate = False
                    ' If no template exists for the new ID, the existing collections and loaders
                    ' are kept as they are.
                    Me.InitializeFromXmlDeviceTemplate()
                Catch ex As Exception
                    Me.m_ProgramId = previousProgramId
                    Throw
                End Try
            End If
        End Sub

        Public Overrides Sub Decommission()
            ' Decommissioning, image loading and reading the SNVT descriptor table all throw
            ' NotSupportedException for this device family.
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub LoadImage(ByVal filePath As String)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Function GetSnvtDescriptorTable() As SnvtDescriptorTable
            Throw New NotSupportedException()
        End Function

#End Region

        ''' <summary>
        ''' Same template reload as Commission but without talking to the device and without
        ''' rollback: if loading throws, the new program ID stays set.
        ''' </summary>
        Public Sub SetProgramId(ByVal programId As ProgramIdInfo)
            Me.m_ProgramId = programId
            Me.m_HasBeenInitializedWithTemplate = False
            Me.InitializeFromXmlDeviceTemplate()
        End Sub
#Region " ICustomPropertyProvider Implementation "

        Function IsCustomPropertiesSupported() As Boolean Implements ICustomPropertyProvider.IsCustomPropertiesSupported
            ' The custom property calls are passed straight to the communication layer with this
            ' device.
            Return DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.IsCustomPropertiesSupported()
        End Function
        Function GetCustomPropertyValue(ByVal name As String) As String Implements ICustomPropertyProvider.GetCustomPropertyValue
            Return DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.GetCustomPropertyValue(Me, name)
        End Function

        Sub SetCustomPropertyValue(ByVal name As String, ByVal value As String) Implements ICustomPropertyProvider.SetCustomPropertyValue
            DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.SetCustomPropertyValue(Me, name, value)
        End Sub

#End Region

        Public Overrides Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
            ' Matches the handle case-insensitively; uid must not be Nothing, because Equals is
            ' called on it. Any other value gives Nothing.
            If uid.Equals(Handle, StringComparison.InvariantCultureIgnoreCase) = True Then
                Return Me
            End If
            Return Nothing
        End Function

    End Class
End Namespace
