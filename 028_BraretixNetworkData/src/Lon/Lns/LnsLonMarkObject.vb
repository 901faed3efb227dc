' Wraps an LNS interop LonMark object as a LonMarkObject entity, passing name, index, status and
' requests through to it and logging, then rethrowing, any interop failure. An instance is built
' in one of two ways. The first takes an existing interop object, and its network variable and
' configuration property collections are filled by loaders that read that object. The second takes
' only a device, and InitializeFromDeviceTemplate must then read a template XML node, find the
' interop object by programmatic name and fill the collections from that XML. The programmatic
' name and type index are cached after their first read.
Option Strict On
Imports Echelon.LNS.Interop
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml

Namespace Lon.Lns

Public Class LnsLonMarkObject
    Inherits LonMarkObject
    Implements ILnsEntity

    ' Fields the members below read and write.
    Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
    ''' <summary>
    ''' Backs DatabaseFiles; AddDatabaseFile and RemoveDatabaseFile keep it in step with the interop
    ''' object's Extensions collection.
    ''' </summary>
    Private m_Extensions As GenericNetworkObjectCollection(Of DatabaseFile)
    Private m_NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
    Private m_ProgrammaticName As String

#Region "Private Members"

    Private m_LnsLonMarkObject As LcaLonMarkObject
    ''' <summary>
    ''' -1 means not yet read, so TypeIndex queries the interop object on first access;
    ''' InitializeFromDeviceTemplate can preset it from the XML instead.
    ''' </summary>
    Private m_TypeIndex As Integer = -1

#End Region

