' Connects an IP2 platform resource for the common SmartSense configuration to device bindings,
' REST configuration requests and change tracking. RefreshBindings drops all bindings and clears
' the name-to-value map. It then registers one binding per value whose data source is a resource.
' The setup callback for each binding looks up that map to fill in both endpoints and the
' synchronization in each direction. Save and Cancel record the compilation CRC that HasChanged
' later compares against. ShouldConfigureDevice and ValidateDeviceRequirements let unmet device
' requirements pass only while IsEffective is false.
Imports System.Collections.Generic
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense
Imports Braretix.Network.Data.Rest.Requests
Imports System.Net
Imports System.Text
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties.Extensions
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2.SmartSense
    ''' <summary>
    ''' Summary of IP2SmartSenseCommonResource.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
    <PlatformResourceAttribute(GetType(IP2Platform))>
    <ResourceBlockInfo(GetType(IP2SmartSenseModule))>
    <ObjectJsonWriter(GetType(IP2SmartSenseCommonResourceGfxJsonWriter))>
    Public Class IP2SmartSenseCommonResource
        Inherits SmartSenseCommonResource
        Implements IIP2Resource
        Implements IBindingOwner

#Region "Fields"

        Public Const BacnetSmartSenseValueBindingNamePrefix As String = "BacnetSmartSenseGlobalValue"

        ''' <summary>
        ''' Bindings.
        ''' </summary>
        <NonSerialized>
        Private m_BindingOwnerGuid As String
        ''' <summary>
        ''' The binding manager and owner guid are rebuilt by InitializeBindingManager in both
        ''' constructors, so they exist even after deserialization.
        ''' </summary>
        <NonSerialized>
        Private m_BindingManager As IP2ResourceBindingManager
        ''' <summary>
        ''' Maps each binding name to its SmartSenseValue. RegisterBacnetSmartSenseValueBinding
        ''' fills it and SetupBacnetSmartSenseValueBinding reads it. A setup call for a name with no
        ''' entry makes the dictionary indexer throw KeyNotFoundException.
        ''' </summary>
        <NonSerialized>
        Private ReadOnly m_BacnetSmartSenseValueBindingInfo As Dictionary(Of String, SmartSenseValue) = New Dictionary(Of String, SmartSenseValue)

        ''' <summary>
        ''' Webserver configuration.
        ''' </summary>
        <NonSerialized>
        Private ReadOnly m_ConfigurationDataHandler As IP2SmartSenseCommonConfigurationDataHandler = New IP2SmartSenseCommonConfigurationDataHandler(Me)

        ''' <summary>
        ''' Compilation.
        ''' </summary>
        <NonSerialized>
        Private m_OldCompilationDataCrc As UInteger?
#End Region

#Region "Implementation of IComponentFormatParameterProvider"

        ''' <summary>
        ''' A new empty dictionary is returned on every call, so the request creation info built
        ''' with this object as provider gets no format parameters.
        ''' </summary>
        Public ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return New Dictionary(Of String, ComponentFormatParameter)
            End Get
        End Property

#End Region

#Region "Implementation of IResource"

        Public ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

#End Region

