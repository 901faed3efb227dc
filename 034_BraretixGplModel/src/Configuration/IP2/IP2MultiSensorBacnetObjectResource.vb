' Models the BACnet object of one multi sensor input on an IP2 device. Its two bindings, their
' owner guid, the binding manager and the configuration data handler all live in an
' IP2ObjectAndReliabilityBindings instance built by both constructors. The bindings are registered
' and set up from InternalSetupResource when a module already exists, or when an association from
' the multi sensor module is added. Delete unregisters them before the base deletes the object.
' Serialization stores the owner guid and reads it back, so a reloaded object keeps its guid
' instead of the fresh one made at construction.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    ''' <summary>
    ''' BACnet object of a multi sensor input on an IP2 device. It is bound to its multi sensor
    ''' input on the device by two bindings: the object itself and its reliability.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet")>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2MultiSensorObjectResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2MultiSensorObjectResourceGfxJsonReader))>
    Public Class IP2MultiSensorBacnetObjectResource
        Inherits BacnetIPMultiSensorObjectResource
        Implements IIP2Resource
        Implements IBindingOwner

        ''' <summary>
        ''' Keys used to register, set up and look up the two bindings (the GFX writer reads them
        ''' under these names).
        ''' </summary>
        Public Const BacnetMultiSensorInputBindingName As String = "BacnetMultiSensorInput"
        Public Const BacnetMultiSensorInputReliabilityBindingName As String = "BacnetMultiSensorInputReliability"

        ''' <summary>
        ''' Holds the binding state. It is not serialized, so the deserializing constructor builds
        ''' it again and SetObjectData then restores the owner guid.
        ''' </summary>
        <NonSerialized>
        Private m_Bindings As IP2ObjectAndReliabilityBindings

        Public Sub New(index As Integer)
            MyBase.New(index)
            InitializeBindings()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' NonSerialized fields are not restored by deserialization.
            InitializeBindings()
        End Sub

        Private Sub InitializeBindings()
            ' The format parameters are passed as a lambda, so each binding path reads them when
            ' the path is built, after the module and bindings exist, not when this helper is
            ' made. "WriteMultiSensorInput" names the device request that element B of the object
            ' binding points at.
            m_Bindings = New IP2ObjectAndReliabilityBindings(Me, New IP2ResourceGenericConfigurationDataHandler(Of IP2MultiSensorObjectGfxConfigurationAnalyzer)(Me),
                                                             Function() FormatParameters, BacnetMultiSensorInputBindingName, BacnetMultiSensorInputReliabilityBindingName, "WriteMultiSensorInput")
        End Sub

        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Dim parameters As Dictionary(Of String, ComponentFormatParameter) = Me.GetComponentFormatParameters()
                parameters.Add("moduleId", New ComponentFormatParameter(CStr(GetModuleNumber()), "(?<moduleId>\d+)"))
                ' Throws InvalidOperationException for any input type outside the four handled
                ' below. The regex accepts lower-case letters and hyphens, as in "sensor-motion".
                parameters.Add("inputType", New ComponentFormatParameter(GetInputTypeEnumDeviceRepresentation(InputType.Value), "(?<inputType>[a-z-]+)"))
                ' Where GetBinding returns Nothing, the null-conditional passes Nothing as the id
                ' instead of throwing.
                parameters.Add("bacnetMultiSensorInputBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetMultiSensorInputBindingName)?.Id.Value))
                parameters.Add("bacnetMultiSensorInputReliabilityBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetMultiSensorInputReliabilityBindingName)?.Id.Value))
                Return parameters
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        Private ReadOnly Property IBindingOwner_Guid As String Implements IBindingOwner.Guid
            Get
                Return m_Bindings.OwnerGuid
            End Get
        End Property

        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return m_Bindings.BindingManager
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_Bindings.ConfigurationDataHandler
            End Get
        End Property

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            ' Refresh does nothing while deserializing or when GetModuleResource returns Nothing.
            ' The relation hook below covers a module that is related later.
            m_Bindings.Refresh(InDeserializationProcess, GetModuleResource() IsNot Nothing)
        End Sub

        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)
            ' The bindings are set up once the multi sensor module is related.
            If TypeOf relation.FromResource Is IP2MultiSensorResource AndAlso relation.Type = ResourceRelationshipType.Association Then
                m_Bindings.Refresh(InDeserializationProcess, True)
            End If
        End Sub

        Public Overrides Sub Delete()
            ' Bindings are removed from the binding manager before the base removes the resource
            ' itself.
            BindingManager.UnregisterBindings()
            MyBase.Delete()
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            ' Writes the owner guid under its own key next to the base data.
            MyBase.GetObjectData(info, context)
            m_Bindings.AddOwnerGuid(info)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)
            ' Replaces the constructor's fresh guid only when a non-empty stored one is found, so
            ' data saved without a guid keeps the new one.
            m_Bindings.ReadOwnerGuid(info)
        End Sub

        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Return ListOf(Me.CreateDeviceConfigurationWriteRequest())
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Return ListOf(Me.CreateDeviceConfigurationReadRequest())
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Return ListOf(Me.CreateDeviceConfigurationDeleteRequest())
        End Function


        ''' <summary>
        ''' Device representation of an input type, as in the multi sensor input URIs and import
        ''' keys: "sensor-temperature", "sensor-illuminance", "remote-temperature", "sensor-motion".
        ''' </summary>
        Public Shared Function GetInputTypeEnumDeviceRepresentation(inputType As IPMultiSensorInputType) As String
            ' Maps each handled input type to the text used in device URIs and in the inputType
            ' format parameter; for example, SensorMotion gives "sensor-motion".
            Select Case inputType
                Case IPMultiSensorInputType.SensorTemperature
                    Return "sensor-temperature"
                Case IPMultiSensorInputType.SensorIlluminance
                    Return "sensor-illuminance"
                Case IPMultiSensorInputType.RemoteTemperature
                    Return "remote-temperature"
                Case IPMultiSensorInputType.SensorMotion
                    Return "sensor-motion"
                Case Else
                    ' Any other value, including one not defined in the enum, ends here with an
                    ' exception naming the value.
                    Throw New InvalidOperationException(String.Format("Unsupported {0}: {1}", NameOf(inputType), inputType))
            End Select
        End Function
    End Class
End Namespace
