' Models a device reached through an AX object server: its identity (handle, name, program ID,
' Neuron ID, subnet and node), its state and its sub-object collections. A device is built either
' empty or from a node of network-tree attributes. When built from XML or filled from a template
' entry, the program ID selects an XML device template. If one exists, its LMOS and NVS sections
' become loaders for the LonMark object and network variable collections; otherwise an AX loader
' is used that knows only how many LonMark objects there are. Most operations, from state refresh
' to commissioning and custom properties, go to the AXObjectServer communication layer with this
' device as argument.
Imports System.Xml
Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Lon.AX
Public Class AXDevice
    Inherits LonDevice
    Implements IAXEntity
    Implements ICustomPropertyProvider

#Region "public constructor(IDeviceContainer owner)"

    ''' <summary>
    ''' No template is consulted here, so LonMarkObjects keeps the AX loader that
    ''' InitializeFromTemplate and NumberOfLonMarkObjects cast to.
    ''' </summary>
    Public Sub New(ByVal owner As IDeviceContainer)
        MyBase.New(owner)
        Dim lonMarkObjectCollectionLoader As New AXLonMarkObjectCollectionLoader()
        m_LonMarkObjects = New GenericNetworkObjectCollection(Of ILonMarkObject)(Me, "LonMarkObjects",
                                                                                  lonMarkObjectCollectionLoader)
        SubObjects.Add(m_LonMarkObjects)
        m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables")
        SubObjects.Add(m_NetworkVariables)
        m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files",
                                                                               New AXDatabaseFilesCollectionLoader())
        AddSubObjectCollection(m_DatabaseFiles)
    End Sub

    ''' <summary>
    ''' Attribute names are the description texts of NetworkTreeBuildOptions members. Each missing
    ''' attribute falls back to the default given in its call: an empty string, ProgramIdInfo.Empty,
    ''' DeviceState.Undefined, False or 0.
    ''' </summary>
    Public Sub New(ByVal owner As IDeviceContainer, ByVal xmlNode As XmlNode)
        MyBase.New(owner)
        'Handle
        Dim param As String = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Handle)
        m_Handle = XmlTools.GetAttributeValue(param, xmlNode, String.Empty)
        'Device name
        param = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Name)
        m_Name = XmlTools.GetAttributeValue(param, xmlNode, String.Empty)
        'ProgramId 
        param = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.ProgramId)
        m_ProgramId = New ProgramIdInfo(XmlTools.GetAttributeValue(param, xmlNode, ProgramIdInfo.Empty))
        'NeuronId
        param = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.NeuronId)
        m_NeuronId = XmlTools.GetAttributeValue(param, xmlNode, String.Empty)
        'State
        param = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.DeviceState)
        m_State = CType(XmlTools.GetAttributeValue(param, xmlNode, DeviceState.Undefined), DeviceState)
        'Commissionned 
        param = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Commissionned)
        m_Commissionned = XmlTools.GetAttributeValue(param, xmlNode, False)

        'LonWorks subnetId
        param = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.LonworksSubnetId)
        m_SubnetId = XmlTools.GetAttributeValue(param, xmlNode, 0)
        'LonWorks nodeId
        param = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.LonworksNodeId)
        m_NodeId = XmlTools.GetAttributeValue(param, xmlNode, 0)
        ' ProgramId must already be read at this point because the template lookup is keyed on it.
        ' Without a template, the collections are created with the AX loader, and its LonMark
        ' object count comes from the node, defaulting to 0.
        If Not InitializeFromXmlDeviceTemplate() Then
            Dim lonMarkObjectCollectionLoader As New AXLonMarkObjectCollectionLoader()
            m_LonMarkObjects = New GenericNetworkObjectCollection(Of ILonMarkObject)(Me, "LonMarkObjects",
                                                                                      lonMarkObjectCollectionLoader)
            SubObjects.Add(m_LonMarkObjects)
            m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables")
            SubObjects.Add(m_NetworkVariables)
            Dim numberOfLonMarkObjects As Integer =
                XmlTools.GetAttributeValue(
                    EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions),
                                                       NetworkTreeBuildOptions.LonMarkObjectCount), xmlNode, 0)
            lonMarkObjectCollectionLoader.NumberOfLonMarkObjects = numberOfLonMarkObjects
        End If

        ' Files are set up whether or not a template was found.
        m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files",
                                                                               New AXDatabaseFilesCollectionLoader())
        AddSubObjectCollection(m_DatabaseFiles)
    End Sub

#End Region

#Region "public sub InitializeFromTemplate(TemplateDeviceInfo templateInfo)"

    ''' <summary>
    ''' Copies identity from a template entry, then fills LonMark objects from that entry when no
    ''' XML device template matches the new program ID. That path casts
    ''' LonMarkObjects.CollectionLoader to AXLonMarkObjectCollectionLoader, so it relies on a
    ''' collection created without a template.
    ''' </summary>
    Public Sub InitializeFromTemplate(ByVal templateInfo As TemplateDeviceInfo)
        m_Commissionned = templateInfo.Commissionned
        m_Name = templateInfo.Name
        m_NeuronId = templateInfo.NeuronId
        m_ProgramId = New ProgramIdInfo(templateInfo.ProgramId)
        m_State = templateInfo.State
        m_Handle = templateInfo.DeviceHandle
        If Not InitializeFromXmlDeviceTemplate() Then
            CType(LonMarkObjects.CollectionLoader, AXLonMarkObjectCollectionLoader).NumberOfLonMarkObjects = _
                templateInfo.NumberOfLonMarkObjects
            For Each lmoInfo As TemplateLmoInfo In templateInfo.LonMarkObjects
                ' The loader is cleared so the collection does not fetch objects itself. Each
                ' object joins the collection before it is filled from its template entry.
                LonMarkObjects.CollectionLoader = Nothing
                Dim lmo As New AXLonMarkObject(Me)
                LonMarkObjects.FastAdd(lmo)
                lmo.InitializeFromTemplate(lmoInfo)
            Next
        End If
    End Sub

#End Region
#Region "public sub InitializeFromXmlDeviceTemplate"
    ''' <summary>
    ''' Returns False and changes nothing when the template manager has no content for the current
    ''' ProgramId; otherwise it applies the template and returns True.
    ''' </summary>
    Public Function InitializeFromXmlDeviceTemplate() As Boolean
        Dim templateContent As String = LonXmlDeviceTemplateManager.GetTemplate(ProgramId)
        If String.IsNullOrEmpty(templateContent) Then
            Return False
        Else
            InitializeFromDeviceTemplate(templateContent)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Acts only once per instance. After the flag is set, later calls leave the collections as
    ''' they are, including calls made through SetProgramId and Commission.
    ''' </summary>
    Public Overrides Sub InitializeFromDeviceTemplate(ByVal templateFileXml As System.String)
        If m_HasBeenInitializedWithTemplate = False Then
            Dim templateDoc As New XmlDocument()
            templateDoc.LoadXml(templateFileXml)
            Dim deviceNode As XmlNode = templateDoc.SelectSingleNode("/DeviceTemplate")
            ' The program ID written in the template replaces the one used to find it.
            m_ProgramId = New ProgramIdInfo(XmlTools.GetAttributeValue("programId", deviceNode))

            ' Collections are created here only if no constructor made them. Existing ones keep
            ' their identity; they are reinitialized and receive new loaders.
            If (m_LonMarkObjects Is Nothing) Then
                m_LonMarkObjects = New GenericNetworkObjectCollection(Of ILonMarkObject)(Me, "LonMarkObjects")
                SubObjects.Add(m_LonMarkObjects)
            End If

            If (m_NetworkVariables Is Nothing) Then
                m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables")
                SubObjects.Add(m_NetworkVariables)
            End If

            LonMarkObjects.Reinitialize()
            NetworkVariables.Reinitialize()

            ' Each loader gets the whole document, an absolute XPath and the AX type to create for
            ' matched nodes.
            LonMarkObjects.CollectionLoader = New LonXmlEntityCollectionLoader(templateDoc, "/DeviceTemplate/LMOS/LMO", GetType(AXLonMarkObject))

            NetworkVariables.CollectionLoader = New LonXmlEntityCollectionLoader(templateDoc, "/DeviceTemplate/NVS/NV", GetType(AXNetworkVariable))

            m_HasBeenInitializedWithTemplate = True
        End If
    End Sub
#End Region

#Region "property NumberOfLonMarkObjects"

    ''' <summary>
    ''' Reads the count held by the AX loader. This works only while LonMarkObjects still uses that
    ''' loader type, and not after an XML template has replaced it or InitializeFromTemplate has
    ''' cleared it.
    ''' </summary>
    Public ReadOnly Property NumberOfLonMarkObjects() As Integer
        Get
            Return CType(LonMarkObjects.CollectionLoader, AXLonMarkObjectCollectionLoader).NumberOfLonMarkObjects
        End Get
    End Property

