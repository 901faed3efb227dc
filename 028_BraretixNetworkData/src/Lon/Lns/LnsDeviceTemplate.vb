' Wraps an LNS device template for a network, exposing its name, program ID, host-based flag and
' lazily loaded collections of LonMark objects, network variables and extensions. Property reads
' and writes go to the LcaDeviceTemplate, and any failures are logged and then rethrown. LnsDevice
' reads IsHostBased and SnvtTableTemplate when it builds a device's SNVT descriptor table.
' LnsDeviceFolder.AddDevice passes LnsInteropDeviceTemplate to LNS when it creates a device.
Imports System.Runtime.InteropServices
Imports Braretix.Shared.Runtime
Imports Echelon.LNS.Interop

Namespace Lon.Lns
    Public Class LnsDeviceTemplate
        Inherits Entity
        Implements ILnsEntity

#Region "Properties"
        ''' <summary>
        ''' Starts as Nothing; LnsDevice.GetSnvtDescriptorTable creates it on first use, and every
        ''' device that obtains this same template object then shares it.
        ''' </summary>
        Friend Property SnvtTableTemplate() As LnsSnvtTableTemplate
            Get
                Return m_SnvtTableTemplate
            End Get
            Set(ByVal value As LnsSnvtTableTemplate)
                m_SnvtTableTemplate = value
            End Set
        End Property

        Public Overrides Property Name() As String
            Get
                Try
                    Return m_LnsDeviceTemplate.Name
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsDeviceTemplate.Name = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        Private m_ProgramId As ProgramIdInfo
        Public ReadOnly Property ProgramId() As ProgramIdInfo
            Get
                ' While m_ProgramId is Nothing, each read builds a new ProgramIdInfo from the LNS
                ' template's program id.
                If m_ProgramId Is Nothing Then
                    Try
                        Return New ProgramIdInfo(m_LnsDeviceTemplate.ProgramId)
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                Else
                    Return m_ProgramId
                End If
            End Get
        End Property

        Private m_IsHostBased As Integer = -1
        Public ReadOnly Property IsHostBased() As Boolean
            Get
                ' Uses the same tri-state cache as LnsDevice: -1 means unread, then 1 or 0
                ' depending on whether HostSelect is nonzero, so LNS is consulted only on the
                ' first read.
                If m_IsHostBased = -1 Then
                    Dim hostBased As Boolean = m_LnsDeviceTemplate.HostSelect <> 0
                    m_IsHostBased = CType(IIf(hostBased, 1, 0), Integer)
                End If
                Return m_IsHostBased <> 0
            End Get
        End Property

        Friend ReadOnly Property LnsInteropDeviceTemplate() As LcaDeviceTemplate
            Get
                Return m_LnsDeviceTemplate
            End Get
        End Property

        Dim m_LonMarkObjects As GenericNetworkObjectCollection(Of LonMarkObject)
        Public ReadOnly Property LonMarkObjects() As GenericNetworkObjectCollection(Of LonMarkObject)
            Get
                Return m_LonMarkObjects
            End Get
        End Property

        Dim m_NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
        Public ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of NetworkVariable)
            Get
                Return m_NetworkVariables
            End Get
        End Property

        Dim m_Extensions As GenericNetworkObjectCollection(Of DatabaseFile)
        Public ReadOnly Property Extensions() As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return m_Extensions
            End Get
        End Property

        Public Overrides ReadOnly Property QueryPath() As String
            Get
                ' A template with no owner has an empty query path.
                If Me.Owner Is Nothing Then Return String.Empty

                Dim query As String = Me.Owner.QueryPath & "/DeviceTemplates:ProgrammaticName=""" & ProgrammaticName & """"
                ' Leading slashes are trimmed so an empty owner path still gives a relative query:
                ' owner path "" and programmatic name ABC yield
                ' DeviceTemplates:ProgrammaticName="ABC", while owner path Net yields
                ' Net/DeviceTemplates:ProgrammaticName="ABC".
                Return query.TrimStart("/"c)
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New(ByVal owner As LnsNetwork, ByVal lnsDeviceTemplate As LcaDeviceTemplate)
            MyBase.New(owner)

            m_LnsDeviceTemplate = lnsDeviceTemplate

            ' LonMark objects and network variables are loaded from the template's Interface
            ' object and extensions from the template itself; any failure while building the
            ' loaders is logged and rethrown.
            Try
                ' hack - implementing subnodes
                Dim lmoLoader As New LnsEntityCollectionLoader(m_LnsDeviceTemplate.Interface, "LonMarkObjects", GetType(LnsLonMarkObject))
                m_LonMarkObjects = New GenericNetworkObjectCollection(Of LonMarkObject)(Me, "LonMark Objects", lmoLoader)
                Me.SubObjects.Add(m_LonMarkObjects)

                Dim nvLoader As New LnsEntityCollectionLoader(m_LnsDeviceTemplate.Interface, "NetworkVariables", GetType(LnsNetworkVariable))
                m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables", nvLoader)
                Me.SubObjects.Add(m_NetworkVariables)

                Dim extLoader As New LnsEntityCollectionLoader(m_LnsDeviceTemplate, "Extensions", GetType(LnsDatabaseFile))
                ' Unlike the other two collections, Extensions is not added to SubObjects.
                m_Extensions = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Extensions", extLoader)

            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub
#End Region

#Region "Methods"
        Friend Overrides Function IsChildValidInCollection(Of T As INetworkObject)(ByVal collection As GenericNetworkObjectCollection(Of T), ByVal child As INetworkObject) As Boolean
            ' As on LnsDevice, network variables owned by a LonMark object are left out of the
            ' template's top-level list, and each child offered here must be an LnsNetworkVariable
            ' for the cast to succeed.
            If collection Is Me.m_NetworkVariables AndAlso CType(child, LnsNetworkVariable).IsUnderLonMarkObject Then Return False
            Return True
        End Function

        Public Function AddExtension(ByVal key As String) As DatabaseFile
            Dim extensions As LcaExtensions = m_LnsDeviceTemplate.Extensions
            ' The extension is added in LNS before the wrapper is created and added locally, so a
            ' failed LNS Add leaves Extensions unchanged.
            Dim dbExt As LcaExtension = extensions.Add(key)

            Dim lnsDbExt As New LnsDatabaseFile(Me, dbExt)
            Me.Extensions.Add(lnsDbExt)
            Return lnsDbExt

        End Function

        Public Function ContainChangeableType() As Boolean
            For Each nv As NetworkVariable In Me.NetworkVariables
                ' Stops at the first variable with a changeable type; an empty collection gives
                ' False.
                If nv.IsChangeableType Then Return True
            Next

            Return False
        End Function

        Public Function GetChangeableTypeNetworkVariables() As List(Of NetworkVariable)
            ' Returns a new list in collection order, which is empty when no variable has a
            ' changeable type.
            Dim nvs As New List(Of NetworkVariable)

            For Each nv As NetworkVariable In Me.NetworkVariables
                If nv.IsChangeableType Then nvs.Add(nv)
            Next

            Return nvs
        End Function

#End Region

#Region "Fields"

        Private m_SnvtTableTemplate As LnsSnvtTableTemplate

        Private WithEvents m_LnsDeviceTemplate As LcaDeviceTemplate

#End Region

    End Class
End Namespace
