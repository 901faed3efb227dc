' Models a BACnet/IP network value for the IP2 platform. It reads or writes a property of an
' object on a remote device, the local device or any device, or with ToRemoteObject the object as
' a whole, and links by index to an IP2BacnetNetworkPolicyResource through its Policy property.
' Overridden base change handlers keep two cached path-like target signatures and a cached policy
' identity key current. ValidateConfiguration uses those signatures to find other network values
' on the same object or property and to enforce a matching operation, policy and fallback value.
' Handlers on the resource manager keep the Policy index on the same policy resource when policies
' are renumbered or removed. The rest turns Operation into device configuration requests, binding
' URIs, binding synchronization and remote property lists, backed by shared tables of object-type
' path names, remote-object property identifiers and their alternate names.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.Import.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.IP2
    ''' <summary>
    ''' The attributes bind this resource to the IP2 platform, its block type, a device package
    ''' requirement and the JSON reader and writer. ObjectImportHandlerProvider names
    ''' ProvideImportHandler and ProvideImportContexts as strings, so those shared methods at the
    ''' end of the class must keep those exact names.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <ResourceBlockInfo(GetType(IP2BacnetNetworkValue))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2NetworkValueResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2NetworkValueResourceGfxJsonReader))>
    <ObjectImportHandlerProvider("ProvideImportHandler", "ProvideImportContexts")>
    Public Class IP2BacnetNetworkValueResource
        Inherits BacnetIPNetworkValueResource
        Implements IIP2Resource, ICustomTrendLogIdProvider, IIP2RuntimeObjectsProvider, IIP2BindingFactoryInfoProvider

        ''' <summary>
        ''' Device instance written into target signatures and into the deviceInstance format
        ''' parameter when IsUsingAnyDevices is true. It is one more than the &amp;H3FFFFF used for
        ''' the local device, so local, any-device and ordinary targets get different signatures
        ''' unless a configured device instance equals one of those two values.
        ''' </summary>
        Public Const AnyDeviceIdentifier As Integer = 4194304
        ''' <summary>
        ''' Lower bound used by ValidatePropertyID. For a valid remote object type, a property
        ''' identifier with no standard definition must be at least this value. An unknown id of 300
        ''' is rejected, while 600 passes.
        ''' </summary>
        Private Const FirstBacnetCustomPropertyIdentifier As Integer = 512

        ''' <summary>
        ''' Names of the two import contexts. ProvideImportContexts lists both and
        ''' ProvideImportHandler switches on them, so a new context needs an entry in both places.
        ''' </summary>
        Public Const RemoteObjectImportContext As String = "RemoteObject"
        Public Const DeviceRemoteObjectImportContext As String = "DeviceRemoteObject"

        ''' <summary>
        ''' Identity key of the linked policy resource, captured by RefreshPolicyKey at Save, setup
        ''' and policy change. HasChanged compares it with the current key, so losing or replacing
        ''' the policy resource marks this resource changed even when the Policy index stays the
        ''' same. It is not serialized, so it is Nothing after loading until the next refresh.
        ''' </summary>
        <NonSerialized()>
        Private m_PolicyKey As String = Nothing
        ''' <summary>
        ''' Cached object signature built by FormatTargetObjectSignature. It is not serialized.
        ''' GetTargetObjectSignature rebuilds it whenever it is Nothing or empty, and the target,
        ''' operation, device, object, property and any-device change handlers refresh it eagerly.
        ''' </summary>
        <NonSerialized()>
        Private m_TargetObjectSignature As String = Nothing
        ''' <summary>
        ''' Cached property signature: the object signature plus a property segment. It is rebuilt
        ''' lazily the same way and refreshed by the same handlers, since an operation change alone
        ''' can switch its last segment to All.
        ''' </summary>
        <NonSerialized()>
        Private m_TargetPropertySignature As String = Nothing
        ''' <summary>
        ''' Handler exposed through IIP2Resource.ConfigurationDataHandler. Because it is excluded
        ''' from serialization, both constructors create it, passing Me and using
        ''' IP2NetworkValueGfxConfigurationAnalyzer as the analyzer type.
        ''' </summary>
        <NonSerialized()>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

        ''' <summary>
        ''' Constructor for a new resource at the given index. The base constructor runs first, then
        ''' the configuration data handler is created for this instance.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)

            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2NetworkValueGfxConfigurationAnalyzer)(Me)
        End Sub

        ''' <summary>
        ''' Deserialization constructor. It must recreate the configuration data handler itself,
        ''' because that field is excluded from serialization and would otherwise stay Nothing on a
        ''' loaded resource.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2NetworkValueGfxConfigurationAnalyzer)(Me)
        End Sub

#Region "Properties"

        Protected Overrides ReadOnly Property NetworkPropertiesCategoryNameUpdatable As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property RestrictObjectType As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' This override and the six other Browsable(False) overrides below only hide inherited
        ''' settings from the property grid. Each returns the base value unchanged, so the settings
        ''' keep their stored values and base behavior.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property ReadMethod As GenericProperty(Of BacnetIPNetworkValueReadMethod)
            Get
                Return MyBase.ReadMethod
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property ConfirmedCov As GenericProperty(Of Boolean)
            Get
                Return MyBase.ConfirmedCov
            End Get
        End Property

        ''' <summary>
        ''' Index of the linked IP2BacnetNetworkPolicyResource, stored under the key "Policy" that
        ''' InitializeProperties adds. The default, -1, means no policy. Choices come from
        ''' OnQueryNetworkPolicy, named by string in CustomEnumProvider. Edits reach
        ''' OnPolicyChanged, and the resource manager handlers rewrite the value when the linked
        ''' policy is renumbered or removed.
        ''' </summary>
        <DisplayName("Policy")>
        <Category("Network Properties")>
        <System.ComponentModel.DefaultValue(-1)>
        <CustomEnumProvider("OnQueryNetworkPolicy", False, True, True)>
        Public ReadOnly Property Policy As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("Policy"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Shown as the fallback value. OnValidateDefaultValueRange checks new values,
        ''' ValidateDefaultValue compares the value across network values on the same property, and
        ''' GetMainRemoteProperty copies it into the main remote property. NaN stands for a null
        ''' fallback, as the ValidateDefaultValue messages show.
        ''' </summary>
        <DisplayName("Fallback value")>
        <Reportable(True, 40, "Fallback Value")>
        <CustomValidator("OnValidateDefaultValueRange")>
        Public Overrides ReadOnly Property DefaultValue As GenericProperty(Of Single)
            Get
                Return MyBase.DefaultValue
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property CovSubscriptionTime As PropertyWithUnits(Of Single)
            Get
                Return MyBase.CovSubscriptionTime
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property MaxReceiveTime As PropertyWithUnits(Of Single)
            Get
                Return MyBase.MaxReceiveTime
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property UpdateInterval As PropertyWithUnits(Of Single)
            Get
                Return MyBase.UpdateInterval
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property MinSendTime As PropertyWithUnits(Of Single)
            Get
                Return MyBase.MinSendTime
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property CovIncrement As GenericProperty(Of Single)
            Get
                Return MyBase.CovIncrement
            End Get
        End Property

        ''' <summary>
        ''' True only for FromRemoteDevice with UseAnyDevices set; a UseAnyDevices flag left on
        ''' under another operation does not count. GetDeviceInstanceForSignature and
        ''' GetFormatParameterDeviceInstance use it to substitute AnyDeviceIdentifier for the
        ''' configured device instance.
        ''' </summary>
        Public ReadOnly Property IsUsingAnyDevices As Boolean
            Get
                If Operation.Value = BacnetIPNetworkValueOperation.FromRemoteDevice AndAlso UseAnyDevices.Value Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same condition as IsUsingAnyDevices. It is used where the policy's read method must be
        ''' ReceiveBroadcast: ValidatePolicy rejects any other read method, and
        ''' CreateNetworkPolicyResource presets it on new policies.
        ''' </summary>
        Private ReadOnly Property IsReadMethodReceiveBroadcastRequired As Boolean
            Get
                Return Operation.Value = BacnetIPNetworkValueOperation.FromRemoteDevice AndAlso UseAnyDevices.Value
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Refreshes the policy key after the base save, so HasChanged from then on compares
        ''' against the policy that was linked at save time.
        ''' </summary>
        Public Overrides Sub Save()
            MyBase.Save()
            RefreshPolicyKey()
        End Sub

        ''' <summary>
        ''' Reports a change either from the base state or when the linked policy's identity key
        ''' differs from the saved key. The base check runs first and short-circuits the policy
        ''' lookup.
        ''' </summary>
        Public Overrides Function HasChanged() As Boolean
            Return MyBase.HasChanged() OrElse HasPolicyKeyChanged()
        End Function

        ''' <summary>
        ''' Inserts Policy directly before DefaultValue so it takes that position in the property
        ''' list. It then calls Save so the freshly added property counts as saved state and the
        ''' policy key is captured. The base properties must already exist, since IndexOf has to
        ''' locate DefaultValue among them.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            Me.Properties.Insert(Me.Properties.IndexOf(Me.DefaultValue), New GenericProperty(Of Integer)(Me, "Policy"))
            Save()
        End Sub

        ''' <summary>
        ''' Only a new resource gets a policy chosen automatically. If Policy is still -1, the first
        ''' policy known to the manager is assigned and saved; with no policy available it stays -1.
        ''' Attributes are also assigned only for new resources, while every resource, new or
        ''' loaded, then recomputes its policy key and both target signatures.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            If IsNew Then
                If Policy.Value = -1 Then
                    Dim policyRes = GetFirstNetworkPolicyResource()
                    If Not policyRes Is Nothing Then
                        ' The policy is reached through ResourceUsageInfo to read its Index, the
                        ' same number that Policy stores and that OnQueryNetworkPolicy offers.
                        Policy.Value = CType(policyRes, ResourceUsageInfo).Index
                        Policy.Save()
                    End If
                End If

                AssignConfigurationAttributes()
            End If

            RefreshPolicyKey()
            RefreshTargetObjectSignature()
            RefreshTargetPropertySignature()
        End Sub

        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()
        End Sub

        ''' <summary>
        ''' After a batch update, the configuration attributes are assigned again so they reflect
        ''' the final values. AssignUseAnyDevicesAttributes leaves the non-FromRemoteDevice case
        ''' untouched while InUpdate is set.
        ''' </summary>
        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()

            AssignConfigurationAttributes()
        End Sub

        ''' <summary>
        ''' Insertion into a project is delegated to IP2BacnetNetworkValueResourceInsertHelper. It
        ''' receives this resource, the preferred index and the overrideConfiguration flag, and its
        ''' result is returned as is.
        ''' </summary>
        Public Overrides Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult
            Return New IP2BacnetNetworkValueResourceInsertHelper(placeHolderInsertHelper, prj).InsertNetworkValue(Me, preferredIndex, overrideConfiguration)
        End Function

        ''' <summary>
        ''' When relations are copied, a relation whose target is a policy resource yields Nothing
        ''' instead of a target, so this copy path does not carry the policy association. All other
        ''' relations use the base lookup.
        ''' </summary>
        Protected Overrides Function GetTargetResourceForRelationCopy(sourceRelation As ResourceRelationship, targetOwnerResource As ResourceUsageInfo) As ConfigurableResource
            If TypeOf sourceRelation.ToResource Is IP2BacnetNetworkPolicyResource Then
                Return Nothing
            Else
                Return MyBase.GetTargetResourceForRelationCopy(sourceRelation, targetOwnerResource)
            End If
        End Function

        ''' <summary>
        ''' Detaches both manager handlers before the base deletion, so a deleted network value no
        ''' longer resets or renumbers its Policy in response to later manager events. This step is
        ''' skipped when no manager is attached.
        ''' </summary>
        Public Overrides Sub Delete()
            If Not ResourceManager Is Nothing Then
                RemoveHandler ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
                RemoveHandler ResourceManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
            End If

            MyBase.Delete()
        End Sub

#Region "Present value"

        ''' <summary>
        ''' Each call here, and in the formatted variant below, builds a new runtime helper and
        ''' calls ReadRemoteObjectFromDevice afresh, so nothing is cached between requests. The
        ''' value is returned as a Single.
        ''' </summary>
        Protected Overrides Function IPresentValueHolder_GetValue() As Object
            Return GetPresentValueRuntimeInfo().GetValueAsSingle()
        End Function

        ''' <summary>
        ''' Formats the same runtime property using this resource's ResourceFormat.
        ''' </summary>
        Protected Overrides Function IPresentValueHolder_GetFormattedValue() As String
            Return GetPresentValueRuntimeInfo().GetFormattedValue(Me.ResourceFormat)
        End Function

        ''' <summary>
        ''' Picks the entry of the remote object's Properties keyed by the configured target
        ''' property identifier. For example, a ToRemoteObject value uses PresentValue, since its
        ''' property id is forced to PresentValue.
        ''' </summary>
        Private Function GetPresentValueRuntimeInfo() As IP2RemotePropertyRuntimeInfo
            Dim runtimeHelper = New IP2BacnetNetworkValueRuntimeHelper(Me)
            Dim remoteObject = runtimeHelper.ReadRemoteObjectFromDevice()
            Dim propertyId = Target.Value.PropertyIdentifier.Value
            Return remoteObject.Properties(propertyId)
        End Function

