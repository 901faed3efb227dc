' Three serializable resource classes (multi-state value, PID analog value and PID loop) extend
' their BACnet IP base resources for the IP2 platform, and a generic handler class at the end
' supplies their configuration analyzers. Each class passes inherited properties through
' unchanged, re-declaring some only to attach identity-key, value-representation or browsability
' attributes. Identity keys, format parameters and configuration ids come from helper methods
' called on Me. Each class holds an IP2ResourceGenericConfigurationDataHandler closed over its own
' analyzer type, built in both constructors because the field is not serialized. The request
' provider methods wrap at most one device configuration request in a list, and trend log records
' are read from a linked trend log resource, with an empty list as the fallback.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.Synchronization
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Identity
Imports System.Runtime.Serialization
Imports Braretix.Network.Data
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2

Namespace Configuration.IP2

#Region " MultiState Resources "
    ''' <summary>
    ''' The attributes tie this resource to IP2Platform and to the IP2BacnetMultiStateValue block,
    ''' declare the device package it requires, and name the JSON writer and reader types used for
    ''' its gfx JSON form.
    ''' </summary>
    <Serializable(), PlatformInheritedSurrogate()>
    <PlatformResource(GetType(IP2Platform))> _
    <ResourceBlockInfo(GetType(IP2BacnetMultiStateValue)), IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <ObjectJsonWriter(GetType(IP2MultiStateValueResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2MultiStateValueResourceGfxJsonReader))>
    Public Class IP2BacnetMultiStateValueResource
        Inherits BacnetIPMultiStateValueResource
        Implements IIP2Resource, ICustomTrendLogIdProvider, IObjectPropertyContainerIdentityKeyDriven, IIP2RuntimeObjectsProvider, IIP2BindingUriProvider, IIP2FavoriteUriProvider

        ' DDP
        Public Sub New(index As Integer)
            ' The base constructor runs first, so the base state already exists when the handler
            ' below is given Me to work on.
            MyBase.New(index)

            ' Binding IP2MultiStateValueGfxConfigurationAnalyzer here fixes which analyzer type
            ' this resource's configuration handler creates.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2MultiStateValueGfxConfigurationAnalyzer)(Me)
        End Sub

        ''' <summary>
        ''' The serialization path bypasses the index constructor, so every field this class sets
        ''' has to be set here as well.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' The handler field is NonSerialized and comes back as Nothing after deserialization,
            ' so it is rebuilt here; without this, ConfigurationDataHandler would return Nothing
            ' for any loaded resource.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2MultiStateValueGfxConfigurationAnalyzer)(Me)
        End Sub

        ''' <summary>
        ''' The override only adds IdentityKeyRelatedProperty(True) to the name; the value is the
        ''' base property unchanged.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        ''' <summary>
        ''' Re-declared only to mark the COV period as a unit-free unsigned value; the getter
        ''' returns the base property as is.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.UnitFreeUnsigned)>
        Overrides ReadOnly Property CovPeriod As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        ''' <summary>
        ''' Same as CovPeriod: only the value representation attribute changes, not the value.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.UnitFreeUnsigned)>
        Overrides ReadOnly Property CovMinSendTime As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' The family is the BacnetIPObjectResource type name, not this class's name, so all three
        ''' resource classes in this file report the same identity family.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

        ''' <summary>
        ''' Private, so the format parameters can be reached only through the
        ''' IComponentFormatParameterProvider interface, not on the class itself.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return Me.GetComponentFormatParameters
            End Get
        End Property

        ''' <summary>
        ''' Interface-only id for IGfxConfigurableObject, obtained from GetResourceConfigurationId
        ''' rather than stored on the instance.
        ''' </summary>
        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId
            End Get
        End Property

        ''' <summary>
        ''' Browsable(False) hides Tags from property grids that use System.ComponentModel; the tag
        ''' collection itself is still the base one.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        ''' <summary>
        ''' Returns the handler set in whichever constructor ran; no handler is created lazily here.
        ''' </summary>
        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' Marked NonSerialized because the handler holds a back-reference to this resource and is
        ''' cheap to rebuild in the serialization constructor.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

        ''' <summary>
        ''' The identity members below all delegate to shared helpers, so the key rules live in one
        ''' place for every resource class in this file.
        ''' </summary>
        Private Function IIdentityKeyProvider_GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return Me.GetResourceIdentityKey
        End Function

        Private Sub IIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            Me.ValidateResourceIdentityKey
        End Sub

        Private Function IIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return Me.GetResourceIdentityKeySiblings
        End Function

        ''' <summary>
        ''' Lists the properties that make up the identity key, which includes ObjectName through
        ''' its IdentityKeyRelatedProperty(True) attribute.
        ''' </summary>
        Private Function _
            IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() _
            As List(Of ObjectProperty) _
            Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return Me.GetResourceIdentityKeyRelatedProperties
        End Function

        ''' <summary>
        ''' A fixed offset returned to ICustomTrendLogIdProvider callers; the PID loop resource
        ''' returns 600000, so the two classes never report the same offset.
        ''' </summary>
        Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Return 500000
        End Function

        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            ' CType on a reference type succeeds for Nothing and for a BacnetIPObjectResource, but
            ' throws InvalidCastException if the linked trend log resource is of any other type.
            Dim _trendLog = CType(Me.GetTrendLogResource, BacnetIPObjectResource)
            Dim _records As List(Of ITrendLogRecord) = Nothing

            ' When no trend log resource is linked, nothing is queried and the fallback below
            ' applies.
            If _trendLog IsNot Nothing Then
                _records = _trendLog.GetTrendLogRecords()
            End If

            ' The caller always gets a list: an empty one when there is no trend log resource or
            ' when it returns Nothing.
            Return If(_records, New List(Of ITrendLogRecord)())
        End Function

        ''' <summary>
        ''' Returns an empty list when CreateDeviceConfigurationWriteRequest yields Nothing, and a
        ''' one-element list otherwise; never Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideWriteRequests

            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationWriteRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' Same 0-or-1 pattern as the write requests, using the read request builder.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideReadRequests

            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationReadRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' Same 0-or-1 pattern, using the delete request builder; an empty list means there is
        ''' nothing to delete for this resource.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideDeleteRequests

            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationDeleteRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' Exactly one runtime object is produced, typed MultiStateValue and built from the
        ''' "WriteBacnet" request.
        ''' </summary>
        Private Function IIP2RuntimeObjectsProvider_ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Return New IP2RuntimeObjectCollection({Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.MultiStateValue, "WriteBacnet")})
        End Function

        ''' <summary>
        ''' The binding URI and the favorite URI below both come from the same "WriteBacnet"
        ''' request, so a change to that request name affects both, and the runtime object above as
        ''' well.
        ''' </summary>
        Private Function IIP2BindingUriProvider_GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
        End Function

        Private Function IIP2FavoriteUriProvider_GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
            Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
        End Function
    End Class