#Region "Implementation of IBindingOwner"

        ''' <summary>
        ''' <see cref="IBindingOwner.Guid" />
        ''' </summary>
        Private ReadOnly Property IBindingOwner_Guid As String Implements IBindingOwner.Guid
            Get
                ' Holds the guid made in InitializeBindingManager, unless SetObjectData replaced
                ' it with a stored non-empty value.
                Return m_BindingOwnerGuid
            End Get
        End Property

#End Region

#Region "Propeties"

        ''' <summary>
        ''' The resource binding manager.
        ''' </summary>
        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return m_BindingManager
            End Get
        End Property

        ''' <summary>
        ''' Gets resource configuration data handler.
        ''' </summary>
        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        Private ReadOnly Property IsEffective As Boolean
            Get
                ' True when the configuration holds any non-system enumeration, any dynamic value,
                ' any custom action or any group definition. Because Or is used rather than
                ' OrElse, all four operands are evaluated.
                Return EnumerationManager.Enumerations.Any(Function(e) Not SmartSenseEnumerationManager.IsSystemEnumeration(e)) Or ValueManager.Values.Any(Function(v) v.IsDynamic) Or CustomActionManager.CustomActions.Count > 0 Or GroupDefinitionManager.GroupDefinitions.Count > 0
            End Get
        End Property
#End Region

#Region "Construction"

        Public Sub New(index As Integer)
            MyBase.New(index)

            ' Runs after the base constructor, so the owner guid and the manager that wraps this
            ' instance are both set before any binding is registered.
            InitializeBindingManager()
        End Sub

        ' This constructor is used for deserialisation.
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' Both fields are NonSerialized, so they must be recreated here. SetObjectData may
            ' then overwrite the freshly generated guid with the stored one.
            InitializeBindingManager()
        End Sub

        Private Sub InitializeBindingManager()
            m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            m_BindingManager = New IP2ResourceBindingManager(Me)
        End Sub

        ''' <summary>
        ''' Only the owner guid is added beyond the base data; the binding manager and value map are
        ''' rebuilt rather than stored.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue(NameOf(m_BindingOwnerGuid), m_BindingOwnerGuid)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            Dim bindingOwnerGuid As String = Nothing
            ' A missing entry yields String.Empty, and the check below then keeps the guid
            ' generated at construction.
            SerializationTools.TryGetElementInSerializationInfo(info, NameOf(m_BindingOwnerGuid), bindingOwnerGuid, String.Empty)

            If Not String.IsNullOrEmpty(bindingOwnerGuid) Then
                m_BindingOwnerGuid = bindingOwnerGuid
            End If
        End Sub

#End Region

#Region "Update"
        ''' <summary>
        ''' If DeviceRequirementManager is Nothing, the null-conditional call skips validation and
        ''' the result is True. On a DeviceRequirementException the result is IsEffective, so a
        ''' write still happens when there is user content and is skipped otherwise. Any other
        ''' exception propagates.
        ''' </summary>
        Public Overrides Function ShouldConfigureDevice() As Boolean
            Try
                DevicePlatform.DeviceRequirementManager?.ValidateRequirements(Me)
            Catch e As DeviceRequirementException
                ' Cancel the write
                Return IsEffective
            End Try

            Return True
        End Function

        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            If ShouldConfigureDevice() Then
                MyBase.InternalConfigureDevice(platform)
            Else
                NLog.LogManager.GetLogger("PlatformTraceSource").Debug("BLE Room Device Resources is not written to device.")
            End If
        End Sub
#End Region

        ''' <summary>
        ''' An unmet requirement is ignored only while IsEffective is false. When it is true, the
        ''' exception filter does not match and the exception reaches the caller.
        ''' </summary>
        Protected Overrides Sub ValidateDeviceRequirements(platform As Platform)
            Try
                MyBase.ValidateDeviceRequirements(platform)
            Catch e As DeviceRequirementException When Not IsEffective

            End Try
        End Sub

        Protected Overrides Function GetEnumerationManagerType() As Type
            Return GetType(IP2SmartSenseEnumerationManager)
        End Function

#Region "Compilation"

        ''' <summary>
        ''' The CRC check applies only after Save or Cancel has recorded a baseline. For example, a
        ''' baseline of 5 against a current CRC of 7 gives True. If ConfigurationCompilationManager
        ''' is Nothing, the lifted comparison is Nothing and the If treats it as False.
        ''' </summary>
        Public Overrides Function HasChanged() As Boolean
            If MyBase.HasChanged Then Return True

            If m_OldCompilationDataCrc.HasValue AndAlso m_OldCompilationDataCrc.Value <> ConfigurationCompilationManager?.CompilationOutputCompilableDataCrc Then Return True

            Return False
        End Function


        ''' <summary>
        ''' The CRC is recorded after the base save, so the saved state becomes the baseline for
        ''' HasChanged.
        ''' </summary>
        Public Overrides Sub Save()
            MyBase.Save()

            m_OldCompilationDataCrc = ConfigurationCompilationManager?.CompilationOutputCompilableDataCrc
        End Sub


        ''' <summary>
        ''' Cancel also resets the baseline, so the reverted state does not report a change.
        ''' </summary>
        Public Overrides Sub Cancel()
            MyBase.Cancel()

            m_OldCompilationDataCrc = ConfigurationCompilationManager?.CompilationOutputCompilableDataCrc
        End Sub

#End Region