#End Region

#Region "Resource manager handler"

        ''' <summary>
        ''' Moves the ResourceRemoved and ResourceIndexChanged subscriptions from the old manager to
        ''' the new one after the base handling. This way the Policy-tracking handlers listen to the
        ''' manager the resource now belongs to. Either manager may be Nothing, and that side is
        ''' then skipped.
        ''' </summary>
        Protected Overrides Sub OnResourceManagerChanged(oldManager As ResourceManager, newManager As ResourceManager)
            MyBase.OnResourceManagerChanged(oldManager, newManager)

            If Not oldManager Is Nothing Then
                RemoveHandler oldManager.ResourceRemoved, AddressOf OnResourceRemoved
                RemoveHandler oldManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
            End If

            If Not newManager Is Nothing Then
                AddHandler newManager.ResourceRemoved, AddressOf OnResourceRemoved
                AddHandler newManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
            End If
        End Sub

#End Region

#Region "Resource property handler"

        ''' <summary>
        ''' Policy changes are handled only when ShouldHandleChange accepts the event, and the
        ''' Policy property is matched by reference on the root event. ManualChange stays True while
        ''' OnPolicyChanged runs and is reset in Finally even if it throws. The base handler is then
        ''' called for every event, whether or not it was handled here.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If ShouldHandleChange(e) Then
                ManualChange = True
                Try
                    If e.RootEvent.Property Is Policy Then OnPolicyChanged(e)
                Finally
                    ManualChange = False
                End Try
            End If

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' The base target handling runs first, then both signatures are rebuilt from the new
        ''' target. The device, object type, object instance and property id handlers below follow
        ''' the same pattern, because each of those values is a segment of the signatures.
        ''' </summary>
        Protected Overrides Sub HandleTargetChange()
            MyBase.HandleTargetChange()
            RefreshTargetObjectSignature()
            RefreshTargetPropertySignature()
        End Sub

        ''' <summary>
        ''' After the base handling, ToRemoteObject and any-device reads force the property id to
        ''' PresentValue before the signatures are rebuilt. For ToRemoteObject the property
        ''' signature still ends in All, since GetPropertyIdentifierForSignature substitutes All for
        ''' that operation, e.g. devices\12\objects\AnalogValue\3\properties\All.
        ''' </summary>
        Protected Overrides Sub HandleOperationChange()
            MyBase.HandleOperationChange()

            If Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject OrElse (Operation.Value = BacnetIPNetworkValueOperation.FromRemoteDevice AndAlso UseAnyDevices.Value) Then
                Target.Value.PropertyIdentifier.FastSetValue(PropertyIdentifier.PresentValue)
            End If
            RefreshTargetObjectSignature()
            RefreshTargetPropertySignature()
        End Sub

        Protected Overrides Sub HandleDeviceIDChange()
            MyBase.HandleDeviceIDChange()
            RefreshTargetObjectSignature()
            RefreshTargetPropertySignature()
        End Sub

        Protected Overrides Sub HandleObjectTypeChange()
            MyBase.HandleObjectTypeChange()
            RefreshTargetObjectSignature()
            RefreshTargetPropertySignature()
        End Sub

        Protected Overrides Sub HandleObjectInstanceChange()
            MyBase.HandleObjectInstanceChange()
            RefreshTargetObjectSignature()
            RefreshTargetPropertySignature()
        End Sub

        Protected Overrides Sub HandlePropertyIDChange()
            MyBase.HandlePropertyIDChange()
            RefreshTargetObjectSignature()
            RefreshTargetPropertySignature()
        End Sub

        ''' <summary>
        ''' Nothing happens while Target is Nothing. Device id attributes are reassigned first.
        ''' Turning any-device on forces the property id to PresentValue and runs
        ''' HandlePropertyIDChange so the base reacts to the new id. The property id's read-only
        ''' state and both signatures are updated whether the flag went on or off.
        ''' </summary>
        Protected Overrides Sub HandleUseAnyDevicesChange()
            If Target Is Nothing Then Return

            AssignDeviceIDAttributes()
            If UseAnyDevices.Value Then
                Target.Value.PropertyIdentifier.FastSetValue(PropertyIdentifier.PresentValue)
                HandlePropertyIDChange()
            End If
            AssignPropertyIDAttributes()
            RefreshTargetObjectSignature()
            RefreshTargetPropertySignature()
        End Sub

        ''' <summary>
        ''' Replaces the base reaction with nothing. The receive-broadcast read method that
        ''' any-device reads need is checked in ValidatePolicy and preset by
        ''' CreateNetworkPolicyResource instead.
        ''' </summary>
        Protected Overrides Sub HandleReadMethodChange()
            ' if any device, read method is forced to receive broadcast
        End Sub

        ''' <summary>
        ''' Moves the association from the old policy index to the new one, both read from the event
        ''' as Integer. Either step does nothing when there is no manager or when its index resolves
        ''' to no policy resource. The policy key is then refreshed to match the new policy.
        ''' </summary>
        Private Sub OnPolicyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            RemoveNetworkPolicyResourceRelation(CInt(e.OldValue))
            AddNetworkPolicyResourceRelation(CInt(e.NewValue))
            RefreshPolicyKey()
        End Sub

        ''' <summary>
        ''' Acts only on removals from the resource collection outside deserialization. When the
        ''' removed resource is the linked policy, Policy falls back to -1 and is saved. A removal
        ''' from a TemporaryProject leaves Policy unchanged. Example: Policy is 3 and policy 3 is
        ''' removed from the project, so Policy becomes -1.
        ''' </summary>
        Private Sub OnResourceRemoved(sender As Object, e As ResourceEventArgs)
            If e.Context = ResourceEventContext.ResourceCollection AndAlso Not InDeserializationProcess Then
                Dim rs = TryCast(e.Resource, IP2BacnetNetworkPolicyResource)
                If Not rs Is Nothing AndAlso CType(rs, ResourceUsageInfo).Index = Policy.Value AndAlso Not TypeOf CType(rs, ResourceUsageInfo).Project Is TemporaryProject Then
                    Policy.FastSetValue(-1)
                    Policy.Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Keeps Policy on the same policy resource when it is renumbered: if the moved resource
        ''' held the index Policy had, Policy takes its new Index. Example: Policy is 2 and policy 2
        ''' becomes 5, so Policy becomes 5. Unlike the removal handler, this one is not filtered on
        ''' deserialization.
        ''' </summary>
        Private Sub OnResourceIndexChanged(sender As Object, e As ResourceIndexChangeEventArgs)
            Dim rs = TryCast(e.Resource, IP2BacnetNetworkPolicyResource)
            If Not rs Is Nothing AndAlso e.OldIndex = Policy.Value Then
                Policy.FastSetValue(CType(rs, ResourceUsageInfo).Index)
                Policy.Save()
            End If
        End Sub
#End Region

