Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates

Namespace Configuration.IP2
    ''' <summary>
    ''' The two bindings that tie the BACnet object of an IP2 resource to its object on the device: the object itself
    ''' (initialized from the device object, then kept in step both ways with priorities and out of service) and its
    ''' reliability (from the device object only). The sunblind output object and the multi sensor input use it.
    ''' </summary>
    Friend NotInheritable Class IP2ObjectAndReliabilityBindings

        Private ReadOnly m_Resource As BacnetIPObjectResource
        Private ReadOnly m_BindingManager As IP2ResourceBindingManager
        Private ReadOnly m_FormatParameters As Func(Of Dictionary(Of String, ComponentFormatParameter))
        Private ReadOnly m_ObjectBindingName As String
        Private ReadOnly m_ReliabilityBindingName As String
        Private ReadOnly m_DeviceObjectRequestName As String

        Public Sub New(resource As BacnetIPObjectResource, bindingManager As IP2ResourceBindingManager, formatParameters As Func(Of Dictionary(Of String, ComponentFormatParameter)),
                       objectBindingName As String, reliabilityBindingName As String, deviceObjectRequestName As String)
            m_Resource = resource
            m_BindingManager = bindingManager
            m_FormatParameters = formatParameters
            m_ObjectBindingName = objectBindingName
            m_ReliabilityBindingName = reliabilityBindingName
            m_DeviceObjectRequestName = deviceObjectRequestName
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
End Namespace