#End Region
#Region "public override string Name"
    Public Overrides Property Name() As System.String
        Get
            Return m_Name
        End Get
        Set(ByVal value As System.String)
            m_Name = value
        End Set
    End Property
    Private m_Name As String
#End Region
#Region "public override ProgramIdInfo ProgramId"
    Public Overrides ReadOnly Property ProgramId() As ProgramIdInfo

        Get
            Return m_ProgramId
        End Get
    End Property
    Private m_ProgramId As ProgramIdInfo
#End Region
#Region "public override DeviceState State"
    Public Overrides ReadOnly Property State() As DeviceState
        Get
            Return m_State
        End Get
    End Property
    Private m_State As DeviceState = DeviceState.Undefined
#End Region
#Region "public override bool Commissionned"
    Public Overrides ReadOnly Property Commissionned() As Boolean
        Get
            Return m_Commissionned
        End Get
    End Property
    Private m_Commissionned As Boolean
#End Region
#Region "NeuronId"
    Private m_NeuronId As String
    Public Overrides ReadOnly Property NeuronId() As String
        Get
            Return m_NeuronId
        End Get
    End Property
#End Region
#Region "public override int SubnetId"
    Public Overrides ReadOnly Property SubnetId() As Integer
        Get
            Return m_SubnetId
        End Get
    End Property
    Private m_SubnetId As Integer