#Region "Validation"

        ''' <summary>
        ''' After the base validation, the checks run in this order: operation, property id, policy,
        ''' fallback value. Each throws InvalidConfigurationException on its first violation, so
        ''' later checks are not reached once an earlier one fails.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platform)
            MyBase.ValidateConfiguration(platform)
            ValidateOperation()
            ValidatePropertyID()
            ValidatePolicy()
            ValidateDefaultValue()
        End Sub

        ''' <summary>
        ''' Returns quietly without a manager or without a linked policy. Otherwise two rules apply.
        ''' An any-device read needs a policy whose read method is ReceiveBroadcast. Every other
        ''' network value with the same object signature must point to the very same policy
        ''' resource, compared by reference.
        ''' </summary>
        Public Sub ValidatePolicy()
            If ResourceManager Is Nothing Then Return

            Dim policyRes = GetNetworkPolicyResource()
            If policyRes Is Nothing Then Return

            If IsReadMethodReceiveBroadcastRequired AndAlso policyRes.ReadMethod.Value <> BacnetIPNetworkValueReadMethod.ReceiveBroadcast Then
                Dim errmsg = EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueReadMethod), BacnetIPNetworkValueReadMethod.ReceiveBroadcast)
                Throw New InvalidConfigurationException(String.Format("The selected policy needs to be configured in '{0}' to be used to read any devices.", errmsg))
            End If

            ' The comparison uses the object signature, not the property one, so values on
            ' different properties of one object must still share a policy. Another value with no
            ' policy counts as different. Example: two values on devices\12\objects\AnalogValue\3
            ' linked to policies 0 and 1 fail.
            Dim otherRes = ResourceManager.GetResources(Of IP2BacnetNetworkValueResource)(True).FirstOrDefault(
                Function(res)
                    Return Not res Is Me AndAlso res.IsTargetingObject(GetTargetObjectSignature()) AndAlso Not policyRes Is res.GetNetworkPolicyResource()
                End Function
            )
            If Not otherRes Is Nothing Then Throw New InvalidConfigurationException(
                String.Format("All network values targeting the same object must use the same policy. {0} is configured differently.",
                              CType(otherRes, ResourceUsageInfo).SummarizedObjectIdentification))
        End Sub

        ''' <summary>
        ''' Skipped without a manager, when the resource is owned by a remote device, or when its
        ''' own operation is ToRemoteObject. The other values considered are those
        ''' AreSharingSameTarget matches against this one. For another value set to ToRemoteObject,
        ''' that means any property id in RemoteObjectProperties on the same object.
        ''' </summary>
        Public Sub ValidateOperation()
            If ResourceManager Is Nothing OrElse IsOwnedByRemoteDevice OrElse Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject Then Return

            Dim otherRes = ResourceManager.GetResources(Of IP2BacnetNetworkValueResource)(True).Where(
                Function(res)
                    Return Not res Is Me AndAlso CBool(AreSharingSameTarget(Me, res))
                End Function
            ).ToList()
            If otherRes.Count = 0 Then Return

            Dim otherResWithOperationToRemoteObject = otherRes.FirstOrDefault(Function(res) res.Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject)
            ' A ToRemoteObject value on the same target dictates the operation through
            ' GetRemoteObjectPropertyApplicableNetworkValueOperation: PresentValue needs
            ' UseCurrentFlags1, and any other property needs FromRemoteDevice. Example: a
            ' FromRemoteDevice value on PresentValue next to a ToRemoteObject value fails and
            ' names UseCurrentFlags1. When this check passes, the general rule below is not
            ' applied.
            If Not otherResWithOperationToRemoteObject Is Nothing Then
                Dim requiredOperation = GetRemoteObjectPropertyApplicableNetworkValueOperation(Target.Value.PropertyIdentifier.Value)
                If Operation.Value <> requiredOperation Then
                    Throw New InvalidConfigurationException(
                        $"All network values targeting the same object's property must use the same operation. Because {CType(otherResWithOperationToRemoteObject, ResourceUsageInfo).SummarizedObjectIdentification} is configured as a remote object, the operation can only be set to '{EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), requiredOperation)}'.")
                End If

                Return
            End If

            ' when an object's property is owned by the local device, there is
            ' cov notification when it changes irrespective of which network value
            ' updates it => all network values must use 'RespectOriginPriorityAndFlags'
            Dim otherResWithDifferentOperation = otherRes.FirstOrDefault(Function(res) res.Operation.Value <> Operation.Value)
            If Not otherResWithDifferentOperation Is Nothing Then
                ' Any difference in operation fails. The suggested operation is
                ' RespectOriginPriorityAndFlags for the local device and UseCurrentFlags1
                ' otherwise; it is added to the message only when this value does not already use
                ' it. Example: on a remote PresentValue, a FromRemoteDevice value next to a
                ' UseCurrentFlags1 value gets the suggestion, while the UseCurrentFlags1 value
                ' gets the same error without it.
                Dim requiredOperation = If(IsUsingLocalDevice, BacnetIPNetworkValueOperation.RespectOriginPriorityAndFlags, BacnetIPNetworkValueOperation.UseCurrentFlags1)
                Dim addMsg = String.Empty
                If Operation.Value <> requiredOperation Then addMsg = $" Consider setting operation to '{EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), requiredOperation)}'."
                Throw New InvalidConfigurationException(
                    $"All network values targeting the same object's property must use the same operation. {CType(otherResWithDifferentOperation, ResourceUsageInfo).SummarizedObjectIdentification} is configured differently.{addMsg}")
            End If
        End Sub

        ''' <summary>
        ''' Skipped without a manager or when this value's fallback is not effective. The same
        ''' sharing set as in ValidateOperation is built, and with no other value on the target
        ''' there is nothing to compare.
        ''' </summary>
        Public Sub ValidateDefaultValue()
            If ResourceManager Is Nothing OrElse Not IsDefaultValueEffective Then Return

            Dim otherRes = ResourceManager.GetResources(Of IP2BacnetNetworkValueResource)(True).Where(
                Function(res)
                    Return Not res Is Me AndAlso CBool(AreSharingSameTarget(Me, res))
                End Function
            ).ToList()
            If otherRes.Count = 0 Then Return

            Dim otherResWithOperationToRemoteObject = otherRes.FirstOrDefault(Function(res) res.Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject)
            ' Special case: a remote-device value that is not ToRemoteObject, on a remote-object
            ' property other than PresentValue, next to a ToRemoteObject value. Such a value may
            ' only have a NaN fallback. A NaN fallback ends validation right here, skipping the
            ' comparison below, and any number throws.
            If (IsUsingRemoteDevice AndAlso Operation.Value <> BacnetIPNetworkValueOperation.ToRemoteObject AndAlso RemoteObjectProperties.Contains(Target.Value.PropertyIdentifier.Value) AndAlso Target.Value.PropertyIdentifier.Value <> PropertyIdentifier.PresentValue) AndAlso Not otherResWithOperationToRemoteObject Is Nothing Then
                If Single.IsNaN(DefaultValue.Value) Then Return
                Throw New InvalidConfigurationException(
                    $"All network values targeting the same object's property must use the same fallback value. Because {CType(otherResWithOperationToRemoteObject, ResourceUsageInfo).SummarizedObjectIdentification} is configured as a remote object, the fallback value can only be set null.")
            End If

            ' Other values whose fallback is not effective are ignored. NaN is handled explicitly
            ' because the plain <> operator reports NaN as different from NaN. Examples: 5 vs 5
            ' matches and NaN vs NaN matches, while NaN vs 5 and 5 vs 6 differ and throw.
            Dim otherResWithDifferentDefaultValue = otherRes.FirstOrDefault(Function(res)
                                                                                If Not res.IsDefaultValueEffective Then Return False

                                                                                Dim resValue = res.DefaultValue.Value
                                                                                Dim thisResValue = Me.DefaultValue.Value
                                                                                If Single.IsNaN(resValue) AndAlso Single.IsNaN(thisResValue) Then
                                                                                    ' consider NaN == NaN
                                                                                    Return False
                                                                                ElseIf Single.IsNaN(resValue) OrElse Single.IsNaN(thisResValue) Then
                                                                                    Return True
                                                                                Else
                                                                                    Return resValue <> thisResValue
                                                                                End If
                                                                            End Function)
            If Not otherResWithDifferentDefaultValue Is Nothing Then
                Throw New InvalidConfigurationException($"All network values targeting the same object's property must use the same fallback value. {CType(otherResWithDifferentDefaultValue, ResourceUsageInfo).SummarizedObjectIdentification} is configured differently.")
            End If
        End Sub

        ''' <summary>
        ''' Applies only to object types that IsValidRemoteObjectType accepts. A property id known
        ''' as a standard property passes at any value, while an unknown one must be at least
        ''' FirstBacnetCustomPropertyIdentifier. Example: unknown id 100 fails and unknown id 700
        ''' passes.
        ''' </summary>
        Public Sub ValidatePropertyID()
            If IsValidRemoteObjectType(Target.Value.ObjectType.Value) Then
                If GetStandardBacnetObjectProperty(Target.Value.PropertyIdentifier.Value) Is Nothing AndAlso Target.Value.PropertyIdentifier.Value < FirstBacnetCustomPropertyIdentifier Then
                    Throw New InvalidConfigurationException($"Invalid value (custom {Target.Value.PropertyIdentifier.DisplayName} must be greater than Or equal to {FirstBacnetCustomPropertyIdentifier})")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Asymmetric test. Object signatures must match, ignoring case. Then res2 covers every id
        ''' in RemoteObjectProperties when it is ToRemoteObject, and only its own id otherwise;
        ''' res1's property id must be among them. Example: res1 on Units and res2 ToRemoteObject on
        ''' the same object match. With the roles swapped, res1 forced to PresentValue and res2 on
        ''' Units do not match.
        ''' </summary>
        Private Shared Function AreSharingSameTarget(res1 As IP2BacnetNetworkValueResource, res2 As IP2BacnetNetworkValueResource)
            If Not AreTargetSignaturesEqual(res1.GetTargetObjectSignature(), res2.GetTargetObjectSignature()) Then Return False

            Dim resPropIds = New List(Of PropertyIdentifier)()
            If res2.Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject Then
                resPropIds.AddRange(RemoteObjectProperties)
            Else
                resPropIds.Add(res2.Target.Value.PropertyIdentifier.Value)
            End If

            Return resPropIds.Contains(res1.Target.Value.PropertyIdentifier.Value)
        End Function

#End Region

#Region "ANY DEVICE"

        ''' <summary>
        ''' UseAnyDevices is operational only for FromRemoteDevice, and if it is already on, its
        ''' effects are applied again. For any other operation outside an update, it is made
        ''' non-operational, and a set flag is cleared with HandleUseAnyDevicesChange run to refresh
        ''' attributes and signatures. While InUpdate is set, that branch does nothing.
        ''' </summary>
        Protected Overrides Sub AssignUseAnyDevicesAttributes()
            If Operation.Value = BacnetIPNetworkValueOperation.FromRemoteDevice Then
                UseAnyDevices.AddAttribute(New OperationalAttribute(True))
                If UseAnyDevices.Value Then HandleUseAnyDevicesChange()
            ElseIf Not InUpdate Then
                UseAnyDevices.AddAttribute(New OperationalAttribute(False))
                If UseAnyDevices.Value Then
                    UseAnyDevices.Value = False
                    HandleUseAnyDevicesChange()
                End If
            End If
        End Sub

        ''' <summary>
        ''' The property id is locked for ToRemoteObject and for a set UseAnyDevices flag, the two
        ''' cases that force it to PresentValue. In every other case, any ReadOnly attribute is
        ''' removed so the id becomes editable again. This reads the raw UseAnyDevices flag, not
        ''' IsUsingAnyDevices.
        ''' </summary>
        Protected Overrides Sub AssignPropertyIDAttributes()
            If Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject OrElse UseAnyDevices.Value Then
                Target.Value.PropertyIdentifier.AddAttribute(New ReadOnlyAttribute(True))
            Else
                Target.Value.PropertyIdentifier.RemoveAttribute(Of ReadOnlyAttribute)()
            End If
        End Sub

        ''' <summary>
        ''' DataType is operational only for a remote device. Its ReadOnly attribute is removed
        ''' first and added back only when the property's data type is neither Unknown nor Any. A
        ''' property with a fixed type therefore keeps DataType locked, and re-running this after a
        ''' property change clears a stale lock.
        ''' </summary>
        Protected Overrides Sub AssignDataTypeAttributes()
            DataType.AddAttribute(New OperationalAttribute(IsUsingRemoteDevice))
            DataType.RemoveAttribute(Of ReadOnlyAttribute)()

            If Not {AsnPrimitiveType.Unknown, AsnPrimitiveType.Any}.Contains(GetDataTypeForProperty(Target.Value.PropertyIdentifier.Value)) Then DataType.AddAttribute(New ReadOnlyAttribute(True))
        End Sub

        ''' <summary>
        ''' Takes the primitive type from the first AsnMapToPrimitiveAttribute on the
        ''' PropertyIdentifier member, but only when that type is in SupportedDataTypes. Any
        ''' exception during the lookup is swallowed, and an unmapped or unsupported type falls
        ''' through to the base default.
        ''' </summary>
        Protected Overrides Function GetDefaultDataTypeForProperty(propertyId As PropertyIdentifier) As AsnPrimitiveType
            Try
                ' Check if an AsnMapToPrimitiveAttribute was specified
                Dim datatypeAttributes = EnumTools.GetEnumMemberAttributes(Of AsnMapToPrimitiveAttribute)(GetType(PropertyIdentifier), propertyId)
                If datatypeAttributes.Length > 0 AndAlso SupportedDataTypes.Contains(datatypeAttributes(0).PrimitiveType) Then Return datatypeAttributes(0).PrimitiveType
            Catch
                '  There was no AsnMapToPrimitiveAttribute attribute specified.
            End Try

            Return MyBase.GetDefaultDataTypeForProperty(propertyId)
        End Function

