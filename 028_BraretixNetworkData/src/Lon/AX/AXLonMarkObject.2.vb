' Represents a LonMark functional block of an AX device, with its own network variables,
' configuration properties and database files. Template entries can fill it: repeated CP names
' grow element arrays, and NCIs also add network variables to the device. An XML template node can
' fill it instead: its NV and CP sections become loaders. Requests are written into nviRequest of
' the object with TypeIndex 0 and spaced at least 500 ms apart by a per-instance timer; GetStatus
' reads the reply from nvoStatus.
Imports System.Xml
Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Xml
Imports System.Timers

Namespace Lon.AX
Public Class AXLonMarkObject
    Inherits LonMarkObject
    Implements IAXEntity

#Region "public constructor(LonDevice owner)"

    Public Sub New(ByVal owner As LonDevice)
        MyBase.New(owner)
        m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables")
        SubObjects.Add(m_NetworkVariables)
        m_ConfigurationProperties = New GenericNetworkObjectCollection(Of IConfigurationProperty)(Me, "Configuration Properties")
        SubObjects.Add(m_ConfigurationProperties)
        m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", _
                                                                               New AXDatabaseFilesCollectionLoader())
        AddSubObjectCollection(m_DatabaseFiles)
        ' Interval in milliseconds that must pass after a request before SendRequest writes the
        ' next one; m_Timer_Elapsed ends the wait.
        m_Timer.Interval = 500
    End Sub

#End Region
#Region "public sub InitializeFromTemplate(TemplateLmoInfo templateInfo)"
    Friend Sub InitializeFromTemplate(ByVal templateInfo As TemplateLmoInfo)
        m_Name = templateInfo.Name
        m_ProgrammaticName = templateInfo.Name
        m_TypeIndex = templateInfo.TypeIndex
        ' An entry whose name already exists adds another element to that CP, numbered by the
        ' current element count. A second entry named "x" thus becomes element 1, with its own raw
        ' value.
        For Each cpInfo As TemplateCpInfo In templateInfo.ConfigurationProperties
            ' multiple elements case (CpInfo to be considered as array -> add element)
            Dim cp As AXConfigurationProperty = CType(ConfigurationProperties(cpInfo.Name), AXConfigurationProperty)
            Dim element As AXConfigurationPropertyElement
            If cp Is Nothing Then
                cp = New AXConfigurationProperty(Me)
                m_ConfigurationProperties.FastAdd(cp)
                cp.InitializeFromTemplate(cpInfo)
            Else
                element = New AXConfigurationPropertyElement(cp, cp.Elements.Count, cpInfo.BcsName)
                element.FastSetRawValue(cpInfo.RawValue)
                cp.Elements.Add(element)
            End If
        Next

        For Each nciInfo As TemplateNciInfo In templateInfo.Ncis
            ' NCIs follow the same rule, but every NCI entry, repeats included, also creates a
            ' network variable owned by the device rather than by this object.
            Dim nci As AXConfigurationProperty = CType(ConfigurationProperties(nciInfo.Name), AXConfigurationProperty)
            Dim element As AXConfigurationPropertyElement
            If nci Is Nothing Then
                nci = New AXConfigurationProperty(Me)
                m_ConfigurationProperties.FastAdd(nci)
                nci.InitializeFromTemplate(nciInfo)
            Else
                element = New AXConfigurationPropertyElement(nci, nci.Elements.Count, nciInfo.BcsName)
                nci.Elements.Add(element)
            End If

            Dim nv As AXNetworkVariable = New AXNetworkVariable(Device)
            Device.NetworkVariables.Add(nv)
            nv.InitializeFromTemplate(nciInfo)

        Next

        Dim networkVariable As AXNetworkVariable
        For Each nvInfo As TemplateNvInfo In templateInfo.NetworkVariables
            networkVariable = New AXNetworkVariable(Me)
            m_NetworkVariables.FastAdd(networkVariable)
            networkVariable.InitializeFromTemplate(nvInfo)
            ' Registration comes after initialization because the device keys its registry on the
            ' variable's Index at that moment.
            CType(Device, AXDevice).AddNetworkVariableReference(networkVariable)

        Next

    End Sub
#End Region