#End Region
#Region "public override int NodeId"
    Public Overrides ReadOnly Property NodeId() As Integer
        Get
            Return m_NodeId
        End Get
    End Property
    Private m_NodeId As Integer
#End Region
#Region "LonMarkObjects"
    Public Overrides ReadOnly Property LonMarkObjects() As GenericNetworkObjectCollection(Of ILonMarkObject)
        Get
            Return m_LonMarkObjects
        End Get
    End Property
    Private m_LonMarkObjects As GenericNetworkObjectCollection(Of ILonMarkObject)
#End Region
#Region "NetworkVariables"
    Public Overrides ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of INetworkVariable)
        Get
            Return m_NetworkVariables
        End Get
    End Property
    Private m_NetworkVariables As GenericNetworkObjectCollection(Of INetworkVariable)
#End Region
#Region "DatabaseFiles"
    Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
        Get
            Return m_DatabaseFiles
        End Get
    End Property
    Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
#End Region
#Region "private Dictionary(Of Integer, AXNetworkVariable) m_AllNetworkVariables"
    Friend ReadOnly Property AllNetworkVariables() As Dictionary(Of Integer, AXNetworkVariable)
        Get
            Return m_AllNetworkVariables
        End Get
    End Property
    ''' <summary>
    ''' Registry of network variables keyed by Index; LonMark object initialization fills it through
    ''' AddNetworkVariableReference.
    ''' </summary>
    Private ReadOnly m_AllNetworkVariables As New Dictionary(Of Integer, AXNetworkVariable)
#End Region
#Region "public sub AddNetworkVariableReference(AXNetworkVariable nv)"
    ''' <summary>
    ''' Replaces any entry with the same Index, so the last variable registered for an index wins
    ''' and Add does not throw on a duplicate key.
    ''' </summary>
    Friend Sub AddNetworkVariableReference(ByVal nv As AXNetworkVariable)
        If m_AllNetworkVariables.ContainsKey(nv.Index) = True Then
            m_AllNetworkVariables.Remove(nv.Index)
        End If
        m_AllNetworkVariables.Add(nv.Index, nv)
    End Sub