#End Region

#Region "ICustomTrendLogIdProvider"

        ''' <summary>
        ''' Returns the same constant for every instance, independent of index or configuration.
        ''' </summary>
        Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Return 700000
        End Function

#End Region

#Region "IP2 resource"

        ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' The configurable object id is the resource's configuration id from
        ''' GetResourceConfigurationId, exposed only through the interface.
        ''' </summary>
        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        ''' <summary>
        ''' Each of the three Provide methods wraps at most one request. A Nothing from the Create
        ''' extension gives an empty list rather than a list holding Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests = New List(Of IP2ConfigurationRequest)()
            Dim writeRequest = Me.CreateDeviceConfigurationWriteRequest()
            If Not writeRequest Is Nothing Then requests.Add(writeRequest)

            Return requests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests = New List(Of IP2ConfigurationRequest)()
            Dim readRequest = Me.CreateDeviceConfigurationReadRequest()
            If Not readRequest Is Nothing Then requests.Add(readRequest)

            Return requests
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests = New List(Of IP2ConfigurationRequest)()
            Dim deleteRequest = Me.CreateDeviceConfigurationDeleteRequest()
            If Not deleteRequest Is Nothing Then requests.Add(deleteRequest)

            Return requests
        End Function

#End Region

#Region "Component format parameters"

        ''' <summary>
        ''' A new dictionary is built on every read, so the four values reflect the current target,
        ''' operation and device choice. Each caller gets its own copy.
        ''' </summary>
        Private ReadOnly Property IComponentFormatParameterProvider_FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return New Dictionary(Of String, ComponentFormatParameter) From {
                    {"deviceInstance", New ComponentFormatParameter(GetFormatParameterDeviceInstance())},
                    {"objectType", New ComponentFormatParameter(GetFormatParameterObjectType())},
                    {"objectInstance", New ComponentFormatParameter(GetFormatParameterObjectInstance())},
                    {"propertyName", New ComponentFormatParameter(GetFormatParameterPropertyName())}
                }
            End Get
        End Property

        ''' <summary>
        ''' Uses the same precedence as GetDeviceInstanceForSignature, with the local device first.
        ''' A local value gives "4194303", an any-device read gives "4194304", and otherwise the
        ''' configured instance is used, e.g. "1200".
        ''' </summary>
        Private Function GetFormatParameterDeviceInstance() As String
            If True = IsUsingLocalDevice Then
                Return (&H3FFFFF).ToString()
            ElseIf True = IsUsingAnyDevices Then
                Return AnyDeviceIdentifier.ToString()
            Else
                Return Target.Value.DeviceInstance.Value.ToString()
            End If
        End Function

        ''' <summary>
        ''' Uses the path name from RemoteObjectTypesParameters, e.g. AnalogInput gives
        ''' "analog-inputs". A type missing from that table falls back to its numeric enum value as
        ''' text.
        ''' </summary>
        Private Function GetFormatParameterObjectType() As String
            If RemoteObjectTypesParameters.ContainsKey(Target.Value.ObjectType.Value) Then
                Return RemoteObjectTypesParameters(Target.Value.ObjectType.Value)
            Else
                Return CInt(Target.Value.ObjectType.Value).ToString()
            End If
        End Function

        Private Function GetFormatParameterObjectInstance() As String
            Return Target.Value.ObjectInstance.Value.ToString()
        End Function

        ''' <summary>
        ''' Looks up the platform's alternate representation for the property id's enum name.
        ''' Returns Nothing when the platform has no map for PropertyIdentifier.
        ''' </summary>
        Private Function GetFormatParameterPropertyName() As String
            Dim map = DevicePlatform.DefaultEnumMemberRepresentationMapper.GetMap(GetType(PropertyIdentifier))
            Return map?.GetAlternateRepresentation(Target.Value.PropertyIdentifier.Value.ToString())
        End Function

#End Region

#Region "Network policy resource relations handler"

        ''' <summary>
        ''' Returns the first policy the manager lists, or Nothing when there is no manager or no
        ''' policy. InternalSetupResource uses it to preselect a policy for new resources.
        ''' </summary>
        Private Function GetFirstNetworkPolicyResource() As IP2BacnetNetworkPolicyResource
            If ResourceManager Is Nothing Then Return Nothing

            Return ResourceManager.GetResources(Of IP2BacnetNetworkPolicyResource)(True).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Creates the next policy resource through the manager. When this value reads any device,
        ''' it presets and saves ReceiveBroadcast as the policy's read method so the policy
        ''' satisfies ValidatePolicy. Policy is not set here; linking the new policy is left to the
        ''' caller. Returns Nothing without a manager.
        ''' </summary>
        Public Function CreateNetworkPolicyResource() As IP2BacnetNetworkPolicyResource
            If ResourceManager Is Nothing Then Return Nothing

            Dim newPolicyRes = DirectCast(ResourceManager.CreateNextResource(GetType(IP2BacnetNetworkPolicyResource), Nothing, String.Empty, True, 0, 0), IP2BacnetNetworkPolicyResource)
            If True = IsReadMethodReceiveBroadcastRequired Then
                ' required read method
                newPolicyRes.ReadMethod.Value = BacnetIPNetworkValueReadMethod.ReceiveBroadcast
                newPolicyRes.ReadMethod.Save()
            End If

            Return newPolicyRes
        End Function

        ''' <summary>
        ''' Returns Nothing when the Policy property is Nothing; otherwise returns the policy found
        ''' at the current Policy index.
        ''' </summary>
        Public Function GetNetworkPolicyResource() As IP2BacnetNetworkPolicyResource
            If Policy Is Nothing Then Return Nothing

            Return GetNetworkPolicyResource(Policy.Value)
        End Function

        ''' <summary>
        ''' Adds an association relation from this value to the policy at the given index. It does
        ''' nothing without a manager or when no policy resource is found there.
        ''' RemoveNetworkPolicyResourceRelation below mirrors it.
        ''' </summary>
        Private Sub AddNetworkPolicyResourceRelation(index As Integer)
            If ResourceManager Is Nothing Then Return

            Dim policyRes = GetNetworkPolicyResource(index)
            If Not policyRes Is Nothing Then
                ResourceManager.AddRelation(Me, policyRes, ResourceRelationshipType.Association)
            End If
        End Sub

        Private Sub RemoveNetworkPolicyResourceRelation(index As Integer)
            If ResourceManager Is Nothing Then Return

            Dim policyRes = GetNetworkPolicyResource(index)
            If Not policyRes Is Nothing Then
                ResourceManager.RemoveRelation(Me, policyRes)
            End If
        End Sub

        ''' <summary>
        ''' Looks up a policy by type and index through the manager and casts the result directly to
        ''' IP2BacnetNetworkPolicyResource.
        ''' </summary>
        Private Function GetNetworkPolicyResource(index As Integer) As IP2BacnetNetworkPolicyResource
            If ResourceManager Is Nothing Then Return Nothing

            Return DirectCast(ResourceManager.GetResourceInfo(GetType(IP2BacnetNetworkPolicyResource), index, True), IP2BacnetNetworkPolicyResource)
        End Function

#End Region

#Region "Policy"

        ''' <summary>
        ''' Builds the Policy choices as (Index, Name) pairs for each policy the manager lists, or
        ''' an empty list without a manager. The -1 default is not among the choices.
        ''' CustomEnumProvider refers to this method by name.
        ''' </summary>
        Protected Function OnQueryNetworkPolicy(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim list = New List(Of PropertyEnumMember)()
            If Not ResourceManager Is Nothing Then
                For Each r As ResourceUsageInfo In ResourceManager.GetResources(GetType(IP2BacnetNetworkPolicyResource), True)
                    Dim res = DirectCast(r, IP2BacnetNetworkPolicyResource)
                    list.Add(New PropertyEnumMember(res.Index, res.Name))
                Next
            End If
            Return list
        End Function

#End Region

#Region "Policy key"

        ''' <summary>
        ''' Stores the linked policy's identity key, or Nothing when no linked policy is found.
        ''' </summary>
        Private Sub RefreshPolicyKey()
            m_PolicyKey = GetNetworkPolicyResource()?.GetResourceIdentityKey()
        End Sub

        ''' <summary>
        ''' Compares the stored key with the current one, ignoring case. Nothing equals Nothing,
        ''' while a key compared against Nothing counts as changed. Example: once the linked policy
        ''' can no longer be found, the stored key is set but the current one is Nothing, so
        ''' HasChanged reports a change.
        ''' </summary>
        Private Function HasPolicyKeyChanged() As Boolean
            Return Not String.Equals(m_PolicyKey, GetNetworkPolicyResource()?.GetResourceIdentityKey(), StringComparison.InvariantCultureIgnoreCase)
        End Function

#End Region

#Region "Operation"

        ''' <summary>
        ''' Offers seven operations in this order, each labelled with its enum member description.
        ''' </summary>
        Protected Overrides Function OnGetSupportedOperation() As List(Of PropertyEnumMember)
            Return New List(Of PropertyEnumMember) From {
                New PropertyEnumMember(BacnetIPNetworkValueOperation.FromRemoteDevice, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.FromRemoteDevice)),
                New PropertyEnumMember(BacnetIPNetworkValueOperation.UseCurrentPriority1AndFlags1, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.UseCurrentPriority1AndFlags1)),
                New PropertyEnumMember(BacnetIPNetworkValueOperation.UseCurrentFlags1, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.UseCurrentFlags1)),
                New PropertyEnumMember(BacnetIPNetworkValueOperation.FromLocalObject, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.FromLocalObject)),
                New PropertyEnumMember(BacnetIPNetworkValueOperation.UseCurrentPriorityN1AndFlags1, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.UseCurrentPriorityN1AndFlags1)),
                New PropertyEnumMember(BacnetIPNetworkValueOperation.RespectOriginPriorityAndFlags, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.RespectOriginPriorityAndFlags)),
                New PropertyEnumMember(BacnetIPNetworkValueOperation.ToRemoteObject, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.ToRemoteObject))
            }
        End Function

        ''' <summary>
        ''' Negative values are rejected only while the fallback is effective and the data type is
        ''' Enumerated or UnsignedInteger, so -1 throws. NaN compares false with 0 and passes. An
        ''' accepted value is returned unchanged. CustomValidator refers to this method by name.
        ''' </summary>
        Protected Function OnValidateDefaultValueRange(prop As ObjectProperty, value As Object) As Object
            If IsDefaultValueEffective Then
                If DataType.Value = AsnPrimitiveType.Enumerated OrElse DataType.Value = AsnPrimitiveType.UnsignedInteger Then
                    If value < 0 Then Throw New InvalidConfigurationException($"Invalid value (must be greater than or equal to 0 for an {EnumTools.GetEnumMemberDescription(GetType(AsnPrimitiveType), DataType.Value)} property identifier)")
                End If
            End If

            Return value
        End Function

#End Region

#Region "Target signature"

#Region "Target object signature"

        ''' <summary>
        ''' Returns the cached object signature, rebuilding it when it is Nothing or empty, as it is
        ''' after deserialization.
        ''' </summary>
        Public Function GetTargetObjectSignature() As String
            If String.IsNullOrEmpty(m_TargetObjectSignature) Then RefreshTargetObjectSignature()
            Return m_TargetObjectSignature
        End Function

        Private Sub RefreshTargetObjectSignature()
            m_TargetObjectSignature = FormatTargetObjectSignature(Me)
        End Sub

        ''' <summary>
        ''' Compares this value's object signature with the given one, ignoring case. ValidatePolicy
        ''' uses it to find other values on the same object.
        ''' </summary>
        Public Function IsTargetingObject(targetObjectSignature As String) As Boolean
            Return AreTargetSignaturesEqual(GetTargetObjectSignature(), targetObjectSignature)
        End Function

#End Region

#Region "Target property signature"

        ''' <summary>
        ''' Property-level counterpart of GetTargetObjectSignature, with the same lazy rebuild.
        ''' </summary>
        Public Function GetTargetPropertySignature() As String
            If String.IsNullOrEmpty(m_TargetPropertySignature) Then RefreshTargetPropertySignature()
            Return m_TargetPropertySignature
        End Function

        Private Sub RefreshTargetPropertySignature()
            m_TargetPropertySignature = FormatTargetPropertySignature(Me)
        End Sub

        Public Function IsTargetingProperty(targetPropertySignature As String) As Boolean
            Return AreTargetSignaturesEqual(GetTargetPropertySignature(), targetPropertySignature)
        End Function

