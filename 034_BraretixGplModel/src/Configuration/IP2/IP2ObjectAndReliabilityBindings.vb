Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    ''' <summary>
    ''' The two bindings that tie the BACnet object of an IP2 resource to its object on the device: the object itself
    ''' (initialized from the device object, then kept in step both ways with priorities and out of service) and its
    ''' reliability (from the device object only); with them the owner guid the resource is saved with, its binding
    ''' manager and its configuration data handler. The sunblind output object and the multi sensor input use it.
    ''' </summary>
    Friend NotInheritable Class IP2ObjectAndReliabilityBindings

        Private Const OwnerGuidName As String = "m_BindingOwnerGuid"

        Private ReadOnly m_Resource As BacnetIPObjectResource
        Private ReadOnly m_BindingManager As IP2ResourceBindingManager
        Private ReadOnly m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler
        Private ReadOnly m_FormatParameters As Func(Of Dictionary(Of String, ComponentFormatParameter))
        Private ReadOnly m_ObjectBindingName As String
        Private ReadOnly m_ReliabilityBindingName As String
        Private ReadOnly m_DeviceObjectRequestName As String
        Private m_OwnerGuid As String

        ''' <summary>
        ''' Made by both constructors of the resource (its NonSerialized fields are not restored by deserialization),
        ''' with a fresh owner guid that <see cref="ReadOwnerGuid"/> replaces by a stored one.
        ''' </summary>
        Public Sub New(resource As BacnetIPObjectResource, configurationDataHandler As IP2ResourceConfigurationDataHandler, formatParameters As Func(Of Dictionary(Of String, ComponentFormatParameter)),
                       objectBindingName As String, reliabilityBindingName As String, deviceObjectRequestName As String)
            m_Resource = resource
            m_OwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            m_BindingManager = New IP2ResourceBindingManager(DirectCast(resource, IIP2Resource))
            m_ConfigurationDataHandler = configurationDataHandler
            m_FormatParameters = formatParameters
            m_ObjectBindingName = objectBindingName
            m_ReliabilityBindingName = reliabilityBindingName
            m_DeviceObjectRequestName = deviceObjectRequestName
        End Sub

        Public ReadOnly Property OwnerGuid As String
            Get
                Return m_OwnerGuid
            End Get
        End Property

        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return m_BindingManager
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        Public Sub AddOwnerGuid(info As SerializationInfo)
            info.AddValue(OwnerGuidName, m_OwnerGuid)
        End Sub

        ''' <summary>
        ''' Takes the stored owner guid where the resource was saved with one.
        ''' </summary>
        Public Sub ReadOwnerGuid(info As SerializationInfo)
            Dim storedGuid As String = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, OwnerGuidName, storedGuid, String.Empty)
            If Not String.IsNullOrEmpty(storedGuid) Then
                m_OwnerGuid = storedGuid
            End If
        End Sub

        ''' <summary>
        ''' Registers and sets up both bindings. Not while deserializing or before a module exists: the module supplies
        ''' the URI parameters.
        ''' </summary>
        Public Sub Refresh(inDeserializationProcess As Boolean, hasModule As Boolean)
            If inDeserializationProcess OrElse Not hasModule Then Return
            m_BindingManager.RegisterBinding(m_ObjectBindingName, GetType(ControlElementBinding), Sub(a) SetupObjectBinding(CType(a, ControlElementBinding)))
            m_BindingManager.SetupBinding(m_ObjectBindingName)
            m_BindingManager.RegisterBinding(m_ReliabilityBindingName, GetType(PropertyBinding), Sub(a) SetupReliabilityBinding(CType(a, PropertyBinding)))
            m_BindingManager.SetupBinding(m_ReliabilityBindingName)
        End Sub

        Private Sub SetupObjectBinding(binding As ControlElementBinding)
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            binding.ElementA.Value = GetBindingPath("WriteBacnet")
            binding.ElementB.Value = GetBindingPath(m_DeviceObjectRequestName)
            binding.SyncAToB.Value = CreateControlElementSynchronization()
            binding.SyncBToA.Value = CreateControlElementSynchronization()
        End Sub

        Private Sub SetupReliabilityBinding(binding As PropertyBinding)
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            binding.ElementA.Value = String.Format("{0}/reliability", GetBindingPath("WriteBacnet").TrimEnd("/"c, "\"c))
            binding.ElementB.Value = String.Format("{0}/reliability", GetBindingPath(m_DeviceObjectRequestName).TrimEnd("/"c, "\"c))
            binding.SyncAToB.Value = Nothing
            Dim synchronization As New PropertySynchronization()
            synchronization.Triggers.Value.Add(New BindingSynchronizationOnChangeTrigger())
            binding.SyncBToA.Value = synchronization
        End Sub

        Private Function GetBindingPath(requestName As String) As String
            Dim componentRequest = DeviceRestComponent.GetComponentRequestFromObject(m_Resource.DevicePlatform, m_Resource, requestName)
            Dim formattedUri = DeviceRestComponent.FormatParameters(componentRequest.Uri, m_FormatParameters())
            Return DeviceRestComponent.MakeAbsoluteUri(formattedUri)
        End Function

        Private Shared Function CreateControlElementSynchronization() As ControlElementSynchronization
            Dim synchronization As New ControlElementSynchronization()
            synchronization.Options.Value.SyncPriorities.Value = True
            synchronization.Options.Value.SyncOutOfService.Value = True
            synchronization.Triggers.Value.Add(New BindingSynchronizationOnChangeTrigger())
            Return synchronization
        End Function

    End Class

    ''' <summary>
    ''' The configuration requests an IP2 resource gives: the one request it makes, or none where it makes none.
    ''' </summary>
    Friend Module IP2ConfigurationRequestLists

        Public Function ListOf(request As IP2ConfigurationRequest) As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest)
            If request IsNot Nothing Then
                requests.Add(request)
            End If
            Return requests
        End Function

    End Module
End Namespace