#End Region
#Region "public sub RefreshConfigurationProperties"
    ''' <summary>
    ''' Like the other server calls in this class, this casts ObjectServer to AXObjectServer and
    ''' passes the device itself to the communication layer, so the device must belong to such a
    ''' server.
    ''' </summary>
    Public Sub RefreshConfigurationProperties()
        CType(ObjectServer, AXObjectServer).CommunicationLayer.RefreshDeviceConfigurationProperties(Me)
    End Sub
#End Region
#Region "public override ExplicitMessage SendMessage"
    Public Overrides Function SendMessage(ByVal message As ExplicitMessage) As ExplicitMessage
        Return CType(ObjectServer, AXObjectServer).CommunicationLayer.SendDeviceMessage(Me, message)
    End Function
#End Region
#Region "public override MultipleConfigurationPropertyManager CreateMultipleConfigurationPropertyManager"
    Public Overrides Function CreateMultipleConfigurationPropertyManager() As MultipleConfigurationPropertyManager
        Return New AXMultipleConfigurationPropertyManager()
    End Function
#End Region

#Region "public override DatabaseFile AddDatabaseFile(string filename)"
    Public Overrides Function AddDatabaseFile(ByVal filename As String) As DatabaseFile
        Dim databaseFile As New AXDatabaseFile(Me, filename)
        DatabaseFiles.Add(databaseFile)
        Return databaseFile
    End Function

    Public Overrides Sub RemoveDatabaseFile(ByVal filename As String)
        CType(ObjectServer, AXObjectServer).CommunicationLayer.RemoveDatabaseFile(Me, filename)
    End Sub
#End Region
#Region "public override MessageTagMonitor CreateMessageTagMonitor"
    Public Overrides Function CreateMessageTagMonitor(ByVal messageTagName As String, ByVal messageCode As Integer) As MessageTagMonitor
        Return CType(ObjectServer, AXObjectServer).CommunicationLayer.CreateMessageTagMonitor(Me, messageTagName, messageCode)
    End Function
#End Region
#Region "protected override void InternalRefreshState"
    ''' <summary>
    ''' A closed server and any exception from the communication layer both yield
    ''' CannotCommunicateWithDevice. Nothing happens when there is no object server.
    ''' </summary>
    Protected Overrides Sub InternalRefreshState()
        If ObjectServer IsNot Nothing Then
            Dim state As DeviceState
            Try
                If (ObjectServer.IsOpen) Then
                    state = CType(ObjectServer, AXObjectServer).CommunicationLayer.GetDeviceState(Me)
                Else
                    state = DeviceState.CannotCommunicateWithDevice
                End If
            Catch ex As Exception
                state = DeviceState.CannotCommunicateWithDevice
            Finally
                ' Runs in Finally, so the comparison also happens after a caught failure. The
                ' event carries the old and new state and is raised only on a real change; m_State
                ' is updated first, so handlers that read State see the new value.
                If m_State <> state Then
                    Dim e As New DeviceStateChangedEventArgs(Me, m_State, state)
                    m_State = state
                    OnDeviceStateChanged(e)
                End If
            End Try
        End If
    End Sub
#End Region
#Region "sub Reset"
    Public Overrides Sub Reset()
        ' Sent through SendMessage as an unacknowledged SetDeviceMode write with a one-byte
        ' payload; the returned message is discarded.
        Dim resetMessage As New ExplicitMessage(ExplicitMessageType.Write, ExplicitMessageCode.SetDeviceMode)
        resetMessage.ServiceType = ExplicitMessageServiceType.Unacknowledged
        resetMessage.Data = New Byte() {2}
        SendMessage(resetMessage)
    End Sub
#End Region
#Region "Commission sub"
    ''' <summary>
    ''' Commissioning comes first, and only a different program ID then triggers a template reload.
    ''' If the reload throws, the previous program ID is restored before the exception is rethrown,
    ''' but the commissioning itself is not reverted.
    ''' </summary>
    Public Overrides Sub Commission(ByVal neuronId As String, ByVal programId As ProgramIdInfo)
        CType(ObjectServer, AXObjectServer).CommunicationLayer.CommissionDevice(Me, neuronId, programId)
        If programId <> Me.ProgramId Then
            Dim oldProgramId As ProgramIdInfo = m_ProgramId
            Try
                m_ProgramId = programId
                InitializeFromXmlDeviceTemplate()
            Catch
                m_ProgramId = oldProgramId
                Throw
            End Try
        End If
    End Sub