#End Region

#Region "Target signature formatting"

        ''' <summary>
        ''' Builds the object signature from the resource, with the device segment chosen by
        ''' GetDeviceInstanceForSignature.
        ''' </summary>
        Private Shared Function FormatTargetObjectSignature(res As IP2BacnetNetworkValueResource) As String
            Return FormatTargetObjectSignature(GetDeviceInstanceForSignature(res),
                                               res.Target.Value.ObjectType.Value,
                                               res.Target.Value.ObjectInstance.Value)
        End Function

        ''' <summary>
        ''' Path-like object signature with the object type written as its enum name. Example:
        ''' device 1200, AnalogValue, instance 3 gives devices\1200\objects\AnalogValue\3.
        ''' </summary>
        Public Shared Function FormatTargetObjectSignature(deviceInstance As Integer, objectType As ObjectType, objectInstance As Integer) As String
            Return $"devices\{deviceInstance}\objects\{objectType}\{objectInstance}"
        End Function

        ''' <summary>
        ''' Adds the property segment, with All substituted for ToRemoteObject values by
        ''' GetPropertyIdentifierForSignature.
        ''' </summary>
        Private Shared Function FormatTargetPropertySignature(res As IP2BacnetNetworkValueResource) As String
            Return FormatTargetPropertySignature(GetDeviceInstanceForSignature(res),
                                               res.Target.Value.ObjectType.Value,
                                               res.Target.Value.ObjectInstance.Value,
                                               GetPropertyIdentifierForSignature(res))
        End Function

        ''' <summary>
        ''' Object signature plus \properties\ and the property's enum name, e.g.
        ''' devices\1200\objects\AnalogValue\3\properties\PresentValue.
        ''' </summary>
        Public Shared Function FormatTargetPropertySignature(deviceInstance As Integer, objectType As ObjectType, objectInstance As Integer, propertyIdentifier As PropertyIdentifier) As String
            Return FormatTargetObjectSignature(deviceInstance, objectType, objectInstance) & $"\properties\{propertyIdentifier}"
        End Function

        ''' <summary>
        ''' Local device takes precedence over any-device. A local value gets &amp;H3FFFFF, an
        ''' any-device read gets AnyDeviceIdentifier, and everything else gets its configured device
        ''' instance. As a result, any-device reads on one object share a signature whatever device
        ''' instance is configured.
        ''' </summary>
        Private Shared Function GetDeviceInstanceForSignature(res As IP2BacnetNetworkValueResource) As Integer
            If True = res.IsUsingLocalDevice Then
                Return &H3FFFFF
            ElseIf True = res.IsUsingAnyDevices Then
                Return AnyDeviceIdentifier
            Else
                Return res.Target.Value.DeviceInstance.Value
            End If
        End Function

        ''' <summary>
        ''' A ToRemoteObject value covers the whole object and is signed with All. Every other
        ''' operation uses the configured property id.
        ''' </summary>
        Private Shared Function GetPropertyIdentifierForSignature(res As IP2BacnetNetworkValueResource) As PropertyIdentifier
            If res.Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject Then
                Return PropertyIdentifier.All
            Else
                Return res.Target.Value.PropertyIdentifier.Value
            End If
        End Function

        ''' <summary>
        ''' Ordinal comparison that ignores case; two Nothing signatures count as equal.
        ''' </summary>
        Public Shared Function AreTargetSignaturesEqual(signature1 As String, signature2 As String) As Boolean
            Return String.Equals(signature1, signature2, StringComparison.OrdinalIgnoreCase)
        End Function

#End Region

#End Region

#Region "Templates"

        ''' <summary>
        ''' Maps object types to plural kebab-case path names, read here only by
        ''' GetFormatParameterObjectType. A new dictionary is built on each access, and types not
        ''' listed fall back to their numeric value in that method.
        ''' </summary>
        Public Shared ReadOnly Property RemoteObjectTypesParameters As IReadOnlyDictionary(Of ObjectType, String)
            Get
                Return New Dictionary(Of ObjectType, String) From {
                    {ObjectType.AnalogInput, "analog-inputs"},
                    {ObjectType.AnalogOutput, "analog-outputs"},
                    {ObjectType.AnalogValue, "analog-values"},
                    {ObjectType.BinaryInput, "binary-inputs"},
                    {ObjectType.BinaryOutput, "binary-outputs"},
                    {ObjectType.BinaryValue, "binary-values"},
                    {ObjectType.Calendar, "calendars"},
                    {ObjectType.Command, "commands"},
                    {ObjectType.Device, "devices"},
                    {ObjectType.EventEnrollment, "event-enrollments"},
                    {ObjectType.File, "files"},
                    {ObjectType.Group, "groups"},
                    {ObjectType.Loop, "loops"},
                    {ObjectType.MultiStateInput, "multi-state-inputs"},
                    {ObjectType.MultiStateOutput, "multi-state-outputs"},
                    {ObjectType.NotificationClass, "notification-classes"},
                    {ObjectType.Program, "programs"},
                    {ObjectType.Schedule, "schedules"},
                    {ObjectType.Averaging, "averagings"},
                    {ObjectType.MultiStateValue, "multi-state-values"},
                    {ObjectType.TrendLog, "trend-logs"},
                    {ObjectType.LifeSafetyPoint, "life-safety-points"},
                    {ObjectType.LifeSafetyZone, "life-safety-zones"},
                    {ObjectType.Accumulator, "accumulators"},
                    {ObjectType.PulseConverter, "pulse-converters"},
                    {ObjectType.EventLog, "event-logs"},
                    {ObjectType.GlobalGroup, "global-groups"},
                    {ObjectType.TrendLogMultiple, "trend-log-multiples"},
                    {ObjectType.LoadControl, "load-controls"},
                    {ObjectType.StructuredView, "structured-views"},
                    {ObjectType.AccessDoor, "access-doors"},
                    {ObjectType.Timer, "timers"},
                    {ObjectType.AccessCredential, "access-credentials"},
                    {ObjectType.AccessPoint, "access-points"},
                    {ObjectType.AccessRights, "access-rights"},
                    {ObjectType.AccessUser, "access-users"},
                    {ObjectType.AccessZone, "access-zones"},
                    {ObjectType.CredentialDataInput, "credential-data-inputs"},
                    {ObjectType.NetworkSecurity, "network-securities"},
                    {ObjectType.BitstringValue, "bitstring-values"},
                    {ObjectType.CharacterstringValue, "characterstring-values"},
                    {ObjectType.DatePatternValue, "date-pattern-values"},
                    {ObjectType.DateValue, "date-values"},
                    {ObjectType.DatetimePatternValue, "datetime-pattern-values"},
                    {ObjectType.DatetimeValue, "datetime-values"},
                    {ObjectType.IntegerValue, "integer-values"},
                    {ObjectType.LargeAnalogValue, "large-analog-values"},
                    {ObjectType.OctetstringValue, "octetstring-values"},
                    {ObjectType.PositiveIntegerValue, "positive-integer-values"},
                    {ObjectType.TimePatternValue, "time-pattern-values"},
                    {ObjectType.TimeValue, "time-values"},
                    {ObjectType.NotificationForwarder, "notification-forwarders"},
                    {ObjectType.AlertEnrollment, "alert-enrollments"},
                    {ObjectType.Channel, "channels"},
                    {ObjectType.LightingOutput, "lighting-outputs"},
                    {ObjectType.BinaryLightingOutput, "binary-lighting-outputs"},
                    {ObjectType.NetworkPort, "network-ports"},
                    {ObjectType.ElevatorGroup, "elevator-groups"},
                    {ObjectType.Escalator, "escalators"},
                    {ObjectType.Lift, "lifts"}
                }
            End Get
        End Property

        ''' <summary>
        ''' Property identifiers treated as part of a remote object, including All.
        ''' AreSharingSameTarget treats a ToRemoteObject value as covering all of them, and
        ''' ValidateDefaultValue uses membership for its special case.
        ''' GetRemoteObjectAutoSynchronizedProperties turns each one except PresentValue into a
        ''' synchronized remote property. Entries must stay unique, because that method adds them to
        ''' a Dictionary with Add, which throws on a duplicate key.
        ''' </summary>
        Private Shared _RemoteObjectProperties As IReadOnlyCollection(Of PropertyIdentifier) = New List(Of PropertyIdentifier) From {
            PropertyIdentifier.AckedTransitions,
            PropertyIdentifier.AckRequired,
            PropertyIdentifier.Action,
            PropertyIdentifier.ActionText,
            PropertyIdentifier.ActiveText,
            PropertyIdentifier.ActiveVtSessions,
            PropertyIdentifier.AlarmValue,
            PropertyIdentifier.AlarmValues,
            PropertyIdentifier.All,
            PropertyIdentifier.AllWritesSuccessful,
            PropertyIdentifier.ApduSegmentTimeout,
            PropertyIdentifier.ApduTimeout,
            PropertyIdentifier.ApplicationSoftwareVersion,
            PropertyIdentifier.Archive,
            PropertyIdentifier.Bias,
            PropertyIdentifier.ChangeOfStateCount,
            PropertyIdentifier.ChangeOfStateTime,
            PropertyIdentifier.NotificationClass,
            PropertyIdentifier.ControlledVariableReference,
            PropertyIdentifier.ControlledVariableUnits,
            PropertyIdentifier.ControlledVariableValue,
            PropertyIdentifier.CovIncrement,
            PropertyIdentifier.DateList,
            PropertyIdentifier.DaylightSavingsStatus,
            PropertyIdentifier.Deadband,
            PropertyIdentifier.DerivativeConstant,
            PropertyIdentifier.DerivativeConstantUnits,
            PropertyIdentifier.Description,
            PropertyIdentifier.DescriptionOfHalt,
            PropertyIdentifier.DeviceAddressBinding,
            PropertyIdentifier.DeviceType,
            PropertyIdentifier.EffectivePeriod,
            PropertyIdentifier.ElapsedActiveTime,
            PropertyIdentifier.ErrorLimit,
            PropertyIdentifier.EventEnable,
            PropertyIdentifier.EventState,
            PropertyIdentifier.EventType,
            PropertyIdentifier.ExceptionSchedule,
            PropertyIdentifier.FaultValues,
            PropertyIdentifier.FeedbackValue,
            PropertyIdentifier.FileAccessMethod,
            PropertyIdentifier.FileSize,
            PropertyIdentifier.FileType,
            PropertyIdentifier.FirmwareRevision,
            PropertyIdentifier.HighLimit,
            PropertyIdentifier.InactiveText,
            PropertyIdentifier.InProcess,
            PropertyIdentifier.InstanceOf,
            PropertyIdentifier.IntegralConstant,
            PropertyIdentifier.IntegralConstantUnits,
            PropertyIdentifier.LimitEnable,
            PropertyIdentifier.ListOfGroupMembers,
            PropertyIdentifier.ListOfObjectPropertyReferences,
            PropertyIdentifier.ListOfSessionKeys,
            PropertyIdentifier.LocalDate,
            PropertyIdentifier.LocalTime,
            PropertyIdentifier.Location,
            PropertyIdentifier.LowLimit,
            PropertyIdentifier.ManipulatedVariableReference,
            PropertyIdentifier.MaximumOutput,
            PropertyIdentifier.MaxApduLengthAccepted,
            PropertyIdentifier.MaxInfoFrames,
            PropertyIdentifier.MaxMaster,
            PropertyIdentifier.MaxPresValue,
            PropertyIdentifier.MinPresValue,
            PropertyIdentifier.ModelName,
            PropertyIdentifier.ModificationDate,
            PropertyIdentifier.NotifyType,
            PropertyIdentifier.NumberOfApduRetries,
            PropertyIdentifier.NumberOfStates,
            PropertyIdentifier.ObjectIdentifier,
            PropertyIdentifier.ObjectList,
            PropertyIdentifier.ObjectName,
            PropertyIdentifier.ObjectPropertyReference,
            PropertyIdentifier.ObjectType,
            PropertyIdentifier.Optional,
            PropertyIdentifier.OutOfService,
            PropertyIdentifier.OutputUnits,
            PropertyIdentifier.EventParameters,
            PropertyIdentifier.Polarity,
            PropertyIdentifier.PresentValue,
            PropertyIdentifier.Priority,
            PropertyIdentifier.PriorityArray,
            PropertyIdentifier.PriorityForWriting,
            PropertyIdentifier.ProcessIdentifier,
            PropertyIdentifier.ProgramChange,
            PropertyIdentifier.ProgramLocation,
            PropertyIdentifier.ProgramState,
            PropertyIdentifier.ProportionalConstant,
            PropertyIdentifier.ProportionalConstantUnits,
            PropertyIdentifier.ProtocolObjectTypesSupported,
            PropertyIdentifier.ProtocolServicesSupported,
            PropertyIdentifier.ProtocolVersion,
            PropertyIdentifier.ReadOnly,
            PropertyIdentifier.ReasonForHalt,
            PropertyIdentifier.RecipientList,
            PropertyIdentifier.Reliability,
            PropertyIdentifier.RelinquishDefault,
            PropertyIdentifier.Required,
            PropertyIdentifier.Resolution,
            PropertyIdentifier.SegmentationSupported,
            PropertyIdentifier.Setpoint,
            PropertyIdentifier.SetpointReference,
            PropertyIdentifier.StateText,
            PropertyIdentifier.StatusFlags,
            PropertyIdentifier.SystemStatus,
            PropertyIdentifier.TimeDelay,
            PropertyIdentifier.TimeOfActiveTimeReset,
            PropertyIdentifier.TimeOfStateCountReset,
            PropertyIdentifier.TimeSynchronizationRecipients,
            PropertyIdentifier.Units,
            PropertyIdentifier.UpdateInterval,
            PropertyIdentifier.Utcoffset,
            PropertyIdentifier.VendorIdentifier,
            PropertyIdentifier.VendorName,
            PropertyIdentifier.VtClassesSupported,
            PropertyIdentifier.WeeklySchedule,
            PropertyIdentifier.AttemptedSamples,
            PropertyIdentifier.AverageValue,
            PropertyIdentifier.BufferSize,
            PropertyIdentifier.ClientCovIncrement,
            PropertyIdentifier.CovResubscriptionInterval,
            PropertyIdentifier.EventTimeStamps,
            PropertyIdentifier.LogBuffer,
            PropertyIdentifier.LogDeviceObjectProperty,
            PropertyIdentifier.LogEnable,
            PropertyIdentifier.LogInterval,
            PropertyIdentifier.MaximumValue,
            PropertyIdentifier.MinimumValue,
            PropertyIdentifier.NotificationThreshold,
            PropertyIdentifier.ProtocolRevision,
            PropertyIdentifier.RecordsSinceNotification,
            PropertyIdentifier.RecordCount,
            PropertyIdentifier.StartTime,
            PropertyIdentifier.StopTime,
            PropertyIdentifier.StopWhenFull,
            PropertyIdentifier.TotalRecordCount,
            PropertyIdentifier.ValidSamples,
            PropertyIdentifier.WindowInterval,
            PropertyIdentifier.WindowSamples,
            PropertyIdentifier.MaximumValueTimestamp,
            PropertyIdentifier.MinimumValueTimestamp,
            PropertyIdentifier.VarianceValue,
            PropertyIdentifier.ActiveCovSubscriptions,
            PropertyIdentifier.BackupFailureTimeout,
            PropertyIdentifier.ConfigurationFiles,
            PropertyIdentifier.DatabaseRevision,
            PropertyIdentifier.DirectReading,
            PropertyIdentifier.LastRestoreTime,
            PropertyIdentifier.MaintenanceRequired,
            PropertyIdentifier.MemberOf,
            PropertyIdentifier.Mode,
            PropertyIdentifier.OperationExpected,
            PropertyIdentifier.Setting,
            PropertyIdentifier.Silenced,
            PropertyIdentifier.TrackingValue,
            PropertyIdentifier.ZoneMembers,
            PropertyIdentifier.LifeSafetyAlarmValues,
            PropertyIdentifier.MaxSegmentsAccepted,
            PropertyIdentifier.ProfileName,
            PropertyIdentifier.AutoSlaveDiscovery,
            PropertyIdentifier.ManualSlaveAddressBinding,
            PropertyIdentifier.SlaveAddressBinding,
            PropertyIdentifier.SlaveProxyEnable,
            PropertyIdentifier.LastNotifyRecord,
            PropertyIdentifier.ScheduleDefault,
            PropertyIdentifier.AcceptedModes,
            PropertyIdentifier.AdjustValue,
            PropertyIdentifier.Count,
            PropertyIdentifier.CountBeforeChange,
            PropertyIdentifier.CountChangeTime,
            PropertyIdentifier.CovPeriod,
            PropertyIdentifier.InputReference,
            PropertyIdentifier.LimitMonitoringInterval,
            PropertyIdentifier.LoggingObject,
            PropertyIdentifier.LoggingRecord,
            PropertyIdentifier.Prescale,
            PropertyIdentifier.PulseRate,
            PropertyIdentifier.Scale,
            PropertyIdentifier.ScaleFactor,
            PropertyIdentifier.UpdateTime,
            PropertyIdentifier.ValueBeforeChange,
            PropertyIdentifier.ValueSet,
            PropertyIdentifier.ValueChangeTime,
            PropertyIdentifier.EventDetectionEnable,
            PropertyIdentifier.CovMinSendTime,
            PropertyIdentifier.ScheduleTimeToNextState,
            PropertyIdentifier.ScheduleNextState,
            PropertyIdentifier.PidSaturationTime,
            PropertyIdentifier.CustomCovPeriod,
            PropertyIdentifier.PidRampTime,
            PropertyIdentifier.PidSaturationTimeLowLimitEnable,
            PropertyIdentifier.PidSaturationTimeHighLimitEnable,
            PropertyIdentifier.LoopDeadband
        }

        ''' <summary>
        ''' Read-only view of the shared list above; each call returns the same instance.
        ''' </summary>
        Public Shared ReadOnly Property RemoteObjectProperties As IReadOnlyCollection(Of PropertyIdentifier)
            Get
                Return _RemoteObjectProperties
            End Get
        End Property

        Private Shared _PropertyIdentifierEnumTypeMap As Dictionary(Of PropertyIdentifier, Type) = New Dictionary(Of PropertyIdentifier, Type)()

        Public Shared ReadOnly Property PropertyIdentifierEnumTypeMap As Dictionary(Of PropertyIdentifier, Type)
            Get
                Return _PropertyIdentifierEnumTypeMap
            End Get
        End Property

        ''' <summary>
        ''' Registers a kebab-case alternate name for each listed property identifier in the given
        ''' mapper. Most names are the member name in kebab case, but several differ, as noted on
        ''' their lines. Anything that reads these names back depends on the exact strings.
        ''' </summary>
        Public Shared Sub InitializeEnumMemberRepresentationMapper(enumMemberRepresentationMapper As EnumMemberRepresentationMapper)
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AckedTransitions, "acked-transitions")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AckRequired, "ack-required")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Action, "action")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ActionText, "action-text")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ActiveText, "active-text")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ActiveVtSessions, "active-vt-sessions")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AlarmValue, "alarm-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AlarmValues, "alarm-values")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.All, "all")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AllWritesSuccessful, "all-writes-successful")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ApduSegmentTimeout, "apdu-segment-timeout")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ApduTimeout, "apdu-timeout")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ApplicationSoftwareVersion, "application-software-version")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Archive, "archive")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Bias, "bias")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ChangeOfStateCount, "change-of-state-count")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ChangeOfStateTime, "change-of-state-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.NotificationClass, "notification-class")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ControlledVariableReference, "controlled-variable-reference")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ControlledVariableUnits, "controlled-variable-units")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ControlledVariableValue, "controlled-variable-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.CovIncrement, "cov-increment")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DateList, "date-list")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DaylightSavingsStatus, "daylight-savings-status")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Deadband, "deadband")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DerivativeConstant, "derivative-constant")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DerivativeConstantUnits, "derivative-constant-units")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Description, "description")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DescriptionOfHalt, "description-of-halt")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DeviceAddressBinding, "device-address-binding")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DeviceType, "device-type")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.EffectivePeriod, "effective-period")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ElapsedActiveTime, "elapsed-active-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ErrorLimit, "error-limit")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.EventEnable, "event-enable")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.EventState, "event-state")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.EventType, "event-type")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ExceptionSchedule, "exception-schedule")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.FaultValues, "fault-values")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.FeedbackValue, "feedback-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.FileAccessMethod, "file-access-method")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.FileSize, "file-size")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.FileType, "file-type")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.FirmwareRevision, "firmware-revision")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.HighLimit, "high-limit")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.InactiveText, "inactive-text")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.InProcess, "in-process")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.InstanceOf, "instance-of")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.IntegralConstant, "integral-constant")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.IntegralConstantUnits, "integral-constant-units")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LimitEnable, "limit-enable")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ListOfGroupMembers, "list-of-group-members")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ListOfObjectPropertyReferences, "list-of-object-property-references")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ListOfSessionKeys, "list-of-session-keys")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LocalDate, "local-date")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LocalTime, "local-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Location, "location")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LowLimit, "low-limit")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ManipulatedVariableReference, "manipulated-variable-reference")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaximumOutput, "maximum-output")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaxApduLengthAccepted, "max-apdu-length-accepted")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaxInfoFrames, "max-info-frames")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaxMaster, "max-master")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaxPresValue, "max-pres-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MinPresValue, "min-pres-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ModelName, "model-name")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ModificationDate, "modification-date")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.NotifyType, "notify-type")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.NumberOfApduRetries, "number-of-apdu-retries")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.NumberOfStates, "number-of-states")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ObjectIdentifier, "object-identifier")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ObjectList, "object-list")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ObjectName, "object-name")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ObjectPropertyReference, "object-property-reference")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ObjectType, "object-type")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Optional, "optional")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.OutOfService, "out-of-service")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.OutputUnits, "output-units")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.EventParameters, "event-parameters")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Polarity, "polarity")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.PresentValue, "present-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Priority, "priority")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.PriorityArray, "priority-array")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.PriorityForWriting, "priority-for-writing")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProcessIdentifier, "process-identifier")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProgramChange, "program-change")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProgramLocation, "program-location")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProgramState, "program-state")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProportionalConstant, "proportional-constant")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProportionalConstantUnits, "proportional-constant-units")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProtocolObjectTypesSupported, "protocol-object-types-supported")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProtocolServicesSupported, "protocol-services-supported")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProtocolVersion, "protocol-version")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ReadOnly, "read-only")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ReasonForHalt, "reason-for-halt")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.RecipientList, "recipient-list")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Reliability, "reliability")
            ' RelinquishDefault is registered as "default-value", not under a form of its own
            ' member name.
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.RelinquishDefault, "default-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Required, "required")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Resolution, "resolution")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.SegmentationSupported, "segmentation-supported")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Setpoint, "setpoint")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.SetpointReference, "setpoint-reference")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.StateText, "state-text")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.StatusFlags, "status-flags")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.SystemStatus, "system-status")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.TimeDelay, "time-delay")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.TimeOfActiveTimeReset, "time-of-active-time-reset")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.TimeOfStateCountReset, "time-of-state-count-reset")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.TimeSynchronizationRecipients, "time-synchronization-recipients")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Units, "units")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.UpdateInterval, "update-interval")
            ' Utcoffset is split into "utc-offset", unlike the single word in the member name.
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Utcoffset, "utc-offset")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.VendorIdentifier, "vendor-identifier")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.VendorName, "vendor-name")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.VtClassesSupported, "vt-classes-supported")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.WeeklySchedule, "weekly-schedule")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AttemptedSamples, "attempted-samples")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AverageValue, "average-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.BufferSize, "buffer-size")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ClientCovIncrement, "client-cov-increment")
            ' CovResubscriptionInterval maps to "cov-subscription-time", a name that does not
            ' follow the member name.
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.CovResubscriptionInterval, "cov-subscription-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.EventTimeStamps, "event-time-stamps")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LogBuffer, "log-buffer")
            ' These three Log members map to "source-reference", "enable" and "logging-interval",
            ' names that do not follow the enum member names.
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LogDeviceObjectProperty, "source-reference")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LogEnable, "enable")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LogInterval, "logging-interval")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaximumValue, "maximum-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MinimumValue, "minimum-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.NotificationThreshold, "notification-threshold")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProtocolRevision, "protocol-revision")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.RecordsSinceNotification, "records-since-notification")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.RecordCount, "record-count")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.StartTime, "start-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.StopTime, "stop-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.StopWhenFull, "stop-when-full")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.TotalRecordCount, "total-record-count")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ValidSamples, "valid-samples")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.WindowInterval, "window-interval")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.WindowSamples, "window-samples")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaximumValueTimestamp, "maximum-value-timestamp")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MinimumValueTimestamp, "minimum-value-timestamp")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.VarianceValue, "variance-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ActiveCovSubscriptions, "active-cov-subscriptions")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.BackupFailureTimeout, "backup-failure-timeout")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ConfigurationFiles, "configuration-files")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DatabaseRevision, "database-revision")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.DirectReading, "direct-reading")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LastRestoreTime, "last-restore-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaintenanceRequired, "maintenance-required")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MemberOf, "member-of")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Mode, "mode")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.OperationExpected, "operation-expected")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Setting, "setting")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Silenced, "silenced")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.TrackingValue, "tracking-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ZoneMembers, "zone-members")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LifeSafetyAlarmValues, "life-safety-alarm-values")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.MaxSegmentsAccepted, "max-segments-accepted")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ProfileName, "profile-name")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AutoSlaveDiscovery, "auto-slave-discovery")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ManualSlaveAddressBinding, "manual-slave-address-binding")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.SlaveAddressBinding, "slave-address-binding")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.SlaveProxyEnable, "slave-proxy-enable")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LastNotifyRecord, "last-notify-record")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ScheduleDefault, "schedule-default")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AcceptedModes, "accepted-modes")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.AdjustValue, "adjust-value")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Count, "count")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.CountBeforeChange, "count-before-change")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.CountChangeTime, "count-change-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.CovPeriod, "cov-period")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.InputReference, "input-reference")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LimitMonitoringInterval, "limit-monitoring-interval")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LoggingObject, "logging-object")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LoggingRecord, "logging-record")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Prescale, "prescale")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.PulseRate, "pulse-rate")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.Scale, "scale")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ScaleFactor, "scale-factor")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.UpdateTime, "update-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ValueBeforeChange, "value-before-change")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ValueSet, "value-set")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ValueChangeTime, "value-change-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.EventDetectionEnable, "event-detection-enable")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.CovMinSendTime, "cov-min-send-time")
            ' From here on, several schedule and PID members use different names.
            ' ScheduleTimeToNextState becomes "time-to-next-state", ScheduleNextState becomes
            ' "next-state", PidSaturationTime becomes "saturation-time", CustomCovPeriod becomes
            ' "cov-max-send-time" and PidRampTime becomes "ramp-time". The two saturation enables
            ' drop the Pid and Time parts.
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ScheduleTimeToNextState, "time-to-next-state")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.ScheduleNextState, "next-state")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.PidSaturationTime, "saturation-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.CustomCovPeriod, "cov-max-send-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.PidRampTime, "ramp-time")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.PidSaturationTimeLowLimitEnable, "saturation-low-limit-enable")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.PidSaturationTimeHighLimitEnable, "saturation-high-limit-enable")
            enumMemberRepresentationMapper.AddToMap(PropertyIdentifier.LoopDeadband, "loop-deadband")
        End Sub

        ''' <summary>
        ''' Returns both import contexts; ObjectImportHandlerProvider names this method by string.
        ''' </summary>
        Private Shared Function ProvideImportContexts() As String()
            Return New String() {RemoteObjectImportContext, DeviceRemoteObjectImportContext}
        End Function

        ''' <summary>
        ''' Both contexts use IP2NetworkValueRemoteObjectImportHandler and differ only in
        ''' ConfigurationOwnership: NetworkValue for RemoteObject and Device for DeviceRemoteObject.
        ''' Any other context string throws an ArgumentException that names it.
        ''' </summary>
        Private Shared Function ProvideImportHandler(project As Project, context As String) As ImportHandler
            Select Case context
                Case RemoteObjectImportContext
                    Return New IP2NetworkValueRemoteObjectImportHandler(project) With {.ConfigurationOwnership = IP2RemoteObjectImportConfigurationOwnership.NetworkValue}
                Case DeviceRemoteObjectImportContext
                    Return New IP2NetworkValueRemoteObjectImportHandler(project) With {.ConfigurationOwnership = IP2RemoteObjectImportConfigurationOwnership.Device}
                Case Else
                    Throw New ArgumentException($"Unknown import context of '{context}'")
            End Select
        End Function

