' Wraps an LNS interop LonMark object (LcaLonMarkObject) as a LonMarkObject of the network data
' model, passing name, index, status and object requests through to it. There are two ways to
' build one. When reading from LNS, the first constructor receives the interop object and gives
' its network variable and configuration property collections loaders that read from that object.
' When importing a device template, the owner-only constructor must be followed by
' InitializeFromDeviceTemplate, which reads the name and type index from XML, finds the interop
' object by programmatic name and loads the sub collections from XML nodes. Interop failures are
' logged in the background and rethrown unchanged.
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml
Imports Echelon.LNS.Interop
Imports System.Xml

Namespace Lon.Lns

    '************************************************************************************************************
    ' Reference implementation for an LNS LonMark Object. This implementation should also work for LonWorks
    ' devices downloaded to LNS. In this case, a default device template is generated and stored in the Lns
    ' network.
    '************************************************************************************************************
    Public Class LnsLonMarkObject
        Inherits LonMarkObject
        Implements ILnsEntity

        Public Overrides Property Name() As String
            Get
                Try
                    ' Name is not cached, so every read goes to LNS and a value set below is seen
                    ' at once.
                    Return m_LnsLonMarkObject.Name
                Catch ex As Exception
                    ' Logging and then a bare Throw records the failure but keeps the original
                    ' stack trace for the caller; the same pattern is used by every interop call
                    ' here.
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

                    ' The name is cached after the first non-empty read. Template import fills it
                    ' from XML, so no LNS call is made in that case. An empty name from LNS is
                    ' fetched again on every read.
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

        Public Overrides ReadOnly Property TypeIndex() As Integer
            Get
                Try

                    ' -1 means "not read yet". For example, a template with typeIndex "3" sets the
                    ' field to 3, and this getter returns 3 without reading LNS.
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

        Public Overrides ReadOnly Property Index() As Integer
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
                ' Gives other types in this assembly direct access to the underlying interop
                ' object.
                Return m_LnsLonMarkObject
            End Get
        End Property

        Public Overrides ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of INetworkVariable)
            Get
                Return m_NetworkVariables
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of IConfigurationProperty)
            Get
                Return m_ConfigurationProperties
            End Get
        End Property

        Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                ' Backed by m_Extensions, the same collection that AddDatabaseFile and
                ' RemoveDatabaseFile change.
                Return m_Extensions
            End Get
        End Property

        '***********************************************************************************
        ' 
        '
        ' Constructor used when reading the object from LNS.
        '
        '
        '***********************************************************************************
        Public Sub New(ByVal owner As RootEntity,
                       ByVal lnsLonMarkObject As LcaLonMarkObject)

            MyBase.New(owner)

            m_LnsLonMarkObject = lnsLonMarkObject

            ' The loader is bound to the interop object's "NetworkVariables" collection and builds
            ' LnsNetworkVariable items. The collection is given this loader instead of ready-made
            ' items.
            Dim loader As LnsEntityCollectionLoader = New LnsEntityCollectionLoader(m_LnsLonMarkObject, "NetworkVariables", GetType(LnsNetworkVariable))
            m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables", loader)
            ' Adding the collection to SubObjects makes it a child of this object.
            SubObjects.Add(m_NetworkVariables)

            loader = New LnsEntityCollectionLoader(m_LnsLonMarkObject, "ConfigProperties", GetType(LnsConfigurationProperty))
            m_ConfigurationProperties = New GenericNetworkObjectCollection(Of IConfigurationProperty)(Me, "Configuration Properties", loader)
            SubObjects.Add(m_ConfigurationProperties)

        End Sub

        '***********************************************************************************
        ' 
        '
        ' Constructor usded when reading a device template from XML.
        '
        '
        '***********************************************************************************
        Public Sub New(ByVal owner As LnsDevice)

            ' Only the owner is set here. The interop object and the sub collections stay unset
            ' until InitializeFromDeviceTemplate runs, so that call must come before any
            ' interop-backed member is used.
            MyBase.New(owner)

        End Sub

        '***********************************************************************************
        ' 
        '
        ' Called when importing the device from a device template. This context is
        ' required to initialize its sub objects.
        '
        '
        '***********************************************************************************
        Public Overrides Sub InitializeFromDeviceTemplate(ByVal lmoNode As XmlNode)

            ' The programmatic name must be read first, because it is the lookup key for the
            ' interop object below.
            m_ProgrammaticName = XmlTools.GetAttributeValue("name", lmoNode)
            m_TypeIndex = XmlTools.GetAttributeValue("typeIndex", lmoNode)

            ' Get the real LNS object. The LonMark Object *must* exist in this context.
            Dim lcair As LcaInterface = DirectCast(Me.Device, LnsDevice).LnsInteropDevice.Interface
            ' The cast requires the owning device to be an LnsDevice.
            m_LnsLonMarkObject = DirectCast(lcair.LonMarkObjects.ItemByProgrammaticName(m_ProgrammaticName), LcaLonMarkObject)

            ' Initialize the sub collections
            m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables", Nothing)
            ' Both collections start with no loader; their XML loaders are assigned once both
            ' exist.
            SubObjects.Add(m_NetworkVariables)

            m_ConfigurationProperties = New GenericNetworkObjectCollection(Of IConfigurationProperty)(Me, "Configuration Properties", Nothing)
            SubObjects.Add(m_ConfigurationProperties)

            ' Force loading of the collections
            Me.NetworkVariables.CollectionLoader = New LonXmlEntityCollectionLoader(lmoNode, "NVS/NV", GetType(LnsNetworkVariable))
            Me.ConfigurationProperties.CollectionLoader = New LonXmlEntityCollectionLoader(lmoNode, "CPS/CP", GetType(LnsConfigurationProperty))

        End Sub

        Public Overrides Function AddDatabaseFile(ByVal key As String) As DatabaseFile
            ' The extension is created in LNS first and then wrapped. If Add throws, the local
            ' collection is left unchanged.
            Dim lnsDatabaseFile As LcaExtension = m_LnsLonMarkObject.Extensions.Add(key)
            Dim dbFile As New LnsDatabaseFile(Me, lnsDatabaseFile)
            DatabaseFiles.Add(dbFile)
            Return dbFile
        End Function

        Public Overrides Sub RemoveDatabaseFile(ByVal extensionKey As String)
            ' The file is looked up by key and removed from the local collection before the LNS
            ' extension with the same key is removed.
            Dim ef As DatabaseFile = DatabaseFiles.Item(extensionKey)
            DatabaseFiles.Remove(ef)
            Me.m_LnsLonMarkObject.Extensions.Remove(extensionKey)
        End Sub

        Public Overrides Sub SendRequest(ByVal request As Drf.ObjectRequest)
            Try
                ' Assigning the Request property is how the request reaches the LNS object.
                m_LnsLonMarkObject.Request = request
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Protected Overrides Function GetStatus() As LonMarkObjectStatus

            Dim summary As Int32

            Try
                ' Only the Summary value is read from LNS, and it is wrapped in a new
                ' LonMarkObjectStatus on each call.
                summary = m_LnsLonMarkObject.Status.Summary
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            Return New LonMarkObjectStatus(summary)

        End Function

        '*********************
        ' Attributes
        '*********************

        Private m_LnsLonMarkObject As LcaLonMarkObject
        ''' <summary>
        ''' Starts at -1 so that the TypeIndex getter knows it still has to read the value from LNS.
        ''' </summary>
        Private m_TypeIndex As Integer = -1
    End Class


End Namespace