#End Region
#Region "Decommission sub"
    Public Overrides Sub Decommission()
        Throw New NotSupportedException()
    End Sub
#End Region
#Region "load image sub"
    Public Overrides Sub LoadImage(ByVal filePath As String)
        Throw New NotSupportedException()
    End Sub
#End Region
#Region "GetSnvtDescriptorTable method"
    Public Overrides Function GetSnvtDescriptorTable() As SnvtDescriptorTable
        Throw New NotImplementedException()
    End Function
#End Region
#Region "sub SetProgramId"
    ''' <summary>
    ''' Changes the program ID without contacting the device and requests the template for the new
    ''' ID, discarding the Boolean result.
    ''' </summary>
    Public Sub SetProgramId(ByVal programId As ProgramIdInfo)
        m_ProgramId = programId
        InitializeFromXmlDeviceTemplate()
    End Sub
#End Region
#Region "function IsCustomPropertiesSupported"
    Public Function IsCustomPropertiesSupported() As Boolean Implements ICustomPropertyProvider.IsCustomPropertiesSupported
        Return CType(ObjectServer, AXObjectServer).CommunicationLayer.IsCustomPropertiesSupported()
    End Function
#End Region
#Region "function GetCustomPropertyValue(name as string) as string"
    Public Function GetCustomPropertyValue(ByVal name As String) As String Implements ICustomPropertyProvider.GetCustomPropertyValue
        Return CType(ObjectServer, AXObjectServer).CommunicationLayer.GetCustomPropertyValue(Me, name)
    End Function
#End Region
#Region "sub SetCustomPropertyValue(name as string, value as string)"
    Public Sub SetCustomPropertyValue(ByVal name As String, ByVal value As String) Implements ICustomPropertyProvider.SetCustomPropertyValue
        CType(ObjectServer, AXObjectServer).CommunicationLayer.SetCustomPropertyValue(Me, name, value)
    End Sub
#End Region
#Region "GetDeviceByUniqueIdentifier"
    ''' <summary>
    ''' Matches only this device's own handle, ignoring case; any other identifier returns Nothing.
    ''' </summary>
    Public Overrides Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
        If uid.Equals(Handle, StringComparison.InvariantCultureIgnoreCase) = True Then
            Return Me
        End If
        Return Nothing
    End Function
#End Region
#Region "#EnabledForCommunication"
    ''' <summary>
    ''' A device counts as enabled for communication exactly when it is commissioned.
    ''' </summary>
    Public Overrides ReadOnly Property IsEnabledForCommunication As Boolean
        Get
            Return Commissionned
        End Get
    End Property
#End Region
#Region "public property Handle as string"
    Public ReadOnly Property Handle As String
        Get
            Return m_Handle
        End Get
    End Property
    Dim m_Handle As String
#End Region
#Region "public overrides readonly property AccessKeyValue as string"
    ''' <summary>
    ''' Key of the form address:port-handle, built from the server endpoint and this device's
    ''' handle, so equal handles on different endpoints give different keys.
    ''' </summary>
    Public Overrides ReadOnly Property AccessKeyValue As String
        Get
            With CType(ObjectServer, AXObjectServer)
            Return String.Format("{0}:{1}-{2}", .ServerEndPoint.Address.ToString, .ServerEndPoint.Port.ToString, Handle)
            End With
        End Get
    End Property
#End Region

End Class
End Namespace
