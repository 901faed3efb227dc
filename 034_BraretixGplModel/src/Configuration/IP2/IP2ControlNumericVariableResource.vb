' A numeric control variable resource for the IP2 platform that keeps an engineering-unit property
' and the resource's display format in step, and exchanges its value with the device over REST.
' ObjectUnit is inserted just before the base Value property. When serialized data has no stored
' unit, the unit is taken from the format once deserialization completes. The two change handlers
' turn a format change into a unit change and back, and the ManualChange flag keeps the resulting
' nested change from being handled again. Configuration and synchronization work is passed to the
' IP2Platform. SetPresentValue reconfigures the device and retries once when the REST call answers
' 404.
Imports System.ComponentModel
Imports Newtonsoft

Imports System.Runtime.Serialization
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data.Units
Imports Braretix.Shared
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.Import.IP2
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2


Namespace Configuration.IP2

<Global.System.Serializable()>
<PlatformInheritedSurrogateAttribute()>
<PlatformResourceAttribute(GetType(IP2Platform))>
<Description("Control Variable")>
<ResourceConfigurationInfo("ControlNumericVariable")>
<ResourceBlockInfo(GetType(IP2ControlNumericVariable))>
<ObjectJsonWriter(GetType(IP2ControlNumericVariableResourceGfxJsonWriter))>
<ObjectJsonReader(GetType(IP2ControlNumericVariableResourceGfxJsonReader))>
Public Class IP2ControlNumericVariableResource
    Inherits InternalVariableResource

    Implements IIP2Resource, IObjectPropertyContainerIdentityKeyDriven, IIP2RuntimeObjectsProvider, IIP2BindingUriProvider, IIdentityKeyAware