#Region "Public Properties"

    Public Overrides Property Name() As String
        Get
            Try
                Return m_LnsLonMarkObject.Name
            Catch ex As Exception
                ' Logs in the background only; the bare Throw then rethrows the original exception
                ' with its stack, so callers still see the failure.
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_LnsLonMarkObject.Name = value
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

        End Set
    End Property

    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            Try
                ' Nothing or empty counts as not cached, so only then is the interop object asked;
                ' a name already set by InitializeFromDeviceTemplate is returned without an
                ' interop call.
                If String.IsNullOrEmpty(m_ProgrammaticName) Then
                    m_ProgrammaticName = m_LnsLonMarkObject.ProgrammaticName
                End If
                Return m_ProgrammaticName
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property TypeIndex() As Int32
        Get
            Try
                If m_TypeIndex = -1 Then
                    m_TypeIndex = m_LnsLonMarkObject.TypeIndex
                End If
                Return m_TypeIndex
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Index() As Int32
        Get
            Try
                Return m_LnsLonMarkObject.Index
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
    End Property

    Friend ReadOnly Property LnsInteropLonMarkObject() As LcaLonMarkObject
        Get
            Return m_LnsLonMarkObject
        End Get
    End Property

    Public Overrides ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of NetworkVariable)
        Get
            Return m_NetworkVariables
        End Get
    End Property

    Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of ConfigurationProperty)
        Get
            Return m_ConfigurationProperties
        End Get
    End Property

    Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
        Get
            Return m_Extensions
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Each loader reads the named member of the interop object ("NetworkVariables" or
    ''' "ConfigProperties") and creates LnsNetworkVariable or LnsConfigurationProperty entries; each
    ''' collection is also registered in SubObjects.
    ''' </summary>
    Public Sub New(ByVal owner As RootEntity, ByVal lnsLonMarkObject As LcaLonMarkObject)
        MyBase.New(owner)
        m_LnsLonMarkObject = lnsLonMarkObject
        Dim nvsCollectionLoader As LnsEntityCollectionLoader = New LnsEntityCollectionLoader(m_LnsLonMarkObject, "NetworkVariables", GetType(LnsNetworkVariable))
        m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables", nvsCollectionLoader)
        SubObjects.Add(m_NetworkVariables)
        Dim cpsCollectionloader As LnsEntityCollectionLoader = New LnsEntityCollectionLoader(m_LnsLonMarkObject, "ConfigProperties", GetType(LnsConfigurationProperty))
        m_ConfigurationProperties = New GenericNetworkObjectCollection(Of ConfigurationProperty)(Me, "Configuration Properties", cpsCollectionloader)
        SubObjects.Add(m_ConfigurationProperties)
    End Sub

    ''' <summary>
    ''' Leaves the interop object and the collections unassigned, so InitializeFromDeviceTemplate
    ''' has to run before members that use them.
    ''' </summary>
    Public Sub New(ByVal owner As LnsDevice)
        MyBase.New(owner)
    End Sub


    Public Overrides Sub InitializeFromDeviceTemplate(ByVal lmoNode As System.Xml.XmlNode)
        m_ProgrammaticName = XmlTools.GetAttributeValue("name", lmoNode)
        ' CInt throws if the typeIndex attribute is not a number.
        m_TypeIndex = CInt(XmlTools.GetAttributeValue("typeIndex", lmoNode))
        ' Requires Device to be an LnsDevice; walks its interop interface to the LonMarkObjects
        ' collection and looks up the entry by the programmatic name read just above, so that name
        ' must be set first.
        m_LnsLonMarkObject = DirectCast(DirectCast(DirectCast(DirectCast(Device, LnsDevice).LnsInteropDevice.Interface, LcaInterface).LonMarkObjects, LcaLonMarkObjects).ItemByProgrammaticName(m_ProgrammaticName), LcaLonMarkObject)
        ' The collections start with no loader and are then given XML loaders that read the
        ' "NVS/NV" and "CPS/CP" child nodes of the template node.
        m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables", Nothing)
        SubObjects.Add(m_NetworkVariables)
        m_ConfigurationProperties = New GenericNetworkObjectCollection(Of ConfigurationProperty)(Me, "Configuration Properties", Nothing)
        SubObjects.Add(m_ConfigurationProperties)
        NetworkVariables.CollectionLoader = New LonXmlEntityCollectionLoader(lmoNode, "NVS/NV", GetType(LnsNetworkVariable))
        ConfigurationProperties.CollectionLoader = New LonXmlEntityCollectionLoader(lmoNode, "CPS/CP", GetType(LnsConfigurationProperty))
    End Sub

    Public Overrides Function AddDatabaseFile(ByVal key As String) As DatabaseFile
        ' Creates the extension in the interop object first, then wraps it and adds the wrapper to
        ' DatabaseFiles, so the two stay in step.
        Dim extensions As LcaExtensions = DirectCast(m_LnsLonMarkObject.Extensions, LcaExtensions)
        Dim extension As LcaExtension = DirectCast(extensions.Add(key), LcaExtension)
        Dim dbFile As New LnsDatabaseFile(Me, extension)
        DatabaseFiles.Add(dbFile)
        Return dbFile
    End Function

    Public Overrides Sub RemoveDatabaseFile(ByVal extensionKey As String)
        ' Looks the wrapper up by key and removes it locally before removing the extension from
        ' the interop collection.
        Dim realDbFile As DatabaseFile = DatabaseFiles.Item(extensionKey)
        DatabaseFiles.Remove(realDbFile)
        Dim extensions As LcaExtensions = DirectCast(m_LnsLonMarkObject.Extensions, LcaExtensions)
        extensions.Remove(extensionKey)
    End Sub

    Public Overrides Sub SendRequest(ByVal request As Drf.ObjectRequest)
        Try
            ' CShort turns the request value into the Short that the interop Request property
            ' takes; a value outside the Short range would overflow.
            m_LnsLonMarkObject.Request = CShort(request)
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
        End Try
    End Sub

#End Region

#Region "Protected Methods"
    Protected Overrides Function GetStatus() As LonMarkObjectStatus
        Dim status As Integer
        Try
            ' Only the Summary field of the interop status is kept, and it is wrapped in a
            ' LonMarkObjectStatus after the Try block.
            status = DirectCast(m_LnsLonMarkObject.Status, LcaObjectStatus).Summary
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
        End Try
        Dim lmoStatus As New LonMarkObjectStatus(status)
        Return lmoStatus
    End Function
#End Region

End Class
End Namespace