#End Region

#Region " Analog Value Resources "
    ''' <summary>
    ''' Unlike the other two classes, this one does not implement ICustomTrendLogIdProvider or the
    ''' runtime object, binding and favorite URI providers, so it supplies no trend log offset,
    ''' runtime objects or URIs.
    ''' </summary>
    <Serializable(), PlatformInheritedSurrogate()>
    <PlatformResource(GetType(IP2Platform))> _
    <ResourceBlockInfo(GetType(IP2BacnetAnalogValue))> _
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <ObjectJsonWriter(GetType(IP2PidAnalogValueResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2PidAnalogValueResourceGfxJsonReader))>
    Public Class IP2BacnetPidAnalogValueResource
        Inherits BacnetIPPidAnalogValueResource
        Implements IIP2Resource, IObjectPropertyContainerIdentityKeyDriven

        ' Serialization ctor
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' The serialization constructor runs in place of the index constructor when a stored
            ' resource is loaded.
            MyBase.New(info, context)

            ' Rebuilds the NonSerialized handler after deserialization, here with
            ' IP2PidAnalogValueGfxConfigurationAnalyzer as the analyzer type.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2PidAnalogValueGfxConfigurationAnalyzer)(Me)
        End Sub

        ' DDP
        Public Sub New(index As Integer)
            MyBase.New(index)

            ' Both constructors must name the same analyzer type, or new and loaded resources
            ' would be analyzed differently.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2PidAnalogValueGfxConfigurationAnalyzer)(Me)
        End Sub

        ''' <summary>
        ''' As in the multi-state class, this override exists only to mark the name as part of the
        ''' identity key.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        ''' <summary>
        ''' COV period and minimum send time are both marked unit-free unsigned; the values are the
        ''' base ones.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.UnitFreeUnsigned)>
        Overrides ReadOnly Property CovPeriod As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.UnitFreeUnsigned)>
        Overrides ReadOnly Property CovMinSendTime As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' Shares the BacnetIPObjectResource family name with the other resource classes in this
        ''' file.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

        ''' <summary>
        ''' Private interface-only access to the format parameters, as in the multi-state class.
        ''' </summary>
        Private ReadOnly Property FormatParameters _
            As Dictionary(Of String, ComponentFormatParameter) _
            Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return Me.GetComponentFormatParameters
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        ''' <summary>
        ''' Returns the handler built in the constructors; it holds Me as its resource.
        ''' </summary>
        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' NonSerialized, so it is rebuilt in the serialization constructor above.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

        ''' <summary>
        ''' Key, validation, siblings and key properties all delegate to the same shared helpers as
        ''' the other classes.
        ''' </summary>
        Private Function IIdentityKeyProvider_GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return Me.GetResourceIdentityKey
        End Function

        Private Sub IIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            Me.ValidateResourceIdentityKey
        End Sub

        Private Function IIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return Me.GetResourceIdentityKeySiblings
        End Function

        Private Function _
            IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() _
            As List(Of ObjectProperty) _
            Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return Me.GetResourceIdentityKeyRelatedProperties
        End Function

        ''' <summary>
        ''' Wraps the optional write request in a list of zero or one element.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideWriteRequests

            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationWriteRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' Zero or one read request, depending on whether the builder returns one.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideReadRequests

            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationReadRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' Zero or one delete request; an empty list is a valid result.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideDeleteRequests

            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationDeleteRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' Same lookup as in the multi-state class: InvalidCastException for a non-BACnet trend log
        ''' resource, an empty list when there is none.
        ''' </summary>
        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            Dim _trendLog = CType(Me.GetTrendLogResource, BacnetIPObjectResource)
            Dim _records As List(Of ITrendLogRecord) = Nothing

            If _trendLog IsNot Nothing Then
                _records = _trendLog.GetTrendLogRecords()
            End If

            Return If(_records, New List(Of ITrendLogRecord)())
        End Function
    End Class