#Region "initialization from device template xml"
    ''' <summary>
    ''' Only name and type index are read now; the collections later load NVs and CPs from the
    ''' NVS/NV and CPS/CP children of this node.
    ''' </summary>
    Public Overrides Sub InitializeFromDeviceTemplate(ByVal lmoNode As XmlNode)
        m_Name = XmlTools.GetAttributeValue("name", lmoNode)
        m_ProgrammaticName = m_Name
        m_TypeIndex = CInt(XmlTools.GetAttributeValue("typeIndex", lmoNode))
        NetworkVariables.CollectionLoader = New LonXmlEntityCollectionLoader(lmoNode, "NVS/NV", GetType(AXNetworkVariable))
        ConfigurationProperties.CollectionLoader = New LonXmlEntityCollectionLoader(lmoNode, "CPS/CP", GetType(AXConfigurationProperty))
    End Sub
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
#Region "public override string ProgrammaticName"
    Public Overrides ReadOnly Property ProgrammaticName() As System.String
        Get
            Return m_ProgrammaticName
        End Get
    End Property
    Private m_ProgrammaticName As String
#End Region
#Region "public override int TypeIndex"
    Public Overrides ReadOnly Property TypeIndex() As Integer
        Get
            Return m_TypeIndex
        End Get
    End Property
    Private m_TypeIndex As Integer
#End Region
#Region "public override Int32 Index"

    Public Overrides ReadOnly Property Index() As Integer
        Get
            ' Position in the device's LonMarkObjects collection; requests send it as object_id.
            Return Device.LonMarkObjects.IndexOf(Me)
        End Get
    End Property
#End Region
#Region "public override GenericNetworkObjectCollection(Of INetworkVariable) NetworkVariables"
    Public Overrides ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of INetworkVariable)
        Get
            Return m_NetworkVariables
        End Get
    End Property
    Private m_NetworkVariables As GenericNetworkObjectCollection(Of INetworkVariable)
#End Region
#Region "public override GenericNetworkObjectCollection(Of IConfigurationProperty) ConfigurationProperties"
    Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of IConfigurationProperty)
        Get
            Return m_ConfigurationProperties
        End Get
    End Property
    Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of IConfigurationProperty)
#End Region
#Region "public override GenericNetworkObjectCollection(Of DatabaseFile) DatabaseFiles"
    Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
        Get
            Return m_DatabaseFiles
        End Get
    End Property
    Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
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
#Region "public override void SendRequest"
    ''' <summary>
    ''' Busy-waits until m_Timer_Elapsed has disabled the timer started by the previous request. It
    ''' then writes this object's index and the request into nviRequest and saves it. If nviRequest
    ''' is not found, nothing is sent and the timer stays off.
    ''' </summary>
    Public Overrides Sub SendRequest(ByVal request As ObjectRequest)
        While m_Timer.Enabled = True
        End While
        Dim nvRequest As AXNetworkVariable = CType(GetEntityFromQuery("Device/LonMarkObjects:TypeIndex=0/NetworkVariables:ProgrammaticName=nviRequest"), AXNetworkVariable)
        If nvRequest IsNot Nothing Then
            nvRequest.RootFieldNode.GetNodeFromPath("object_id").Value = Index
            nvRequest.RootFieldNode.GetNodeFromPath("object_request").Value = request

            nvRequest.Save()

            m_Timer.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' A per-instance field, so spacing applies only between requests from the same object.
    ''' </summary>
    Private WithEvents m_Timer As New Timers.Timer()
#End Region
#Region "protected method GetStatus"
    Protected Overrides Function GetStatus() As LonMarkObjectStatus
        SendRequest(ObjectRequest.UpdateStatus)
        ' The status request goes out first, and the reply is read by refreshing nvoStatus. If
        ' that variable is missing, Nothing is returned even though the request was sent.
        Dim nvStatus As INetworkVariable = CType(GetEntityFromQuery("Device/LonMarkObjects:TypeIndex=0/NetworkVariables:ProgrammaticName=nvoStatus"), INetworkVariable)
        If nvStatus Is Nothing Then
            Return Nothing
        Else
            nvStatus.Refresh()
            Dim fieldBytes(3) As Byte
            fieldBytes = CType(nvStatus.RootFieldNode.RawValueHolder.GetBytes(2, 4), Byte())
            Dim lmoStatusBitMask As Integer = 0

            ' Bytes are combined least significant first, with byte k shifted by 8·k bits, so
            ' bytes 01 02 00 00 give 0x0201, or 513.
            For k As Integer = 0 To fieldBytes.Length - 1
                lmoStatusBitMask += CInt(fieldBytes(k)) << (8 * k)
            Next

            Return New LonMarkObjectStatus(lmoStatusBitMask)
        End If
    End Function
#End Region

    ''' <summary>
    ''' Makes the timer one-shot: the first Elapsed event switches it off, which releases the wait
    ''' loop in SendRequest.
    ''' </summary>
    Private Sub m_Timer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles m_Timer.Elapsed
        m_Timer.Enabled = False
    End Sub
End Class
End Namespace