#Region "Binding"
        ''' <summary>
        ''' Returns Nothing unless the data source is a SmartSenseValueDataSourceResource whose
        ''' resource info implements IIP2BindingUriProvider. RegisterBacnetSmartSenseValueBinding
        ''' then skips that value.
        ''' </summary>
        Private Function GetBindingUriProviderFromValue(value As SmartSenseValue) As IIP2BindingUriProvider
            Dim dataSource = TryCast(value.DataSource.Value, SmartSenseValueDataSourceResource)
            Return TryCast(dataSource?.GetResourceInfo(), IIP2BindingUriProvider)
        End Function

        Private Function GetWritePriorityFromValue(value As SmartSenseValue) As Integer
            Dim dataSource = TryCast(value.DataSource.Value, SmartSenseValueDataSourceResource)

            ' Falls back to 16 when the data source is not a resource, or when a write priority
            ' does not apply to it. If(…, False) turns a null data source into False.
            If Not If(dataSource?.IsWritePriorityApplicable(), False) Then
                Return 16
            End If

            Return dataSource.WritePriority.Value
        End Function

        ''' <summary>
        ''' Try refresh the internal bindings.
        ''' </summary>
        ''' <returns>True if internal binding refreshed, false otherwise (i.e: deserialization).</returns>
        Public Function TryRefreshBindings() As Boolean
            ' Bindings are not rebuilt while deserializing, and False is returned so the caller
            ' can tell.
            If InDeserializationProcess Then
                Return False
            End If

            RefreshBindings()
            Return True
        End Function
        ''' <summary>
        ''' Under SyncRoot, all existing bindings are unregistered and the map is emptied before
        ''' re-registering, so bindings for removed values disappear.
        ''' </summary>
        Private Sub RefreshBindings()
            Dim values As List(Of SmartSenseValue)

            ' Shall be locked in case an object that is being added concurrently triggers a binding refresh.
            SyncLock SyncRoot
                m_BindingManager.UnregisterBindings()

                ' Use a temporary list until all bindings refreshed.
                m_BacnetSmartSenseValueBindingInfo.Clear()

                ' Only values whose data source type is Resource are bound, and ToList snapshots
                ' them before the loop.
                values =
                    ValueManager.Values.Where(Function(v) v.DataSourceType.Value = SmartSenseValueDataSourceType.Resource).ToList()

                For Each value As SmartSenseValue In values
                    RegisterBacnetSmartSenseValueBinding(value)
                Next
            End SyncLock
        End Sub
        Private Sub RefreshBinding(name As String)
            BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Try refresh the internal bindings.
        ''' </summary>
        ''' <param name="name">Name of the binding to refresh.</param>
        ''' <returns>True if internal binding refreshed, false otherwise (i.e: deserialization).</returns>
        Private Function TryRefreshBinding(name As String) As Boolean
            ' Same deserialization guard as TryRefreshBindings, but for a single binding name.
            If InDeserializationProcess Then
                Return False
            End If

            RefreshBinding(name)
            Return True
        End Function

        ''' <summary>
        ''' The map entry is written before RegisterBinding, so the setup callback can always find
        ''' the value. A second value with the same index overwrites the earlier entry.
        ''' </summary>
        Private Sub RegisterBacnetSmartSenseValueBinding(value As SmartSenseValue)
            Dim resource As IIP2BindingUriProvider = GetBindingUriProviderFromValue(value)

            If resource Is Nothing Then
                Exit Sub
            End If

            Dim bindingName As String = GetBindingName(value)
            m_BacnetSmartSenseValueBindingInfo(bindingName) = value
            BindingManager.RegisterBinding(bindingName, GetBindingType(resource), AddressOf SetupBacnetSmartSenseValueBinding)
            TryRefreshBinding(bindingName)
        End Sub

        ''' <summary>
        ''' A resource that implements IIP2BindingFactoryInfoProvider chooses its own binding type;
        ''' any other resource gets ControlElementBinding.
        ''' </summary>
        Private Function GetBindingType(resource As IIP2BindingUriProvider) As Type
            Dim factoryInfoProvider As IIP2BindingFactoryInfoProvider = TryCast(resource, IIP2BindingFactoryInfoProvider)

            If factoryInfoProvider IsNot Nothing Then
                Return factoryInfoProvider.GetBindingType()
            End If
            Return GetType(ControlElementBinding)
        End Function

        ''' <summary>
        ''' ElementA is the data source resource and ElementB is the SmartSense global value.
        ''' SyncAToB copies resource to value, and SyncBToA writes the value back using the computed
        ''' priority.
        ''' </summary>
        Private Sub SetupBacnetSmartSenseValueBinding(binding As Binding)
            Dim value As SmartSenseValue = m_BacnetSmartSenseValueBindingInfo(binding.Name.Value)
            Dim resource = GetBindingUriProviderFromValue(value)
            Dim writePriority As Integer = GetWritePriorityFromValue(value)
            binding.InitDirection.Value = GetSynchronizationInitDirection(resource)
            binding.ElementA.Value = GetResourceBindingPath(resource)
            binding.ElementB.Value = GetSmartSenseValueBindingPath(value, binding)
            binding.SyncAToB.Value = GetBacnetToSmartSenseValueSynchronization(resource)
            binding.SyncBToA.Value = GetSmartSenseValueToBacnetSynchronization(writePriority, resource)
        End Sub

        ''' <summary>
        ''' Without a factory info provider, the initial synchronization direction defaults to
        ''' FromBToA.
        ''' </summary>
        Private Function GetSynchronizationInitDirection(resource As IIP2BindingUriProvider) As BindingSynchronizationDirection
            Dim factoryInfoProvider As IIP2BindingFactoryInfoProvider = TryCast(resource, IIP2BindingFactoryInfoProvider)

            If factoryInfoProvider IsNot Nothing Then
                Return factoryInfoProvider.GetInitDirection(BindingEndpoint.ElementA)
            End If

            Return BindingSynchronizationDirection.FromBToA
        End Function

        Private Function GetResourceBindingPath(resource As IIP2BindingUriProvider) As String
            Return resource.GetBindingAbsoluteUri()
        End Function

        Private Function GetSmartSenseValueBindingPath(value As SmartSenseValue, binding As Binding) As String
            ' The trailing slash of the "Write" component URI is trimmed so the join below does
            ' not double it. Value index 0 gives "{componentUri}/global-values/1", and a
            ' PropertyBinding adds "/present-value".
            Dim componentUri As String = DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.GetComponentRequestFromObject(CType(DevicePlatform, IP2Platform), Me, "Write").Uri).TrimEnd("/"c)
            Dim uriStringBuilder As StringBuilder = New StringBuilder($"{componentUri}/global-values/{value.Index + 1}")

            If TypeOf binding Is PropertyBinding Then
                uriStringBuilder.Append("/present-value")
            End If

            Return uriStringBuilder.ToString()
        End Function

        ''' <summary>
        ''' A factory info provider supplies the synchronization for ElementA, direction FromAToB.
        ''' Otherwise a ControlElementSynchronization syncs the value on every change, with no write
        ''' priority.
        ''' </summary>
        Private Function GetBacnetToSmartSenseValueSynchronization(resource As IIP2BindingUriProvider) As BindingSynchronization
            Dim factoryInfoProvider As IIP2BindingFactoryInfoProvider = TryCast(resource, IIP2BindingFactoryInfoProvider)

            If factoryInfoProvider IsNot Nothing Then
                Return factoryInfoProvider.GetBindingSynchronization(BindingEndpoint.ElementA, BindingSynchronizationDirection.FromAToB)
            End If

            Dim trigger = New BindingSynchronizationOnChangeTrigger

            Dim synchonisation = New ControlElementSynchronization
            synchonisation.Options.Value.SyncValue.Value = True

            synchonisation.Triggers.Value.Add(trigger)

            Return synchonisation
        End Function

        ''' <summary>
        ''' Same fallback as the reverse direction, except that the write priority from
        ''' GetWritePriorityFromValue is also set, for example 16 when none applies.
        ''' </summary>
        Private Function GetSmartSenseValueToBacnetSynchronization(writePriority As Integer, resource As IIP2BindingUriProvider) As BindingSynchronization
            Dim factoryInfoProvider As IIP2BindingFactoryInfoProvider = TryCast(resource, IIP2BindingFactoryInfoProvider)

            If factoryInfoProvider IsNot Nothing Then
                Return factoryInfoProvider.GetBindingSynchronization(BindingEndpoint.ElementA, BindingSynchronizationDirection.FromBToA)
            End If

            Dim trigger = New BindingSynchronizationOnChangeTrigger

            Dim synchonisation = New ControlElementSynchronization
            synchonisation.Options.Value.SyncValue.Value = True
            synchonisation.Options.Value.WritePriority.Value = writePriority

            synchonisation.Triggers.Value.Add(trigger)

            Return synchonisation
        End Function

        ''' <summary>
        ''' The name uses the one-based index, so the value at index 4 is bound as
        ''' "BacnetSmartSenseGlobalValue5".
        ''' </summary>
        Private Shared Function GetBindingName(value As SmartSenseValue) As String
            Return $"{BacnetSmartSenseValueBindingNamePrefix}{value.Index + 1}"
        End Function

