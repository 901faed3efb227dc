' Wraps an LNS device template as a network entity. It exposes the template's name, program ID,
' host-based flag and query path. The constructor sets up lazily loaded child collections: LonMark
' objects and network variables come from the template's Interface, and extensions come from the
' template itself. Only the first two are registered as sub-objects. IsChildValidInCollection
' leaves out network variables that belong to a LonMark object, so the top-level variable list and
' the helpers built on it see only the template's own variables.
Imports Braretix.Shared.Runtime

Namespace Lon.Lns

    ''' <summary>
    ''' Represents a device template
    ''' </summary>
    Public Class LnsDeviceTemplate
        Inherits Entity
        Implements ILnsEntity

        Private m_SnvtTableTemplate As LnsSnvtTableTemplate
        Friend Property SnvtTableTemplate() As LnsSnvtTableTemplate
            Get
                Return m_SnvtTableTemplate
            End Get
            Set(ByVal value As LnsSnvtTableTemplate)
                m_SnvtTableTemplate = value
            End Set
        End Property

        Private m_LnsDeviceTemplate As Echelon.LNS.Interop.LcaDeviceTemplate
        Public Overrides Property Name() As String
            Get
                Try
                    Return Me.m_LnsDeviceTemplate.Name
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    Me.m_LnsDeviceTemplate.Name = value
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Set
        End Property

        Private m_ProgramId As ProgramIdInfo
        Public ReadOnly Property ProgramId() As ProgramIdInfo
            Get
                ' With no cached value, each call builds a new ProgramIdInfo from the LNS program
                ' ID.
                If m_ProgramId Is Nothing Then
                    Try
                        Return New ProgramIdInfo(Me.m_LnsDeviceTemplate.ProgramId)
                    Catch exception As Exception
                        ErrorManager.LogErrorBackgroundOnly(exception)
                        Throw
                    End Try
                Else
                    Return m_ProgramId
                End If
            End Get
        End Property

        ''' <summary>
        ''' Data structure to reduce LNS call
        ''' </summary>
        Private m_IsHostBased As Integer = -1

        Public ReadOnly Property IsHostBased() As Boolean
            Get
                ' The LNS HostSelect value is read only on the first access. Any nonzero value,
                ' for example 2, is stored as 1 and yields True.
                If m_IsHostBased = -1 Then
                    Dim _isHostBased As Boolean
                    _isHostBased = (Me.m_LnsDeviceTemplate.HostSelect <> 0)
                    m_IsHostBased = CInt(IIf(_isHostBased, 1, 0))
                End If
                Return (m_IsHostBased <> 0)
            End Get
        End Property

        Friend ReadOnly Property LnsInteropDeviceTemplate() As Echelon.LNS.Interop.LcaDeviceTemplate
            Get
                Return Me.m_LnsDeviceTemplate
            End Get
        End Property

        Private m_LonMarkObjects As GenericNetworkObjectCollection(Of LonMarkObject)
        Public ReadOnly Property LonMarkObjects() As GenericNetworkObjectCollection(Of LonMarkObject)
            Get
                Return Me.m_LonMarkObjects
            End Get
        End Property

        Private m_NetworkVariables As GenericNetworkObjectCollection(Of INetworkVariable)
        Public ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of INetworkVariable)
            Get
                Return Me.m_NetworkVariables
            End Get
        End Property

        Private m_Extensions As GenericNetworkObjectCollection(Of DatabaseFile)
        Public ReadOnly Property Extensions() As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return m_Extensions
            End Get
        End Property

        Public Overrides ReadOnly Property QueryPath() As String
            Get
                If Me.Owner Is Nothing Then
                    Return String.Empty
                Else
                    ' Appends this template's segment to the owner's path; the leading slash is
                    ' trimmed when the owner path is empty. For owner path "A" and name "T", the
                    ' result is A/DeviceTemplates:ProgrammaticName="T".
                    Return String.Concat(Me.Owner.QueryPath, "/DeviceTemplates:ProgrammaticName=""", Me.ProgrammaticName, """").TrimStart("/"c)
                End If
            End Get
        End Property

        Public Sub New(ByVal owner As LnsNetwork, ByVal lnsDeviceTemplate As Echelon.LNS.Interop.LcaDeviceTemplate)
            MyBase.New(owner)

            Me.m_LnsDeviceTemplate = lnsDeviceTemplate

            Try
                ' LonMark objects and network variables are loaded from the template's Interface
                ' object, not from the template.
                Dim collectionLoader As LnsEntityCollectionLoader = New LnsEntityCollectionLoader(Me.m_LnsDeviceTemplate.[Interface], "LonMarkObjects", GetType(LnsLonMarkObject))
                Me.m_LonMarkObjects = New GenericNetworkObjectCollection(Of LonMarkObject)(Me, "LonMark Objects", collectionLoader)
                Me.SubObjects.Add(Me.m_LonMarkObjects)

                collectionLoader = New LnsEntityCollectionLoader(Me.m_LnsDeviceTemplate.[Interface], "NetworkVariables", GetType(LnsNetworkVariable))
                Me.m_NetworkVariables = New GenericNetworkObjectCollection(Of INetworkVariable)(Me, "Network Variables", collectionLoader)
                Me.SubObjects.Add(Me.m_NetworkVariables)

                ' Extensions load from the template itself and are not added to SubObjects.
                collectionLoader = New LnsEntityCollectionLoader(Me.m_LnsDeviceTemplate, "Extensions", GetType(LnsDatabaseFile))
                Me.m_Extensions = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Extensions", collectionLoader)
            Catch exception As Exception
                ErrorManager.LogErrorBackgroundOnly(exception)
                Throw
            End Try
        End Sub

        Friend Overrides Function IsChildValidInCollection(Of T As INetworkObject)(ByVal collection As GenericNetworkObjectCollection(Of T), ByVal child As INetworkObject) As Boolean
            If collection Is Me.m_NetworkVariables Then
                ' Network variables under a LonMark object are hidden from the top-level list. The
                ' cast requires children of this collection to be LnsNetworkVariable.
                Return Not (CType(child, LnsNetworkVariable).IsUnderLonMarkObject)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Creates the extension in the LNS template under the given key, wraps it, and adds the
        ''' wrapper to Extensions so the collection matches LNS.
        ''' </summary>
        Public Function AddExtension(ByVal key As String) As DatabaseFile
            Dim dbFile As Echelon.LNS.Interop.LcaExtension
            dbFile = CType(CType(Me.m_LnsDeviceTemplate.Extensions, Echelon.LNS.Interop.LcaExtensions).Add(key), Echelon.LNS.Interop.LcaExtension)
            Dim f As New LnsDatabaseFile(CType(Me, IDatabaseFileContainer), dbFile)
            Extensions.Add(f)
            Return f
        End Function

        ''' <summary>
        ''' Tells if this device template is using at least one network variable with a changeable type.
        ''' </summary>
        Public Function ContainChangeableType() As Boolean
            ' Stops at the first network variable with a changeable type. Only the top-level
            ' variables accepted by IsChildValidInCollection are checked.
            For Each nv As INetworkVariable In NetworkVariables
                If nv.IsChangeableType Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Retrieves all network variables with a changeable type.
        ''' </summary>
        Public Function GetChangeableTypeNetworkVariables() As List(Of INetworkVariable)
            Dim nvList As New List(Of INetworkVariable)
            ' Keeps the order of the NetworkVariables collection.
            For Each nv As INetworkVariable In NetworkVariables
                If nv.IsChangeableType Then
                    nvList.Add(nv)
                End If
            Next
            Return nvList
        End Function
    End Class


End Namespace