#Region "Properties"

    ''' <summary>
    ''' The override exists only to attach the identity-key attribute; the value is the base
    ''' property unchanged.
    ''' </summary>
    <IdentityKeyRelatedProperty(True)>
    Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
        Get
            Return MyBase.ObjectName
        End Get
    End Property

    ''' <summary>
    ''' Marked NonSerialized, so it is not persisted; the initializer builds a generic handler typed
    ''' on the GFX configuration analyzer and bound to this instance.
    ''' </summary>
    <NonSerialized> Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2ControlNumericVariableGfxConfigurationAnalyzer)(Me)

    ''' <summary>
    ''' Set by SetObjectData when the serialized data has no ObjectUnit entry, then read in
    ''' OnDeserializationProcessCompleted to derive the unit from the format. Not serialized, so it
    ''' starts False for every instance.
    ''' </summary>
    <NonSerialized> Private m_InitObjectUnitFromResourceFormat As Boolean

    ''' <summary>
    ''' Uses the runtime type name, so a subclass reports its own family rather than this class
    ''' name.
    ''' </summary>
    Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyProvider.IdentityFamily
        Get
            Return Me.GetType().Name
        End Get
    End Property

    Private ReadOnly Property IComponentFormatParameterProvider_FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
        Get
            Return Me.GetComponentFormatParameters()
        End Get
    End Property

    Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
        Get
            Return Me.GetResourceConfigurationId()
        End Get
    End Property

    ''' <summary>
    ''' Looks the property up by name, so it relies on InitializeProperties having inserted the
    ''' "ObjectUnit" entry. The default NoUnits is the value that UpdateResourceFormatFromObjectUnit
    ''' turns into a Nothing format.
    ''' </summary>
    <Category("General")>
    <DisplayName("Units")>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <DefaultValue(EngineeringUnits.NoUnits)>
    Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
        Get
            Return CType(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
        End Get
    End Property

    ''' <summary>
    ''' Always True: no configuration state is checked.
    ''' </summary>
    Public Overrides ReadOnly Property IsConfigured As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
        Get
            Return Me.m_ConfigurationDataHandler
        End Get
    End Property

    ''' <summary>
    ''' Forwards to the identity-key provider member, which computes the key through
    ''' GetResourceIdentityKey.
    ''' </summary>
    Private ReadOnly Property Key As String Implements IIdentityKeyAware.Key
        Get
            Return IObjectPropertyContainerIdentityKeyDriven_GetKey()
        End Get
    End Property
#End Region

#Region "Constructors"

    Public Sub New(index As Integer)
        MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Serialization constructor; SetObjectData below records whether the stored data lacks a unit.
    ''' </summary>
    Protected Sub New(info As SerializationInfo,
                      context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Serialize/Deserialize"

    ''' <summary>
    ''' Inserting at the index of the base Value places ObjectUnit immediately before Value in the
    ''' property order. The container is saved after the insertion.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.Properties.Insert(Me.Properties.IndexOf(MyBase.Value),
                             New GenericProperty(Of EngineeringUnits)(Me,
                                                                      "ObjectUnit"))
        Me.Save()
    End Sub

    Protected Overrides Sub SetObjectData(info As SerializationInfo)
        MyBase.SetObjectData(info)
        'check in info if "ObjectUnit" is set, or set it from resource format
        If Not SerializationTools.SerializationInfoContainsElementName(info,
                                                                       "ObjectUnit") Then
            ' The unit is not derived here; the update is deferred to
            ' OnDeserializationProcessCompleted.
            Me.m_InitObjectUnitFromResourceFormat = True
        End If
    End Sub

    Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
        MyBase.OnDeserializationProcessCompleted(context)

        If Me.m_InitObjectUnitFromResourceFormat Then
            Me.UpdateObjectUnitFromResourceFormat()
        End If
    End Sub
#End Region

#Region "Setup Methods"

    Protected Overrides Sub InternalSetupResource()
        MyBase.InternalSetupResource()
        ' Possible automatic creation of persistent resource
        Me.AssignPersistentResource()
    End Sub
#End Region

#Region "ObjectProperty Events Methods"

    ''' <summary>
    ''' ManualChange works as a reentrancy guard. While a format change is being turned into a unit
    ''' change, property changes raised by that update skip this block. Finally clears the flag even
    ''' if the handler throws.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If Not Me.ManualChange Then
            Me.ManualChange = True
            Try
                'resource format changed
                If e.PropertyName = "ResourceFormat" Then
                    Me.OnResourceFormatChanged(e)
                End If
            Finally
                Me.ManualChange = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Skipped while deserializing; on the load path the unit is filled in through
    ''' m_InitObjectUnitFromResourceFormat instead.
    ''' </summary>
    Private Sub OnResourceFormatChanged(e As PropertyChangedEventArgs)
        If Not Me.Deserializing Then
            Me.UpdateObjectUnitFromResourceFormat()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnPropertyChanged for the unit. The root event's property is compared by reference
    ''' with ObjectUnit. The shared ManualChange flag stops the format update from coming back as a
    ''' unit update.
    ''' </summary>
    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
        MyBase.OnResourcePropertyChanged(e)

        If Not Me.ManualChange Then
            Me.ManualChange = True
            Try
                'unit changed
                If e.RootEvent.Property Is Me.ObjectUnit Then
                    Me.OnObjectUnitChanged(e)
                End If
            Finally
                Me.ManualChange = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Overridable hook. Like the format side, it does nothing while deserializing.
    ''' </summary>
    Protected Overridable Sub OnObjectUnitChanged(e As ResourcePropertyChangedEventArgs)
        If Not Me.Deserializing Then
            Me.UpdateResourceFormatFromObjectUnit()
        End If
    End Sub

    Protected Overrides Sub ResetPersistValue()
        'no persistent resource
    End Sub

    Protected Overrides Function CreatePersistentResource() As PersistentValueResource
        'no persistent resource
        Return Nothing
    End Function
#End Region

#Region "unit/format synchronization"

    ''' <summary>
    ''' Only an EngineeringUnitsFormat carries a unit. Any other format type, or Nothing, leaves
    ''' ObjectUnit unchanged. The unit is stored by its Id and saved right away.
    ''' </summary>
    Private Sub UpdateObjectUnitFromResourceFormat()
        Dim format = TryCast(Me.ResourceFormat, EngineeringUnitsFormat)
        If format IsNot Nothing Then
            Me.ObjectUnit.Value = format.Units.Id
            Me.ObjectUnit.Save()
        End If
    End Sub

    ''' <summary>
    ''' NoUnits clears the format to Nothing. Any other unit builds a fresh EngineeringUnitsFormat
    ''' from the UnitsManager lookup, so a unit Id U round-trips: format with Units.Id U, then
    ''' ObjectUnit U, then new EngineeringUnitsFormat(GetUnit(U)).
    ''' </summary>
    Private Sub UpdateResourceFormatFromObjectUnit()
        If Me.ObjectUnit.Value = EngineeringUnits.NoUnits Then
            Me.ResourceFormat = Nothing
            Return
        End If

        Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
    End Sub
#End Region

#Region "configuration"

    ''' <summary>
    ''' DirectCast raises InvalidCastException if DevicePlatform is not an IP2Platform; the same
    ''' holds for the configuration members below.
    ''' </summary>
    Public Overrides Function GetConfigurationData() As IResourceConfigurationData
        Return DirectCast(Me.DevicePlatform, IP2Platform).GetResourceConfigurationData(Me)
    End Function

    ''' <summary>
    ''' OnSuccessfulConfigurationWrite runs only when the platform write returns without an
    ''' exception.
    ''' </summary>
    Protected Overrides Sub WriteConfigurationDataToDevice(platform As Platform,
                                                           data As IResourceConfigurationData)
        Dim ip2 = DirectCast(platform, IP2Platform)
        ip2.WriteResourceConfigurationDataToDevice(Me,
                                                   data)

        Me.OnSuccessfulConfigurationWrite(platform)
    End Sub

    ''' <summary>
    ''' Reads through Me.DevicePlatform.
    ''' </summary>
    Protected Overrides Function GetConfigurationDataFromDevice(platform As Platform) As IResourceConfigurationData
        Return DirectCast(Me.DevicePlatform, IP2Platform).GetResourceConfigurationDataFromDevice(Me)
    End Function

    Public Overrides Sub AssignConfigurationData(data As IResourceConfigurationData,
                                                 saveAfter As Boolean)
        DirectCast(Me.DevicePlatform, IP2Platform).AssignResourceConfigurationData(Me,
                                                                                   data,
                                                                                   saveAfter)
    End Sub

    ''' <summary>
    ''' Base validation runs first, then each property of this resource is validated.
    ''' </summary>
    Public Overrides Sub ValidateConfiguration(platform As Platform)
        MyBase.ValidateConfiguration(platform)

        Me.ValidateProperties()
    End Sub

#End Region

#Region "IIdentityKeyDriven Members"

    ''' <summary>
    ''' Each identity-key member below forwards to the matching resource identity-key helper.
    ''' </summary>
    Private Function IObjectPropertyContainerIdentityKeyDriven_GetKey() As String Implements IIdentityKeyProvider.GetKey
        Return Me.GetResourceIdentityKey()
    End Function

    Private Sub IIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
        Me.ValidateResourceIdentityKey()
    End Sub

    Private Function IIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
        Return Me.GetResourceIdentityKeySiblings()
    End Function

    Private Function IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
        Return Me.GetResourceIdentityKeyRelatedProperties()
    End Function

    Private Sub IIdentityKeyAware_SetKey(key As String) Implements IIdentityKeyAware.SetKey
        Me.SetResourceIdentityKey(key)
    End Sub
#End Region

#Region "synchronization"

    ''' <summary>
    ''' Each Provide*Requests method returns a list with zero or one request. A Nothing from the
    ''' create call gives an empty list, never Nothing.
    ''' </summary>
    Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
        Dim requests As New List(Of IP2ConfigurationRequest)

        Dim request = Me.CreateDeviceConfigurationWriteRequest()
        If request IsNot Nothing Then
            requests.Add(request)
        End If

        Return requests
    End Function

    Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
        Dim requests As New List(Of IP2ConfigurationRequest)

        Dim request = Me.CreateDeviceConfigurationReadRequest()
        If request IsNot Nothing Then
            requests.Add(request)
        End If

        Return requests
    End Function

    Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
        Dim requests As New List(Of IP2ConfigurationRequest)

        Dim request = Me.CreateDeviceConfigurationDeleteRequest()
        If request IsNot Nothing Then
            requests.Add(request)
        End If

        Return requests
    End Function
#End Region

#Region "IPresentValueHolder Members"

    ''' <summary>
    ''' Looks up the "GetValue" request of the ControlNumericVariable component on the project's
    ''' platform and builds it for this resource. It sends the request through the device's REST
    ''' service, parses the response body as a JSON object and converts its "$value" token to
    ''' Single. A missing request definition throws InvalidOperationException.
    ''' </summary>
    Public Overloads Function GetPresentValue() As Single
        Dim request = DeviceRestComponent.GetComponentRequestFromName(DirectCast(Me.Project.DevicePlatform, IP2Platform),
                                                                      "ControlNumericVariable",
                                                                      "GetValue")
        If request Is Nothing Then
            Throw New InvalidOperationException("Missing GetValue request definition for ControlNumericVariable component")
        End If

        Dim requestObject = GenericRequestFactory.CreateRequest(request.GetCreationInfo(Me))

        Dim response = Me.Project.DevicePlatform.Device.GetService(Of IRestCommunicationService).SendRequest(requestObject)

        Dim bodyJson = Newtonsoft.Json.Linq.JObject.Parse(response.Content)
        Dim value = CType(bodyJson.SelectToken("$value"), Single)

        Return value
    End Function

    ''' <summary>
    ''' Builds the "SetValue" request with a JSON body holding the value under "$value", sent as a
    ''' JSON string body. A missing definition throws InvalidOperationException.
    ''' </summary>
    Public Overloads Sub SetPresentValue(value As Single)
        Dim request = DeviceRestComponent.GetComponentRequestFromName(DirectCast(Me.Project.DevicePlatform, IP2Platform),
                                                                      "ControlNumericVariable",
                                                                      "SetValue")
        If request Is Nothing Then
            Throw New InvalidOperationException("Missing SetValue request definition for ControlNumericVariable component")
        End If

        'generate body
        Dim body As New Newtonsoft.Json.Linq.JObject()
        'body value
        body.Add("$value",
                 New Newtonsoft.Json.Linq.JValue(value))

        Dim requestCreationInfo = request.GetCreationInfo(Me)
        'add body to request info
        requestCreationInfo.Body = New SimpleBodyCreationInfo(body.ToString,
                                                              BodyType.JsonString)

        Dim requestObject = GenericRequestFactory.CreateRequest(requestCreationInfo)

#Region "Note"
        'A present value containing the unit can be set for a single rest call.
        'When being integrated into a program the values are set BEFORE the resource config
        'so the rest call fails now. 
        'To optimize load we do not reconfigure on every SetPresentValue because it is set frequently and
        'invalid values are only added sometimes. We wait for a response to assume, that the config needs a fixup.
#End Region
        ' requestSent means "still to be sent". Trace: first send gets 404, so the device is
        ' reconfigured, retryAllowed becomes False and the same request is sent again. A success
        ' exits the loop; a second 404 rethrows. Any other exception, or a non-404 status, passes
        ' the When filter by and propagates at once.
        Dim requestSent, retryAllowed As Boolean
        requestSent = True
        retryAllowed = True
        Do While requestSent
            Try
                Me.Project.DevicePlatform.Device.GetService(Of IRestCommunicationService).SendRequest(requestObject)
                requestSent = False
            Catch ex As RestRequestException When ex.Response.StatusCode = System.Net.HttpStatusCode.NotFound
                If retryAllowed Then
                    Me.ConfigureDevice(Me.Project.DevicePlatform)
                    retryAllowed = False
                Else
                    Throw
                End If 'retryallowed
            End Try
        Loop

    End Sub
#End Region

    ''' <summary>
    ''' Returns the Single read from the device, boxed; every call makes a REST request.
    ''' </summary>
    Protected Overrides Function IPresentValueHolder_GetValue() As Object
        Return Me.GetPresentValue()
    End Function

    ''' <summary>
    ''' NaN gives the literal "null". Otherwise the resource format's text is used when a format is
    ''' set, else PortFormat.GetFormattedSingle with 4. The value is read from the device each time.
    ''' </summary>
    Protected Overrides Function IPresentValueHolder_GetFormattedValue() As String
        Dim currentValue As Single = CSng(Me.IPresentValueHolder_GetValue)
        If Single.IsNaN(currentValue) Then
            Return "null" 'NOT LOCALIZABLE
        End If

        If Me.ResourceFormat IsNot Nothing Then
            Return Me.ResourceFormat.GetFormattedText(currentValue,
                                                      Me.Project)
        End If

        Return PortFormat.GetFormattedSingle(currentValue, 4)
    End Function

#Region "IIP2RuntimeObjectsProvider Interface"

    ''' <summary>
    ''' Exposes a single runtime object of type NumericVariable, built from the component's "Write"
    ''' request.
    ''' </summary>
    Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
        Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.NumericVariable,
                                                                                                         "Write")
                                              }
                                              )
    End Function
#End Region

#Region "Resource Explorer"

    ''' <summary>
    ''' Creates the import handler for this resource type, bound to the given project.
    ''' </summary>
    Private Shared Function ProvideImportHandler(project As Project) As ImportHandler
        Return New IP2ControlNumericVariableImportHandler(project)
    End Function
#End Region

#Region "IP2BindingInfoProvider Interface"

    ''' <summary>
    ''' The binding URI is the absolute URI of the same "Write" request that ProvideRuntimeObjects
    ''' uses.
    ''' </summary>
    Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
        Return Me.GetComponentRequestAbsoluteUri("Write")
    End Function
#End Region
End Class
End Namespace