#End Region

#Region "Local IP2 runtime object provider"

        ''' <summary>
        ''' Returns an empty collection when the device requirement manager reports the named
        ''' package below the given version. Otherwise it returns a single runtime object built from
        ''' the WriteBacnetRemoteObject request, regardless of Operation. The DirectCast requires
        ''' the device platform to be an IP2Platform and throws InvalidCastException otherwise.
        ''' </summary>
        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            If DirectCast(DevicePlatform, IP2Platform).DeviceRequirementManager.IsPackageVersionLowerThan("com.braretix.dcaf", New Version(2, 1, 23111, 0)) Then Return New IP2RuntimeObjectCollection()

            ' only so we can use them in local network value binding
            ' runtime objects are provided in controller's runtime objects
            ' if change, must be handled (see IP2DeviceControllerRuntimeObjectsProvider)
            Return New IP2RuntimeObjectCollection({
                Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.NetworkValue, "WriteBacnetRemoteObject")
            })
        End Function

#End Region

#Region "Binding factory"

        ''' <summary>
        ''' ToRemoteObject values bind to the WriteBacnetRemoteObject request URI, the same request
        ''' the runtime object above is built from. Every other operation binds to
        ''' GetBacnetRemoteProperty.
        ''' </summary>
        Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Dim key = Operation.Value
            If key = BacnetIPNetworkValueOperation.ToRemoteObject Then
                Return Me.GetComponentRequestAbsoluteUri("WriteBacnetRemoteObject")
            Else
                Return Me.GetComponentRequestAbsoluteUri("GetBacnetRemoteProperty")
            End If
        End Function

        ''' <summary>
        ''' Uses ControlElementBinding for ToRemoteObject and PropertyBinding for all other
        ''' operations, matching the synchronization types that GetBindingSynchronization returns
        ''' for them.
        ''' </summary>
        Private Function GetBindingType() As Type Implements IIP2BindingFactoryInfoProvider.GetBindingType
            If Operation.Value <> BacnetIPNetworkValueOperation.ToRemoteObject Then Return GetType(PropertyBinding)
            Return GetType(ControlElementBinding)
        End Function

        ''' <summary>
        ''' For the two reading operations, FromRemoteDevice and FromLocalObject, ElementA gets
        ''' FromAToB and ElementB gets FromBToA. Every other operation gets the reverse pairing.
        ''' </summary>
        Private Function GetInitDirection(endpoint As BindingEndpoint) As BindingSynchronizationDirection Implements IIP2BindingFactoryInfoProvider.GetInitDirection
            Dim key = Operation.Value
            If key = BacnetIPNetworkValueOperation.FromRemoteDevice OrElse key = BacnetIPNetworkValueOperation.FromLocalObject Then
                Return If(endpoint = BindingEndpoint.ElementA, BindingSynchronizationDirection.FromAToB, BindingSynchronizationDirection.FromBToA)
            End If
            Return If(endpoint = BindingEndpoint.ElementA, BindingSynchronizationDirection.FromBToA, BindingSynchronizationDirection.FromAToB)
        End Function

        ''' <summary>
        ''' Gives each endpoint and direction either an on-change synchronization or Nothing.
        ''' Reading operations drop ElementA with FromBToA and ElementB with FromAToB, keeping only
        ''' the pairs GetInitDirection returns for them. The two priority write operations drop the
        ''' opposite pairs, again keeping only their init pairs. UseCurrentFlags1 and
        ''' RespectOriginPriorityAndFlags synchronize both ways, ToRemoteObject uses a value-syncing
        ''' control element synchronization, and anything else gets Nothing.
        ''' </summary>
        Private Function GetBindingSynchronization(endpoint As BindingEndpoint, direction As BindingSynchronizationDirection) As BindingSynchronization Implements IIP2BindingFactoryInfoProvider.GetBindingSynchronization
            Dim key = Operation.Value
            If key = BacnetIPNetworkValueOperation.FromRemoteDevice OrElse key = BacnetIPNetworkValueOperation.FromLocalObject Then
                If endpoint = BindingEndpoint.ElementA AndAlso direction = BindingSynchronizationDirection.FromBToA Then Return Nothing
                If endpoint = BindingEndpoint.ElementB AndAlso direction = BindingSynchronizationDirection.FromAToB Then Return Nothing

                Dim trigger = New BindingSynchronizationOnChangeTrigger()
                Dim sync = New PropertySynchronization()
                sync.Triggers.Value.Add(trigger)
                Return sync
            End If
            If key = BacnetIPNetworkValueOperation.UseCurrentPriority1AndFlags1 OrElse key = BacnetIPNetworkValueOperation.UseCurrentPriorityN1AndFlags1 Then
                If endpoint = BindingEndpoint.ElementA AndAlso direction = BindingSynchronizationDirection.FromAToB Then Return Nothing
                If endpoint = BindingEndpoint.ElementB AndAlso direction = BindingSynchronizationDirection.FromBToA Then Return Nothing

                Dim trigger = New BindingSynchronizationOnChangeTrigger()
                Dim sync = New PropertySynchronization()
                sync.Triggers.Value.Add(trigger)
                Return sync
            ElseIf key = BacnetIPNetworkValueOperation.UseCurrentFlags1 OrElse key = BacnetIPNetworkValueOperation.RespectOriginPriorityAndFlags Then
                Dim trigger = New BindingSynchronizationOnChangeTrigger()
                Dim sync = New PropertySynchronization()
                sync.Triggers.Value.Add(trigger)
                Return sync
            ElseIf key = BacnetIPNetworkValueOperation.ToRemoteObject Then
                Dim trigger = New BindingSynchronizationOnChangeTrigger()
                Dim sync = New ControlElementSynchronization()
                sync.Options.Value.SyncValue.Value = True
                sync.Triggers.Value.Add(trigger)
                Return sync
            Else
                Return Nothing
            End If
        End Function