#End Region

#Region " PID Resources "
    ''' <summary>
    ''' Binds this class to the IP2BacnetPidLoop block, the IP2 platform, the same device package
    ''' and the PID gfx JSON writer and reader.
    ''' </summary>
    <Serializable(), PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <ResourceBlockInfo(GetType(IP2BacnetPidLoop))> _
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2PidResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2PidResourceGfxJsonReader))>
    Public Class IP2BacnetPidResource
        Inherits BacnetIPPidResource
        Implements IIP2Resource, ICustomTrendLogIdProvider, IObjectPropertyContainerIdentityKeyDriven, _
            IIP2RuntimeObjectsProvider, IIP2BindingUriProvider, IIP2FavoriteUriProvider

        ' DDP
        Public Sub New(index As Integer)
            MyBase.New(index)

            ' The PID loop uses IP2PidGfxConfigurationAnalyzer, which differs from the analog
            ' value analyzer even though both base resources are PID-related.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2PidGfxConfigurationAnalyzer)(Me)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' Rebuilds the NonSerialized handler on load, with the same analyzer type as the index
            ' constructor.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2PidGfxConfigurationAnalyzer)(Me)
        End Sub

        ''' <summary>
        ''' Marks ObjectName as part of the identity key; the value is the base property.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.UnitFreeUnsigned)>
        Overrides ReadOnly Property CovPeriod As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.UnitFreeUnsigned)>
        Overrides ReadOnly Property CovMinSendTime As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' Ramp time and saturation time are also re-declared only to mark them as unit-free
        ''' unsigned values.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.UnitFreeUnsigned)>
        Overrides ReadOnly Property RampTime As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.RampTime
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.UnitFreeUnsigned)>
        Overrides ReadOnly Property SaturationTime As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.SaturationTime
            End Get
        End Property

        ''' <summary>
        ''' Same identity family name as the other resource classes here.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return Me.GetComponentFormatParameters
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        ''' <summary>
        ''' The handler set in the constructors; it is Nothing only if a constructor were bypassed.
        ''' </summary>
        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

        ''' <summary>
        ''' The identity-key members delegate to the same helpers as the other classes.
        ''' </summary>
        Private Function IIdentityKeyProvider_GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return Me.GetResourceIdentityKey
        End Function

        Private Sub IIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            Me.ValidateResourceIdentityKey
        End Sub

        Private Function IIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return Me.GetResourceIdentityKeySiblings
        End Function

        Private Function _
            IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() _
            As List(Of ObjectProperty) _
            Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return Me.GetResourceIdentityKeyRelatedProperties
        End Function

        ''' <summary>
        ''' A fixed offset that differs from the multi-state value's 500000; the analog value class
        ''' supplies none.
        ''' </summary>
        Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Return 600000
        End Function

        ''' <summary>
        ''' Returns the linked trend log's records, or an empty list when no trend log resource is
        ''' linked or it returns Nothing.
        ''' </summary>
        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            Dim _trendLog = CType(Me.GetTrendLogResource, BacnetIPObjectResource)
            Dim _records As List(Of ITrendLogRecord) = Nothing

            If _trendLog IsNot Nothing Then
                _records = _trendLog.GetTrendLogRecords()
            End If

            Return If(_records, New List(Of ITrendLogRecord)())
        End Function

        ''' <summary>
        ''' Zero or one write request, never Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideWriteRequests

            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationWriteRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' Zero or one read request.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideReadRequests

            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationReadRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' Zero or one delete request.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) _
            Implements IIP2Resource.ProvideDeleteRequests
            Dim lRequests = New List(Of IP2ConfigurationRequest)

            Dim lRequest = Me.CreateDeviceConfigurationDeleteRequest()

            If lRequest IsNot Nothing Then
                lRequests.Add(lRequest)
            End If

            Return lRequests
        End Function

        ''' <summary>
        ''' One runtime object, typed Pid, built from the "WriteBacnet" request.
        ''' </summary>
        Private Function IIP2RuntimeObjectsProvider_ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Return New IP2RuntimeObjectCollection({Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.Pid, "WriteBacnet")})
        End Function

        ''' <summary>
        ''' Binding and favorite URIs resolve to the same "WriteBacnet" request URI.
        ''' </summary>
        Private Function IIP2BindingUriProvider_GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
        End Function

        Private Function IIP2FavoriteUriProvider_GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
            Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
        End Function
    End Class
#End Region

    ''' <summary>
    ''' T must have a parameterless constructor and derive from IP2ResourceGfxConfigurationAnalyzer,
    ''' which lets each resource choose its analyzer by type argument alone.
    ''' </summary>
    Public Class IP2ResourceGenericConfigurationDataHandler(Of T As {New, IP2ResourceGfxConfigurationAnalyzer})
        Inherits IP2ResourceConfigurationDataHandler

        ''' <summary>
        ''' The resource is passed to the base handler, which keeps the link between the handler and
        ''' its resource.
        ''' </summary>
        Public Sub New(res As IIP2Resource)
            MyBase.New(res)
        End Sub

        ''' <summary>
        ''' Creates a new analyzer through T's parameterless constructor each time the base calls
        ''' it; the CType cannot fail, because the constraint guarantees T is an
        ''' IP2ResourceGfxConfigurationAnalyzer.
        ''' </summary>
        Protected Overrides Function CreateGfxAnalyzer() As IP2ResourceGfxConfigurationAnalyzer
            Return CType(Activator.CreateInstance(GetType(T)), IP2ResourceGfxConfigurationAnalyzer)
        End Function
    End Class
End Namespace