#End Region

        ''' <summary>
        ''' Provide the write requests.
        ''' </summary>
        ''' <returns>The list of configuration requests.</returns>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            ' Holds zero or one request, depending on whether a write request can be created.
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim writeRequest = Me.CreateDeviceConfigurationWriteRequest()

            If writeRequest IsNot Nothing Then requests.Add(writeRequest)

            Return requests
        End Function

        ''' <summary>
        ''' Provide the read requests.
        ''' </summary>
        ''' <returns>The list of configuration requests.</returns>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            ' Returns up to three requests in a fixed order: configuration, bindings reference,
            ' then graphics configurations reference. Any that cannot be created are left out.
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim readRequest = Me.CreateDeviceConfigurationReadRequest()

            If readRequest IsNot Nothing Then requests.Add(readRequest)

            Dim readParameterRequest = CreateBindingsReferenceReadRequest()

            If readParameterRequest IsNot Nothing Then requests.Add(readParameterRequest)

            Dim readGfxConfigurationsReferenceRequest = CreateGfxConfigurationsReferenceReadRequest()

            If readGfxConfigurationsReferenceRequest IsNot Nothing Then requests.Add(readGfxConfigurationsReferenceRequest)

            Return requests
        End Function

        ''' <summary>
        ''' Returns Nothing when the device REST component has no "ReadBindingsReference" request.
        ''' HTTP 404 is listed as a supported status, and the body is cleared so the read sends
        ''' none.
        ''' </summary>
        Private Function CreateBindingsReferenceReadRequest() As IP2ConfigurationRequest
            Dim componentRequest = DeviceRestComponent.GetComponentRequestFromObject(CType(DevicePlatform, IP2Platform), Me, "ReadBindingsReference")
            If componentRequest Is Nothing Then
                Return Nothing
            End If

            Dim creationInfo = componentRequest.GetCreationInfo(
                        CType(Me, IComponentFormatParameterProvider))

            creationInfo.SupportedHttpStatusCodes.Add(HttpStatusCode.NotFound)

            creationInfo.Body = CType(Nothing, IRequestBodyCreationInfo)
            Dim configurationContext As IIP2ConfigurationContext = New IP2ResourceConfigurationContext(Me)

            Return New IP2ConfigurationRequest(creationInfo, configurationContext)
        End Function

        ''' <summary>
        ''' Follows the same pattern as CreateBindingsReferenceReadRequest, but for the
        ''' "ReadGfxConfigurationsReference" request.
        ''' </summary>
        Private Function CreateGfxConfigurationsReferenceReadRequest() As IP2ConfigurationRequest
            Dim componentRequest = DeviceRestComponent.GetComponentRequestFromObject(CType(DevicePlatform, IP2Platform), Me, "ReadGfxConfigurationsReference")
            If componentRequest Is Nothing Then
                Return Nothing
            End If

            Dim creationInfo = componentRequest.GetCreationInfo(
                        CType(Me, IComponentFormatParameterProvider))

            creationInfo.SupportedHttpStatusCodes.Add(HttpStatusCode.NotFound)

            creationInfo.Body = CType(Nothing, IRequestBodyCreationInfo)
            Dim configurationContext As IIP2ConfigurationContext = New IP2ResourceConfigurationContext(Me)

            Return New IP2ConfigurationRequest(creationInfo, configurationContext)
        End Function

        ''' <summary>
        ''' Provide the delete requests.
        ''' </summary>
        ''' <returns>The list of configuration requests.</returns>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            ' Holds zero or one delete request.
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim deleteRequest = Me.CreateDeviceConfigurationDeleteRequest()

            If deleteRequest IsNot Nothing Then requests.Add(deleteRequest)

            Return requests
        End Function
    End Class
End Namespace