#End Region

#Region "Remote properties"

        ''' <summary>
        ''' For ToRemoteObject, the auto-synchronized object properties come first and the main
        ''' property last. Every other operation yields only the main property.
        ''' </summary>
        Public Function GetRemoteProperties() As List(Of IP2NetworkValueRemoteProperty)
            Dim remoteProperties = New List(Of IP2NetworkValueRemoteProperty)()
            If Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject Then remoteProperties.AddRange(GetRemoteObjectAutoSynchronizedProperties())
            remoteProperties.Add(GetMainRemoteProperty())
            Return remoteProperties
        End Function

        ''' <summary>
        ''' Describes the configured property. Data type is effective only for a remote device whose
        ''' property type is Unknown or Any, the same case in which AssignDataTypeAttributes leaves
        ''' DataType editable. The fallback is effective only for a remote device, and the property
        ''' is synchronized only for ToRemoteObject.
        ''' </summary>
        Private Function GetMainRemoteProperty() As IP2NetworkValueRemoteProperty
            Dim prop = New IP2NetworkValueRemoteProperty()
            prop.SetOwner(Me)
            prop.DataType.Value = DataType.Value
            prop.Operation.Value = GetMainRemotePropertyOperation()
            prop.FallbackValue.Value = DefaultValue.Value
            prop.IsSynchronizedEffective = (Operation.Value = BacnetIPNetworkValueOperation.ToRemoteObject)
            prop.IsDataTypeEffective = IsUsingRemoteDevice AndAlso {AsnPrimitiveType.Unknown, AsnPrimitiveType.Any}.Contains(GetDataTypeForProperty(Target.Value.PropertyIdentifier.Value))
            prop.IsFallbackValueEffective = IsUsingRemoteDevice
            prop.Identifier.FastSetValue(Target.Value.PropertyIdentifier.Value)
            Return prop
        End Function

        ''' <summary>
        ''' Builds one operation per identifier in RemoteObjectProperties, skipping PresentValue
        ''' because the main property covers it, so GetRemoteObjectPropertyOperation returns Read
        ''' for each entry here. Identifiers without a standard property definition are dropped
        ''' later, in TryGetRemoteObjectAutoSynchronizedProperty.
        ''' </summary>
        Private Function GetRemoteObjectAutoSynchronizedProperties() As List(Of IP2NetworkValueRemoteProperty)
            Dim propertiesOperations = New Dictionary(Of PropertyIdentifier, IP2NetworkValueRemotePropertyOperation)()

            For Each pId In RemoteObjectProperties
                If pId = PropertyIdentifier.PresentValue Then Continue For

                propertiesOperations.Add(pId, GetRemoteObjectPropertyOperation(pId))
            Next

            Dim properties = New List(Of IP2NetworkValueRemoteProperty)()
            For Each kvp In propertiesOperations
                Dim pId = kvp.Key
                Dim op = kvp.Value

                Dim prop = TryGetRemoteObjectAutoSynchronizedProperty(pId, op)
                If Not prop Is Nothing Then properties.Add(prop)
            Next

            Return properties
        End Function

        ''' <summary>
        ''' Returns Nothing for identifiers that are not known as standard properties. Any other
        ''' identifier becomes a synchronized property with a NaN fallback and a non-effective data
        ''' type.
        ''' </summary>
        Private Function TryGetRemoteObjectAutoSynchronizedProperty(identifier As PropertyIdentifier, operation As IP2NetworkValueRemotePropertyOperation) As IP2NetworkValueRemoteProperty
            If GetStandardBacnetObjectProperty(identifier) Is Nothing Then Return Nothing

            Dim prop = New IP2NetworkValueRemoteProperty()
            prop.SetOwner(Me)
            prop.Identifier.Value = identifier
            prop.Operation.Value = operation
            prop.Synchronized.Value = True
            prop.FallbackValue.Value = Single.NaN
            prop.IsDataTypeEffective = False
            Return prop
        End Function

        ''' <summary>
        ''' Reading operations map to Read and the two priority operations map to Write. The rest,
        ''' UseCurrentFlags1, RespectOriginPriorityAndFlags and ToRemoteObject, map to ReadWrite.
        ''' </summary>
        Private Function GetMainRemotePropertyOperation() As IP2NetworkValueRemotePropertyOperation
            Select Case Operation.Value
                Case BacnetIPNetworkValueOperation.FromRemoteDevice, BacnetIPNetworkValueOperation.FromLocalObject
                    Return IP2NetworkValueRemotePropertyOperation.Read
                Case BacnetIPNetworkValueOperation.UseCurrentPriority1AndFlags1, BacnetIPNetworkValueOperation.UseCurrentPriorityN1AndFlags1
                    Return IP2NetworkValueRemotePropertyOperation.Write
                Case Else
                    Return IP2NetworkValueRemotePropertyOperation.ReadWrite
            End Select
        End Function

        ''' <summary>
        ''' PresentValue is the one remote-object property that is both read and written; all others
        ''' are read only.
        ''' </summary>
        Private Function GetRemoteObjectPropertyOperation(identifier As PropertyIdentifier) As IP2NetworkValueRemotePropertyOperation
            If identifier = PropertyIdentifier.PresentValue Then Return IP2NetworkValueRemotePropertyOperation.ReadWrite
            Return IP2NetworkValueRemotePropertyOperation.Read
        End Function

        ''' <summary>
        ''' Operation a network value needs when a ToRemoteObject value shares its object. It lines
        ''' up with GetRemoteObjectPropertyOperation, since GetMainRemotePropertyOperation maps
        ''' UseCurrentFlags1 to ReadWrite and FromRemoteDevice to Read.
        ''' </summary>
        Private Function GetRemoteObjectPropertyApplicableNetworkValueOperation(identifier As PropertyIdentifier) As BacnetIPNetworkValueOperation
            If identifier = PropertyIdentifier.PresentValue Then Return BacnetIPNetworkValueOperation.UseCurrentFlags1
            Return BacnetIPNetworkValueOperation.FromRemoteDevice
        End Function

#End Region
    End Class
End Namespace
