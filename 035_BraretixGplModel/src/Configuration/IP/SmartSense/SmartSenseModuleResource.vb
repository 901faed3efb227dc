' Models one room device on an IP platform as a configurable resource. It owns one inactive input
' resource for each input type its model supports, and it links itself to the shared common
' resource and to a chosen configuration resource. It also stores the compiled output of that
' configuration as eleven hidden XML string properties. OnResourcePropertyChanged routes property
' changes to handlers that rebuild the inputs, move the configuration relation or rename the
' inputs, while index changes and newly added input relations keep each input's index derived from
' the module's own index. A CRC over the eleven compiled strings is recorded on Save, on Cancel
' and after deserialization, and HasChanged compares it with a fresh CRC, so a recompilation that
' alters the output marks the module as changed. The device template decides whether the module is
' the platform's internal one, and that decision restricts its model choices, its subnet range and
' whether the subnet ID can be edited.
#Region "Imports directives"

Imports Braretix.Shared.ObjectWrite.Xml

Imports System.ComponentModel
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Extensions
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports System.Xml

#End Region

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Represents a SmartSense Module resource that is placed on a IP Platform.
    ''' </summary>
    <Serializable()> _
    <Description("BLE Room Device")> _
    <DefaultResourceMode(ResourceMode.OnlyOne Or ResourceMode.ShownInBOM)> _
    <ResourceConfigurationInfo("SmartSenseModule")> _
    <ResourceBlockInfo(GetType(SmartSenseModule))> _
    <ObjectXmlWriter(GetType(SmartSenseModuleResourceXmlWriter))> _
    <IncludeInStatistics(True)> _
    Public Class SmartSenseModuleResource
        Inherits SmartSenseResourceEntity
        Implements ISmartSenseResource
        Implements ISmartSenseConfigurationResourceUser
        Implements ICustomProjectResourceInsertion
        Implements ISmartSenseValueManagerProvider
        Implements ISmartSenseCompilableCrcDataProvider
        Implements CustomEnumerations.IEnumerationsUser

        ''' <summary>
        ''' The name a module is shown under before it is given one, followed by its number.
        ''' </summary>
        Private Const DefaultName As String = "BLE Room Device"

#Region "Constructors"


        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Serialization constructor; the stored CRC baseline is refreshed afterwards in
        ''' OnDeserializationProcessCompleted, once the compiled strings have been read back.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Returns the ObjectName value both as the base entity name and as the Name of the
        ''' configuration-user interface, so renaming the module changes the name seen through
        ''' either contract.
        ''' </summary>
        Protected Overrides ReadOnly Property EntityName As String Implements ISmartSenseConfigurationResourceUser.Name
            Get
                Return Me.ObjectName.Value
            End Get
        End Property

        ''' <summary>
        ''' Without this step the baseline would not match the compiled strings just loaded, and
        ''' HasChanged could report the module as modified merely because it was read.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As Braretix.Shared.Serialization.DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)

            ' Make sure the configuration result crc is up to date
            ' after the deserialization process has occured.
            UpdateCompilationResultCrc()
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Inserting ObjectName at the current position of ObjectDescription pushes the
            ' description one slot down, so the name is listed just before it rather than at the
            ' end of the collection.
            Me.Properties.Insert(Me.Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Me.Properties.Add(New GenericProperty(Of SmartSenseModelType)(Me, "ModelType"))
            ' A Configuration of -1 marks that no configuration resource has been chosen yet;
            ' InternalSetupResource replaces it with a real configuration index when the module is
            ' new.
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "Configuration", -1))
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "MacAddress"))
            ' The three calibration offsets carry engineering units. The temperature offset uses a
            ' temperature difference, not an absolute temperature, and its base unit is later
            ' switched by ChangeMeasurementSystem and UpdateSensorTemperatureOffsetUnitAndRange.
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "SensorTemperatureOffset", EngineeringUnits.DegreeCelsiusDifference))
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "LuxOffset", EngineeringUnits.Lux))
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "SensorHumidityOffset", EngineeringUnits.Percentage))

            ' The eleven compilation strings all start empty and are written only by
            ' ReadFromCompilationOutput; ComputeCompilationResultCrc reads them back in this same
            ' order to build the baseline CRC.
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationConfigurationParametersData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationSystemRegistersData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationDefinitionsData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationLanguagesData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationCustomImagesData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationValuesData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationValueRegistersData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationGroupDefinitionsData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationCustomActionsData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationLayoutsData", String.Empty))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "CompilationBLEProfileData", String.Empty))

            ' The offsets are marked with FreezeUnits; the temperature offset still has its base
            ' unit set explicitly through SetBaseUnits elsewhere in this class.
            Me.LuxOffset.FreezeUnits = True
            Me.SensorTemperatureOffset.FreezeUnits = True
            Me.SensorHumidityOffset.FreezeUnits = True

            If (Me.Index = -1) Then
                ' special case of XML deserialization. The Resource Activator will assign the valid resource index in a second phase.
                Me.MacAddress.Value = 255
            Else
                ' Subnet IDs are one-based while indexes are zero-based, so index 0 gets 1 and
                ' index 4 gets 5. The value is flagged with KeepDefaultOnClone just below.
                Me.MacAddress.Value = Me.Index + 1
            End If

            Me.MacAddress.KeepDefaultOnClone = True
            Me.ObjectName.PropertyResetValue = String.Empty

            ' Calls the overridden Save, so besides committing the initial property values it
            ' records the first CRC baseline over the still-empty compilation strings and
            ' refreshes resource-driven users.
            Save()
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' With an existing configuration relation, the common resource relation is inserted
            ' ahead of it as a Normal relation; otherwise it is appended with type None.
            ' GetCommonResource looks the common resource up through the manager on each call.
            Dim commonResource As SmartSenseCommonResource = Me.GetCommonResource
            Dim relationWithConfiguration As ResourceRelationship = Me.GetRelationsAsSource(GetType(SmartSenseConfigurationResource)).FirstOrDefault
            If (relationWithConfiguration IsNot Nothing) Then
                Me.ResourceManager.InsertRelationBefore(Me, commonResource, ResourceRelationshipType.Normal, relationWithConfiguration)
            Else
                Me.ResourceManager.AddRelation(Me, commonResource, ResourceRelationshipType.None)
            End If

            ' In presharp mode on load of an empty project, the 'MacAddress' property has a default value 
            ' (hence a wrong associated modules relation when creating a xml configuration).
            If (Me.IsNew AndAlso Me.Configuration.Value = -1) Then
                Dim config As SmartSenseConfigurationResource = Me.GetFirstOrDefaultConfigurationResource
                If (config IsNot Nothing) Then
                    Me.Configuration.Value = config.Index
                    Me.Configuration.Save()
                End If
            End If

            ' CreateInputResources aligns the owned inputs with the model type.
            ' UpdateConfigurationAttributes then recomputes operational states, the subnet range
            ' and the temperature unit from IsInternal, the model type and the project's
            ' measurement system.
            CreateInputResources()
            UpdateConfigurationAttributes()
            UpdateResourceDrivenUsers()
        End Sub
        Public Overrides Function GetCommonResource() As SmartSenseCommonResource
            ' The common resource is resolved from the ResourceManager on each call and is never
            ' cached in this instance.
            Return SmartSenseCommonResource.GetSmartSenseCommonResource(Me.ResourceManager)
        End Function
        Public Overrides Sub Cancel()
            ' After the base restores the previous property values, the baseline CRC is taken from
            ' the restored strings, so HasChanged depends again only on the remaining properties
            ' until the next compilation output is read.
            MyBase.Cancel()

            ' If any changes have eventually been cancelled, make sure 
            ' that the configuration result crc is up to date.
            UpdateCompilationResultCrc()
            UpdateResourceDrivenUsers()
        End Sub
        Public Overrides Sub Save()
            ' Once the baseline equals the saved strings, HasChanged becomes True again only when
            ' a property changes or a later ReadFromCompilationOutput writes different compiled
            ' strings.
            MyBase.Save()

            ' Upon save, make sure that the configuration result crc is up to date.
            UpdateCompilationResultCrc()
            UpdateResourceDrivenUsers()
        End Sub
        ''' <summary>
        ''' Example: all properties equal their saved values, but a recompilation wrote a new
        ''' CompilationLayoutsData string. The recomputed CRC then differs from
        ''' m_CompilationResultCrc, and True is returned even though the base check found nothing.
        ''' </summary>
        Public Overrides Function HasChanged() As Boolean
            ' A Smart Sense module is referring to other system resources (inputs/configuration) during 
            ' the compilation process. This is why we ensure that both this resource's properties
            ' and the compilation result of this module to be checked for any changes.
            If (MyBase.HasChanged()) Then
                Return True
            Else
                Return CompilationResultCrcHasChanged()
            End If
        End Function
        Public Overrides Function CanBeRenumbered() As Boolean
            ' An internal module is never renumbered, because IsInternal depends on its index
            ' being exactly the template's MinimumIndex.
            Return MyBase.CanBeRenumbered() AndAlso Not IsInternal
        End Function
#End Region

#Region "Display methods"

        Public Overrides Function GetDefaultNameToDisplay() As String
            ' Numbers the default name from the zero-based index, so index 2 shows the DefaultName
            ' constant followed by a space and 3.
            Return String.Format("{0} {1}", DefaultName, Me.Index + 1)
        End Function
        Public Function GetModuleResourceNameToDisplay() As String
            ' Same numbering as GetDefaultNameToDisplay, but prefixed with the display name the
            ' ResourceManager reports for this type instead of the constant.
            Return String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType), Me.Index + 1)
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' The SmartSense module name.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        <XmlElementName("Name")>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                ' Each property accessor fetches its entry by the string registered in
                ' InitializeProperties, so the two names have to stay identical.
                Return Me.Properties("ObjectName")
            End Get
        End Property
        ''' <summary>
        ''' The SmartSense module type.
        ''' </summary>
        <DisplayName("Model")>
        <Category("General")>
        <CustomEnumProvider("OnQuerySmartSenseModelType", False, True)>
        <DefaultValue(0)>
        Public Overridable ReadOnly Property ModelType As GenericProperty(Of SmartSenseModelType)
            Get
                ' The list of selectable models comes from OnQuerySmartSenseModelType, named in
                ' the CustomEnumProvider attribute, and is narrowed by GetSupportedModelTypes.
                Return Me.Properties("ModelType")
            End Get
        End Property

        ''' <summary>
        ''' The SmartSense module configuration (cascaded index number).
        ''' </summary>
        <CustomEnumProvider("OnQuerySmartSenseConfiguration")>
        Public ReadOnly Property Configuration As GenericProperty(Of Integer) Implements ISmartSenseConfigurationResourceUser.Configuration
            Get
                ' The value is the Index of a configuration resource, not a position in a list;
                ' OnQuerySmartSenseConfiguration builds the choices as index and name pairs.
                Return Me.Properties("Configuration")
            End Get
        End Property
        ''' <summary>
        ''' The SmartSense module MAC address.
        ''' </summary>
        <DisplayName("Subnet ID")>
        <Category("General")>
        <DefaultValue(1)>
        <Range(1, 10)>
        Public ReadOnly Property MacAddress As GenericProperty(Of Integer)
            Get
                ' The static 1 to 10 range attribute is replaced at setup by
                ' UpdateMacAddressRange, which allows only 0 for the internal module.
                ' ValidateConfiguration rejects duplicate values across modules.
                Return Me.Properties("MacAddress")
            End Get
        End Property

        ''' <summary>
        ''' Temperature offset to apply to the current sensor temperature.
        ''' </summary>
        <Category("Calibration")>
        <DisplayName("Sensor temperature offset")>
        <DefaultValue(0)>
        <Operational(False, PropertyOperationState.NotLicensedInDemoOrSS1Version)>
        <XmlElementPath("Configuration\DeviceSpecific")>
        Public ReadOnly Property SensorTemperatureOffset As PropertyWithUnits(Of Single)
            Get
                ' The temperature offset is operational only when the model supports the SpaceTemp
                ' input, and its unit follows the project's measurement system.
                Return Me.Properties("SensorTemperatureOffset")
            End Get
        End Property
        ''' <summary>
        ''' Offset to apply to the current sensor lux value.
        ''' </summary>
        <Category("Calibration")>
        <DisplayName("Lux offset")>
        <DefaultValue(0)>
        <Operational(False, PropertyOperationState.NotLicensedInDemoOrSS1Version)>
        <XmlElementPath("Configuration\DeviceSpecific")>
        Public ReadOnly Property LuxOffset As PropertyWithUnits(Of Integer)
            Get
                ' The lux offset is operational only when the model supports the LuxLevel input;
                ' its unit stays Lux.
                Return Me.Properties("LuxOffset")
            End Get
        End Property
        ''' <summary>
        ''' Humidity offset to apply to the current sensor relative humidity value.
        ''' </summary>
        <Category("Calibration")>
        <DisplayName("Sensor humidity offset")>
        <DefaultValue(0)>
        <Operational(False, PropertyOperationState.NotLicensedInDemoOrSS1Version)>
        <XmlElementPath("Configuration\DeviceSpecific")>
        Public ReadOnly Property SensorHumidityOffset As PropertyWithUnits(Of Single)
            Get
                ' The humidity offset is operational only when the model supports the Humidity
                ' input; its unit stays Percentage.
                Return Me.Properties("SensorHumidityOffset")
            End Get
        End Property

        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                ' Builds a short identifier from the one-based number, so index 0 gives BRD1 and
                ' index 11 gives BRD12.
                Return String.Concat("BRD", CStr(Me.Index + 1))
            End Get
        End Property

        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of configuration parameters.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationConfigurationParametersXml")>
        Public ReadOnly Property CompilationConfigurationParametersData As GenericProperty(Of String)
            Get
                ' All eleven compilation string properties are hidden from the property grid and
                ' from XML, are marked non-cancellable, and carry an older name in LegacyNames;
                ' their content comes only from ReadFromCompilationOutput.
                Return Me.Properties("CompilationConfigurationParametersData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of system registers.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationSystemRegistersXml")>
        Public ReadOnly Property CompilationSystemRegistersData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationSystemRegistersData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of definitions.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationDefinitionsXml")>
        Public ReadOnly Property CompilationDefinitionsData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationDefinitionsData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of languages.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationLanguagesXml")>
        Public ReadOnly Property CompilationLanguagesData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationLanguagesData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of custom images.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationCustomImagesXml")>
        Public ReadOnly Property CompilationCustomImagesData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationCustomImagesData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of values.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationValuesXml")>
        Public ReadOnly Property CompilationValuesData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationValuesData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of value registers.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationValueRegistersXml")>
        Public ReadOnly Property CompilationValueRegistersData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationValueRegistersData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of group definitions.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationGroupDefinitionsXml")>
        Public ReadOnly Property CompilationGroupDefinitionsData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationGroupDefinitionsData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of custom actions.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationCustomActionsXml")>
        Public ReadOnly Property CompilationCustomActionsData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationCustomActionsData")
            End Get
        End Property
        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of layouts.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationLayoutsXml")>
        Public ReadOnly Property CompilationLayoutsData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationLayoutsData")
            End Get
        End Property

        ''' <summary>
        ''' Intermediary property used to import/export compilation classification of ble profile.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Cancellable(False)>
        <LegacyNames("CompilationBLEProfileXml")>
        Public ReadOnly Property CompilationBLEProfileData As GenericProperty(Of String)
            Get
                Return Me.Properties("CompilationBLEProfileData")
            End Get
        End Property


#End Region

#Region "Internal Modules"

        ''' <summary>
        ''' Determines if this smart sense module is the internal module located on the device (minimum index).
        ''' </summary>
        Public ReadOnly Property IsInternal() As Boolean
            Get

                ' Walks platform, device template and module component. Any missing link yields
                ' False, and the module is internal only when the template declares an internal
                ' module and this module's Index equals the component's MinimumIndex.
                Dim platform = TryCast(DevicePlatform, IPPlatform)
                If (platform Is Nothing) Then
                    Return False
                End If
                Dim template = platform.DeviceTemplate
                If (template Is Nothing) Then
                    Return False
                End If

                Dim moduleComponent = template.GetComponent(GetType(ISmartSenseModuleComponent))
                If (moduleComponent Is Nothing) Then
                    Return False
                End If

                Dim internalModuleInfo = DirectCast(moduleComponent, ISmartSenseModuleComponent)
                Return internalModuleInfo.HasInternalModule AndAlso (Index = internalModuleInfo.MinimumIndex)

            End Get
        End Property
        Private ReadOnly Property InternalModelType As Integer
            Get
                ' Follows the same lookup chain as IsInternal and returns -1 when a link is
                ' missing; GetSupportedModelTypes compares this value with enum member keys.
                Dim platform = TryCast(DevicePlatform, IPPlatform)
                If (platform Is Nothing) Then
                    Return -1
                End If
                Dim template = platform.DeviceTemplate
                If (template Is Nothing) Then
                    Return -1
                End If

                Dim moduleComponent = template.GetComponent(GetType(ISmartSenseModuleComponent))
                If (moduleComponent Is Nothing) Then
                    Return -1
                End If
                Return DirectCast(moduleComponent, ISmartSenseModuleComponent).InternalModelType
            End Get
        End Property

#End Region

#Region "Custom export"

        <NonSerialized>
        Private m_CompilableDataXmlWrittingMonitor As New ConcurrentExecutionScopeMonitor
        Private ReadOnly Property CompilableDataXmlWrittingMonitor As ConcurrentExecutionScopeMonitor
            Get
                Return m_CompilableDataXmlWrittingMonitor
            End Get
        End Property
        Public ReadOnly Property IsComputingCompilableCrcData As Boolean Implements ISmartSenseCompilableCrcDataProvider.IsComputingCompilableCrcData
            Get
                ' Reports True for as long as GetCompilableCrcData has its scope open, including
                ' during the nested WriteToXmlNode call on this instance.
                Return CompilableDataXmlWrittingMonitor.CurrentlyWithinScope
            End Get
        End Property
        <NonSerialized>
        Private m_ConfigurationRevison As New Braretix.Shared.Configuration.RevisionCounter With {.AllowAutomaticReset = UInteger.MaxValue}
        Public ReadOnly Property ConfigurationRevison As Braretix.Shared.Configuration.RevisionCounter
            Get
                Return m_ConfigurationRevison
            End Get
        End Property
        Private ReadOnly Property ConfigurationRevisionNumber As UInteger Implements ISmartSenseCompilableCrcDataProvider.ConfigurationRevisionNumber
            Get
                Return ConfigurationRevison.Current
            End Get
        End Property
        ''' <summary>
        ''' Baseline CRC of the eleven compilation strings, recorded by UpdateCompilationResultCrc
        ''' and compared by CompilationResultCrcHasChanged.
        ''' </summary>
        Private m_CompilationResultCrc As UInteger

#End Region

#Region "SmartSense properties access"
        Public ReadOnly Property ValueManager As SmartSenseValueManager Implements ISmartSenseValueManagerProvider.ValueManager
            Get
                ' Returns Nothing when the manager has no common resource, so callers must check
                ' before using the value manager.
                Dim commonResource As SmartSenseCommonResource = SmartSenseCommonResource.GetSmartSenseCommonResource(Me.ResourceManager)
                If (commonResource Is Nothing) Then
                    Return Nothing
                Else
                    Return commonResource.ValueManager
                End If
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property EnumerationManager As SmartSenseEnumerationManager
            Get
                Dim commonResource As SmartSenseCommonResource = SmartSenseCommonResource.GetSmartSenseCommonResource(Me.ResourceManager)
                If (commonResource Is Nothing) Then
                    Return Nothing
                Else
                    Return commonResource.EnumerationManager
                End If
            End Get
        End Property

        ' I. Configuration related to the module.

        ''' <summary>
        ''' Determines if the specified input type is supported by this module.
        ''' </summary>
        Public Function SupportsInputType(ByVal inputType As SmartSenseInputType) As Boolean
            ' Support is decided only by the helper's list of input types for the current model
            ' type, not by which input resources currently exist.
            Return SmartSenseInputTypeHelper.GetSupportedSmartSenseInputTypes(Me.ModelType.Value).Contains(inputType)
        End Function
        ''' <summary>
        ''' Determines if the current module supports the provided internal value.
        ''' </summary>
        Public Function SupportsInternalValue(ByVal internalValue As SmartSenseInternalValues) As Boolean
            ' Finds the enum field of the current model type by name and looks for a
            ' SupportsSmartSenseInternalValueAttribute matching the value. Only a matching
            ' attribute with IsSupported False returns False; no matching attribute counts as
            ' supported.
            Dim modelTypeName As String = [Enum].GetName(GetType(SmartSenseModelType), CInt(Me.ModelType.Value))
            Dim attr As SupportsSmartSenseInternalValueAttribute = _
                DirectCast(GetType(SmartSenseModelType).GetField(modelTypeName).GetCustomAttributes(GetType(SupportsSmartSenseInternalValueAttribute), False).FirstOrDefault(Function(attribute) attribute.InternalValue = internalValue), _
                    SupportsSmartSenseInternalValueAttribute)
            If (attr IsNot Nothing) AndAlso Not (attr.IsSupported) Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Determines if the current module supports the provided system value.
        ''' </summary>
        Public Function SupportsSystemValue(ByVal systemValue As SmartSenseSystemValues) As Boolean
            ' Follows the same rule as SupportsInternalValue, applied to
            ' SupportsSmartSenseSystemValueAttribute: a value is unsupported only when a matching
            ' attribute explicitly says so.
            Dim modelTypeName As String = [Enum].GetName(GetType(SmartSenseModelType), CInt(Me.ModelType.Value))
            Dim attr As SupportsSmartSenseSystemValueAttribute = _
                DirectCast(GetType(SmartSenseModelType).GetField(modelTypeName).GetCustomAttributes(GetType(SupportsSmartSenseSystemValueAttribute), False).FirstOrDefault(Function(attribute) attribute.SystemValue = systemValue), _
                    SupportsSmartSenseSystemValueAttribute)
            If (attr IsNot Nothing) AndAlso Not (attr.IsSupported) Then
                Return False
            End If
            Return True
        End Function


        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            ' Copies only into another module; any other target type is left untouched. The
            ' target's validators are disabled, and its ModelType is flagged KeepDefaultOnClone
            ' while a model type it supports is chosen and the base copy runs. The Finally block
            ' restores both flags even if the copy throws.
            If (TypeOf resource Is SmartSenseModuleResource) Then
                Dim moduleToClone As SmartSenseModuleResource = CType(resource, SmartSenseModuleResource)
                Dim oldValidatorsEnabled As Boolean = moduleToClone.PropertyValidatorsEnabled
                Dim oldKeepDefaultOnClone As Boolean = moduleToClone.ModelType.KeepDefaultOnClone

                moduleToClone.PropertyValidatorsEnabled = False
                moduleToClone.ModelType.KeepDefaultOnClone = True
                Try
                    Dim compatibleModelType As SmartSenseModelType = Me.ModelType.Value
                    If (moduleToClone.TryGetCompatibleSupportedModelType(compatibleModelType)) Then
                        moduleToClone.ModelType.Value = compatibleModelType
                        moduleToClone.ModelType.Save()
                    End If
                    MyBase.CopyTo(moduleToClone)
                Finally
                    moduleToClone.ModelType.KeepDefaultOnClone = oldKeepDefaultOnClone
                    moduleToClone.PropertyValidatorsEnabled = oldValidatorsEnabled
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Returns True and leaves modelType unchanged when the type is already supported.
        ''' Otherwise it tries to replace modelType with a supported type that covers the same
        ''' inputs, and returns False, leaving modelType unchanged, when no supported type shares
        ''' any input.
        ''' </summary>
        Private Function TryGetCompatibleSupportedModelType(ByRef modelType As SmartSenseModelType) As Boolean
            Dim foundCompatibleModelType As Boolean = False
            Dim supportedModelTypes As Dictionary(Of SmartSenseModelType, String) = GetSupportedModelTypes()

            If (supportedModelTypes.ContainsKey(modelType)) Then
                ' The current model type is supported the compatibility criteria.
                foundCompatibleModelType = True
            Else
                Dim currentInputTypes As List(Of SmartSenseInputType) = SmartSenseInputTypeHelper.GetSupportedSmartSenseInputTypes(modelType)
                Dim supportedInputTypesCount As Dictionary(Of SmartSenseModelType, Integer) = New Dictionary(Of SmartSenseModelType, Integer)()

                ' The fallback mode is used in order to determine a supported model type with at least one supported input.
                ' A supported model being compatible with all the current supported inputs is returned in priority.

                For Each type As SmartSenseModelType In supportedModelTypes.Keys
                    Dim supportedInputTypes As List(Of SmartSenseInputType) = SmartSenseInputTypeHelper.GetSupportedSmartSenseInputTypes(type)
                    ' Counts how many of the original model's inputs each supported type also
                    ' offers. Example: with original inputs A and B, a type offering A scores 1
                    ' and a type offering A, B and C scores 2, which equals the original count and
                    ' ends the search.
                    supportedInputTypesCount(type) = supportedInputTypes.Where(Function(inputType) currentInputTypes.Contains(inputType)).Count

                    If (supportedInputTypesCount(type) = currentInputTypes.Count) Then
                        modelType = type
                        foundCompatibleModelType = True
                        Exit For
                    End If
                Next

                ' Fallback when no type covers all inputs. Example: original inputs A, B and D,
                ' type X offering A and type Y offering B and C both score 1; the stable
                ' descending sort keeps the first one enumerated, and it is used only if its score
                ' is above zero.
                If Not (foundCompatibleModelType) AndAlso (supportedInputTypesCount.Count > 0) Then
                    ' No model types have been found with the input type criteria.
                    ' We fallback to the supported model with the maximum of supported input types.
                    Dim type As SmartSenseModelType = supportedInputTypesCount.OrderByDescending(Function(kvp) kvp.Value).FirstOrDefault.Key
                    ' If no models remain, when rescaling from a base platform that has no inputs to an IP platform with at least one model having inputs (e.g. SS2 in => SS4-M1 out),
                    ' the count will be 0 and rescaling must then remain untouched.
                    If (supportedInputTypesCount(type) > 0) Then
                        modelType = type
                        foundCompatibleModelType = True
                    End If
                End If
            End If

            Return foundCompatibleModelType
        End Function

        ''' <summary>
        ''' Determines if a model type property change should be 
        ''' dealed with in this module.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            ' A change is handled only outside another handler, only when the root event really
            ' changed a value, and never while the resource is being deserialized.
            If (m_ManualChange) Then
                Return False
            ElseIf Not (e.RootEvent.ValueChanged) Then
                Return False
            ElseIf (Me.InDeserializationProcess) Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Set while a change handler runs, so any further property change on this module raised by
        ''' that handler is not routed to the handlers again.
        ''' </summary>
        Private m_ManualChange As Boolean
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            If e.RootEvent.ValueChanged Then
                ' The revision counter moves on every value change, including those skipped by
                ' ShouldHandleChange, so changes made during deserialization or inside a handler
                ' still count.
                ConfigurationRevison?.Increase()
            End If
            If (ShouldHandleChange(e)) Then
                m_ManualChange = True
                Try
                    ' Select Case True runs the first case whose condition holds. Properties are
                    ' compared by reference with the entries returned by the accessors, so at most
                    ' one handler runs per event.
                    Select Case (True)
                        Case (e.RootEvent.Property Is Configuration)
                            OnConfigurationChanged(e)
                        Case (e.RootEvent.Property Is ModelType)
                            OnModelTypeChanged(e)
                        Case (e.RootEvent.Property Is ObjectName)
                            OnObjectNameChanged(e)
                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If

            ' The base notification runs after the handlers, and whether or not a change was
            ' handled.
            MyBase.OnResourcePropertyChanged(e)
        End Sub
        Private Sub OnConfigurationChanged(e As ResourcePropertyChangedEventArgs)
            ' Moves the configuration relation from the resource with the old index to the one
            ' with the new index; either lookup may find nothing, and that step is then skipped.
            RemoveConfigurationResourceRelation(e.OldValue)
            AddConfigurationResourceRelation(e.NewValue)
        End Sub
        Private Sub OnModelTypeChanged(e As ResourcePropertyChangedEventArgs)
            ' A new model type can add or remove supported inputs, so the inputs are rebuilt and
            ' the offsets' operational states are recomputed; ranges and units are not touched
            ' here.
            CreateInputResources()
            UpdateOperationalStates()
        End Sub
        Private Sub OnObjectNameChanged(e As ResourcePropertyChangedEventArgs)
            ' Passes the old and new module names as prefixes, so inputs whose names still begin
            ' with the old module name follow the rename.
            TryAutoRenameInputResourceNamePrefix(CStr(e.OldValue), CStr(e.NewValue))
        End Sub

        ' II. Properties driving other resources's behavior.

        Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)

            ' Only the temperature offset depends on the measurement system, because lux and
            ' percentage offsets have no imperial counterpart here.
            Me.SensorTemperatureOffset.SetBaseUnits(GetSensorTemperatureOffsetUnit(newSystem))

            UpdateResourceDrivenUsers()
        End Sub
        Private Function GetSensorTemperatureOffsetUnit() As Unit
            ' Without a project the default value of the MeasurementSystem enumeration is passed
            ' on to the overload below.
            Dim newSystem As MeasurementSystem = Nothing
            If (Project IsNot Nothing) Then
                newSystem = Project.MeasurementSystem
            End If
            Return GetSensorTemperatureOffsetUnit(newSystem)
        End Function
        Private Function GetSensorTemperatureOffsetUnit(ByVal system As MeasurementSystem) As Unit
            ' Imperial selects the Fahrenheit difference unit; any other system keeps the Celsius
            ' difference.
            Dim sensorTempUnit As EngineeringUnits = EngineeringUnits.DegreeCelsiusDifference
            If (system = MeasurementSystem.Imperial) Then
                sensorTempUnit = EngineeringUnits.DegreeFahrenheitDifference
            End If
            Return UnitsManager.GetUnit(sensorTempUnit)
        End Function

#End Region

#Region "Configuration attributes update"

        ''' <summary>
        ''' Overridable entry point that recomputes operational states first and then ranges and
        ''' units; it is called once from InternalSetupResource.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAttributes()
            UpdateOperationalStates()
            UpdateConfigurationUnitsAndRanges()
        End Sub

#Region "Configuration operational states"
        Private Sub UpdateOperationalStates()
            UpdateMacAddressOperationalState()
            UpdateSensorTemperatureOffsetOperationalState()
            UpdateLuxOffsetOperationalState()
            UpdateSensorHumidityOffsetOperationalState()
        End Sub

        Private Sub UpdateConfigurationUnitsAndRanges()
            UpdateMacAddressRange()
            UpdateSensorTemperatureOffsetUnitAndRange()
        End Sub
        Private Sub UpdateMacAddressOperationalState()
            ' The internal module's subnet ID is shown as not operational; any other module can
            ' edit it.
            If (IsInternal) Then
                Me.MacAddress.AddAttribute(New OperationalAttribute(False, PropertyOperationState.NotLicensedInDemoOrSS1Version))
            Else
                Me.MacAddress.AddAttribute(New OperationalAttribute(True))
            End If
        End Sub
        Private Sub UpdateSensorTemperatureOffsetOperationalState()
            ' Each offset is made operational or not depending on whether the current model
            ' supports the matching input type; the three methods below differ only in the input
            ' type and the property.
            If (Me.SupportsInputType(SmartSenseInputType.SpaceTemp)) Then
                Me.SensorTemperatureOffset.AddAttribute(New OperationalAttribute(True))
            Else
                Me.SensorTemperatureOffset.AddAttribute(New OperationalAttribute(False, PropertyOperationState.NotLicensedInDemoOrSS1Version))
            End If
        End Sub
        Private Sub UpdateLuxOffsetOperationalState()
            If (Me.SupportsInputType(SmartSenseInputType.LuxLevel)) Then
                Me.LuxOffset.AddAttribute(New OperationalAttribute(True))
            Else
                Me.LuxOffset.AddAttribute(New OperationalAttribute(False, PropertyOperationState.NotLicensedInDemoOrSS1Version))
            End If
        End Sub
        Private Sub UpdateSensorHumidityOffsetOperationalState()
            If (Me.SupportsInputType(SmartSenseInputType.Humidity)) Then
                Me.SensorHumidityOffset.AddAttribute(New OperationalAttribute(True))
            Else
                Me.SensorHumidityOffset.AddAttribute(New OperationalAttribute(False, PropertyOperationState.NotLicensedInDemoOrSS1Version))
            End If
        End Sub

#End Region

#Region "Configuration ranges"

        Private Sub UpdateMacAddressRange()
            If (IsInternal) Then
                ' The internal module may only use subnet 0, while other modules use 1 to 10,
                ' matching the static Range attribute on MacAddress.
                Me.MacAddress.AddAttribute(New RangeAttribute(0, 0))
            Else
                Me.MacAddress.AddAttribute(New RangeAttribute(1, 10))
            End If
        End Sub

        Private Sub UpdateSensorTemperatureOffsetUnitAndRange()
            Dim sensorTempUnit As Unit = GetSensorTemperatureOffsetUnit()
            Me.SensorTemperatureOffset.SetBaseUnits(sensorTempUnit)
        End Sub

#End Region

#End Region

#Region "Inputs behaviour"

        Public Function GetInputResources() As List(Of SmartSenseObjectResource)
            ' Lists the resources at the far end of this module's relations whose target is an
            ' input resource, casting each target to SmartSenseObjectResource.
            Return Me.ResourceManager.GetRelationsAsSource(Me, GetType(SmartSenseObjectResource)).Select(Function(r) DirectCast(r.ToResource, SmartSenseObjectResource)).ToList
        End Function
        ''' <summary>
        ''' The module's inputs belong to it: they are deleted with it.
        ''' </summary>
        Public Overrides Sub Delete()
            ' The inputs are collected before the base deletion runs; with no ResourceManager an
            ' empty list is used and only the module itself is deleted.
            Dim inputResources As List(Of SmartSenseObjectResource) = If(Me.ResourceManager Is Nothing, New List(Of SmartSenseObjectResource), GetInputResources())
            MyBase.Delete()
            inputResources.ForEach(Sub(inputResource) inputResource.Delete())
        End Sub
        Public Function GetInputResource(ByVal type As SmartSenseInputType, ByVal autoCreate As Boolean) As SmartSenseObjectResource
            ' Returns the existing input of that type first. A new one is created only when
            ' autoCreate is set and the model supports the type; in every other case the result is
            ' Nothing.
            Dim inputResource As SmartSenseObjectResource = Me.GetInputResources.FirstOrDefault(Function(r) (r.InputType.Value = type))
            If (inputResource IsNot Nothing) Then
                Return inputResource
            ElseIf (autoCreate) Then
                If (SupportsInputType(type)) Then
                    Return CreateInputResource(type)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Function

        Protected Overridable Function CreateInputResource(ByVal type As SmartSenseInputType) As SmartSenseObjectResource

            ' Each input gets a fixed index from the module's index and the input type's value.
            ' Example: module index 2 and a type whose value is 3 give 9000 + 30 + 3 = 9033.
            Dim inputResource As SmartSenseObjectResource = CType(Me.ResourceManager.CreateInactiveResource(GetType(SmartSenseObjectResource), 9000 + ((Me.Index + 1) * 10) + CInt(type)), SmartSenseObjectResource)
            inputResource.ObjectName.Value = GetDefaultNameToDisplay() & " " & EnumTools.GetEnumMemberDescription(GetType(SmartSenseInputType), type)
            inputResource.InputType.Value = type
            ' Adding the Strong relation triggers NotifyRelationAdded, which corrects the index
            ' and, outside deserialization, replaces the name set above with the input's own
            ' default name.
            Me.ResourceManager.AddRelation(Me, inputResource, ResourceRelationshipType.Strong)
            inputResource.Save()

            Return inputResource
        End Function

        Private Sub CreateInputResources()
            ' Walks every input type value so the inputs match the current model exactly: missing
            ' supported inputs are created and inputs the model no longer supports are deleted.
            For Each inputType As SmartSenseInputType In [Enum].GetValues(GetType(SmartSenseInputType))
                If (SupportsInputType(inputType)) Then
                    GetInputResource(inputType, True)
                Else
                    Dim inputResource As SmartSenseObjectResource = GetInputResource(inputType, False)
                    If (inputResource IsNot Nothing) Then
                        inputResource.Delete()
                    End If
                End If
            Next
        End Sub
        Private Function TryAutoRenameInputResourceNamePrefix(ByVal oldPrefix As String, ByVal newPrefix As String) As Boolean
            Dim anyRenaming As Boolean = False
            For Each inputType As SmartSenseInputType In [Enum].GetValues(GetType(SmartSenseInputType))
                Dim inputResource As SmartSenseObjectResource = GetInputResource(inputType, False)
                If (inputResource IsNot Nothing) Then
                    ' Example: with old prefix Kitchen and new prefix Lobby, an input named
                    ' Kitchen Humidity becomes Lobby Humidity; inputs whose names no longer start
                    ' with the old prefix keep them.
                    If (inputResource.ObjectName.Value.StartsWith(oldPrefix)) Then
                        inputResource.ObjectName.Value = String.Concat(newPrefix, inputResource.ObjectName.Value.Remove(0, oldPrefix.Length))
                        anyRenaming = True
                    End If
                End If
            Next
            Return anyRenaming
        End Function
        Private Sub UpdateInputResourceIndexes(moduleIndex As Integer)
            For Each inputResource As SmartSenseObjectResource In GetInputResources()
                UpdateInputResourceIndex(moduleIndex, inputResource)
            Next
        End Sub
        Private Sub UpdateInputResourceIndex(moduleIndex As Integer, resource As SmartSenseObjectResource)
            ' Uses the same formula as CreateInputResource, and calls ChangeResourceIndex only
            ' when the index differs, so repeated calls with an unchanged module index do nothing.
            Dim expectedIndex As Integer = 9000 + ((moduleIndex + 1) * 10) + CInt(resource.InputType.Value)
            If (resource.Index <> expectedIndex) Then
                Me.ResourceManager.ChangeResourceIndex(resource, expectedIndex, False)
            End If
        End Sub
#End Region

#Region "Module type behaviour"

        Public Function SupportsModelType(ByVal modelType As SmartSenseModelType) As Boolean
            ' Uses the same filtered list that drives the model choices and
            ' TryGetCompatibleSupportedModelType.
            Return GetSupportedModelTypes.ContainsKey(modelType)
        End Function
        Protected Function OnQuerySmartSenseModelType() As List(Of PropertyEnumMember)
            ' Turns the supported model types into enum members of integer value and description,
            ' so an internal module is offered at most one model.
            Dim result As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
            For Each modelType As KeyValuePair(Of SmartSenseModelType, String) In Me.GetSupportedModelTypes
                result.Add(New PropertyEnumMember(CInt(modelType.Key), modelType.Value))
            Next

            Return result
        End Function

        Private Function GetSupportedModelTypes() As Dictionary(Of SmartSenseModelType, String)
            ' Maps each enum member that has a description to that description. A member counts as
            ' internal when its first SupportsSmartSenseInternalModuleAttribute says IsSupported.
            Dim [result] As Dictionary(Of SmartSenseModelType, String) = New Dictionary(Of SmartSenseModelType, String)
            Dim isInternalModule As Boolean = IsInternal
            For Each member As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(GetType(SmartSenseModelType))
                Dim isMemberInternal As Boolean = False
                Dim attrs As SupportsSmartSenseInternalModuleAttribute() = EnumTools.GetEnumMemberAttributes(Of SupportsSmartSenseInternalModuleAttribute)(GetType(SmartSenseModelType), member.Key)
                If attrs.Count > 0 AndAlso attrs(0).IsSupported Then
                    isMemberInternal = True
                End If

                If (isInternalModule) Then
                    ' For the internal module only the internal member equal to the template's
                    ' InternalModelType is kept, and the loop stops there. Other modules get every
                    ' non-internal member.
                    If (isMemberInternal) AndAlso (member.Key = Me.InternalModelType) Then
                        [result](CType(member.Key, SmartSenseModelType)) = member.Value
                        Exit For
                    End If
                Else
                    If Not (isMemberInternal) Then
                        [result](CType(member.Key, SmartSenseModelType)) = member.Value
                    End If
                End If
            Next

            Return [result]
        End Function

#End Region

#Region "Configuration dataprovider"
        Public Function GetConfigurationResource() As SmartSenseConfigurationResource
            ' Resolves the configuration resource whose Index equals the Configuration property,
            ' or Nothing when Configuration is still -1 or points to a resource that no longer
            ' exists.
            Return ResourceManager.GetResources(GetType(SmartSenseConfigurationResource), True).FirstOrDefault(Function(r) (r.Index = Configuration.Value))
        End Function
        Public Function GetConfigurationResource(Of T As SmartSenseConfigurationResource)() As T
            ' Returns Nothing both when no configuration is found and when the one found is not of
            ' type T.
            Return TryCast(GetConfigurationResource(), T)
        End Function
        Private Function GetFirstOrDefaultConfigurationResource() As SmartSenseConfigurationResource
            If (ResourceManager Is Nothing) Then
                Return Nothing
            End If

            ' Takes the first configuration the manager returns; when there are none, the
            ' platform's default configuration type is created instead.
            Dim config As List(Of SmartSenseConfigurationResource) = ResourceManager.GetResources(Of SmartSenseConfigurationResource)(True)
            If (config.Count > 0) Then
                Return config(0)
            Else
                Return CreateDefaultConfigurationResource()
            End If
        End Function
        Private Function CreateDefaultConfigurationResource() As SmartSenseConfigurationResource
            If (DevicePlatform Is Nothing) Then
                Return Nothing
            End If

            ' Creates a resource of the first configuration type on the platform whose
            ' SmartSenseDefaultConfigurationResourceAttribute has IsDefault set; when no such type
            ' exists, Nothing is returned and the module keeps Configuration at -1.
            For Each resourceType As Type In DevicePlatform.GetAllResourceTypes
                If GetType(SmartSenseConfigurationResource).IsAssignableFrom(resourceType) Then
                    Dim defaultAttributes As Attribute() = resourceType.GetCustomAttributes(GetType(SmartSenseDefaultConfigurationResourceAttribute), True)
                    If (defaultAttributes.Count > 0) AndAlso (CType(defaultAttributes(0), SmartSenseDefaultConfigurationResourceAttribute).IsDefault) Then
                        Return CType(ResourceManager.CreateNextResource(resourceType, Nothing, String.Empty, True, 0, 0), SmartSenseConfigurationResource)
                    End If
                End If
            Next

            Return Nothing
        End Function
        Private Sub AddConfigurationResourceRelation(ByVal index As Integer)
            ' Adds a relation of type None to the configuration with the given index; nothing
            ' happens without a manager or without a matching configuration.
            If (Me.ResourceManager Is Nothing) Then
                Return
            End If

            Dim config As SmartSenseConfigurationResource = GetConfigurationResource(index)
            If (config IsNot Nothing) Then
                Me.ResourceManager.AddRelation(Me, config, ResourceRelationshipType.None)
            End If
        End Sub
        Private Sub RemoveConfigurationResourceRelation(ByVal index As Integer)
            ' Removes the relation to the configuration with the given index, with the same early
            ' exits as AddConfigurationResourceRelation.
            If (Me.ResourceManager Is Nothing) Then
                Return
            End If

            Dim config As SmartSenseConfigurationResource = GetConfigurationResource(index)
            If (config IsNot Nothing) Then
                Me.ResourceManager.RemoveRelation(Me, config)
            End If
        End Sub
        Private Function GetConfigurationResource(ByVal index As Integer) As SmartSenseConfigurationResource
            If (Me.ResourceManager Is Nothing) Then
                Return Nothing
            End If

            ' Linear search by Index over every configuration resource; the first match wins.
            For Each config As SmartSenseConfigurationResource In Me.ResourceManager.GetResources(GetType(SmartSenseConfigurationResource), True)
                If (config.Index = index) Then
                    Return config
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Offers every configuration resource as an index and name pair; without a manager the
        ''' list is empty.
        ''' </summary>
        Protected Function OnQuerySmartSenseConfiguration(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim result As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)

            If (Me.ResourceManager Is Nothing) Then
                Return result
            End If

            For Each res As SmartSenseConfigurationResource In Me.ResourceManager.GetResources(GetType(SmartSenseConfigurationResource), True)
                result.Add(New PropertyEnumMember(res.Index, res.Name))
            Next

            Return result
        End Function
#End Region

#Region "Enumerations usage"
        Private Function GetUsedEnumerations() As List(Of CustomEnumerations.Enumeration) Implements CustomEnumerations.IEnumerationsUser.GetUsedEnumerations
            ' Reports the enumerations used by the linked configuration resource, or an empty list
            ' when Configuration points to none.
            Dim result = New List(Of CustomEnumerations.Enumeration)

            Dim configRes As CustomEnumerations.IEnumerationsUser = GetConfigurationResource()
            If (configRes IsNot Nothing) Then
                result.AddRange(configRes.GetUsedEnumerations())
            End If

            Return result
        End Function
#End Region

        Protected Overrides Sub NotifyRelationAdded(ByVal relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)

            ' Only relations whose target is an input resource get extra handling; other relation
            ' types only reach the base notification.
            Select Case (True)
                Case (TypeOf relation.ToResource Is SmartSenseObjectResource)
                    OnInputRelationAdded(CType(relation.ToResource, SmartSenseObjectResource))
            End Select
        End Sub
        Private Sub OnInputRelationAdded(inputResource As SmartSenseObjectResource)
            ' The index correction runs even during deserialization, while the renaming is skipped
            ' there so that imported input names are kept.
            UpdateInputResourceIndex(Me.Index, inputResource)

            ' Just after adding a relation with the Input inactive resource, give 
            ' the Input its default name. This is done here in order to limit
            ' the number of default name fixes after a project import.
            If Not (Me.InDeserializationProcess) Then
                inputResource.Name = inputResource.GetDefaultNameToDisplay()
            End If
        End Sub

        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)

            ' After a renumber each owned input is moved to the index derived from the new module
            ' index; for example, module index 0 to 1 moves an input from 9013 to 9023.
            UpdateInputResourceIndexes(newIndex)
        End Sub

#Region "Validation"

        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            Dim commonResource As SmartSenseCommonResource = SmartSenseCommonResource.GetSmartSenseCommonResource(Me.ResourceManager)
            Dim compilationManager As SmartSenseConfigurationCompilationManager = commonResource.ConfigurationCompilationManager
            ' Compiles the configuration first when it is needed, but not when validation already
            ' runs inside a compilation scope, so compilation is not started again from within
            ' itself.
            If (compilationManager IsNot Nothing) AndAlso Not (SmartSenseConfigurationCompiler.CurrentlyWithinCompilationScope) Then
                compilationManager.CompileConfigurationIfNeeded()
            End If

            MyBase.ValidateConfiguration(platform)

            ' A duplicate subnet ID is reported as an error-severity
            ' InvalidConfigurationException, whose message uses the property's display name.
            If (IsMacAddressAlreadyInUse) Then
                Throw New InvalidConfigurationException(String.Format("More than one BLE Room Device share the same {0}.", MacAddress.DisplayName), Nothing, Braretix.Gpl.Model.Compilation.ErrorSeverity.Error)
            End If

            ValidateNamesConflict(platform)
        End Sub
        Public Function IsMacAddressAlreadyInUse() As Boolean
            ' Compares against every other module from the manager, excluding this instance by
            ' reference, and returns True as soon as any of them has the same value.
            Dim bldgs As List(Of SmartSenseModuleResource) = Me.ResourceManager.GetResources(Of SmartSenseModuleResource)(True).FindAll(Function(res As SmartSenseModuleResource) Not (res Is Me))
            Dim sameMacAddressBldg As SmartSenseModuleResource = bldgs.OrderBy(Function(res As SmartSenseModuleResource) res.MacAddress.Value).FirstOrDefault(Function(otherModule As SmartSenseModuleResource) otherModule.MacAddress.Value = Me.MacAddress.Value)
            Return (Not sameMacAddressBldg Is Nothing)
        End Function

        Private Sub ValidateNamesConflict(platform As Platforms.Platform)
            ' Duplicate port names are checked by a surrogate instance of the module block created
            ' for the given platform, which receives this resource to inspect.
            Dim surrogateBuilding As SmartSenseModule = Platforms.Platform.CreateSurrogateInstance(Of SmartSenseModule)(platform)
            surrogateBuilding.ValidateDuplicatePortNames(Me)
        End Sub

#End Region

#Region "Compilation helper methods"

        Public Function GetCompilableCrcData() As String Implements ISmartSenseCompilableCrcDataProvider.GetCompilableCrcData
            ' The Using block keeps the monitor's scope open while this resource writes itself
            ' into a fresh XmlDocument, and closes it even if writing throws.
            Using scope As New ConcurrentExecutionScope(CompilableDataXmlWrittingMonitor)
                Dim doc As XmlDocument = New XmlDocument
                ObjectXmlHelper.WriteToXmlNode(Me, doc)
                Return doc.InnerXml
            End Using
        End Function

#Region "Compilation import"


        Public Sub ReadFromCompilationOutput(compilationOutput As SmartSenseConfigurationCompilationOutput)
            Dim configurationParameters As String = String.Empty
            Dim systemRegisters As String = String.Empty
            Dim definitions As String = String.Empty
            Dim languages As String = String.Empty
            Dim customImages As String = String.Empty
            Dim values As String = String.Empty
            Dim valueRegisters As String = String.Empty
            Dim groups As String = String.Empty
            Dim actions As String = String.Empty
            Dim layouts As String = String.Empty
            Dim blebexProfile As String = String.Empty

            ' When the compilation output has no entry for this module, all eleven strings stay
            ' empty and are still written below, which clears the previous results.
            Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationOutput.ModuleOutputs.GetModuleCompilationOutput(Me)
            If (moduleOutput IsNot Nothing) Then
                configurationParameters = Me.GetCompilationConfigurationParametersData()
                systemRegisters = GetCompilationSystemRegistersData(moduleOutput)
                definitions = GetCompilationDefinitionsData(moduleOutput)
                languages = GetCompilationLanguagesData(moduleOutput)
                customImages = GetCompilationCustomImagesData(moduleOutput)
                values = GetCompilationValuesData(moduleOutput)
                valueRegisters = GetCompilationValueRegistersData(moduleOutput)
                groups = GetCompilationGroupDefinitionsData(moduleOutput)
                actions = GetCompilationCustomActionsData(moduleOutput)
                layouts = GetCompilationLayoutsData(moduleOutput)
                blebexProfile = GetCompilationBLEProfilesData(moduleOutput)
            End If

            ' These assignments change the compiled strings without touching the baseline CRC, so
            ' HasChanged reports a change until Save or Cancel records the new CRC.
            Me.CompilationConfigurationParametersData.Value = configurationParameters
            Me.CompilationSystemRegistersData.Value = systemRegisters
            Me.CompilationDefinitionsData.Value = definitions
            Me.CompilationLanguagesData.Value = languages
            Me.CompilationCustomImagesData.Value = customImages
            Me.CompilationValuesData.Value = values
            Me.CompilationValueRegistersData.Value = valueRegisters
            Me.CompilationGroupDefinitionsData.Value = groups
            Me.CompilationCustomActionsData.Value = actions
            Me.CompilationLayoutsData.Value = layouts
            Me.CompilationBLEProfileData.Value = blebexProfile
        End Sub

        Private Function GetCompilationConfigurationParametersData() As String
            ' Unlike the other parts, the configuration parameters come from this resource's own
            ' writer: the measurement system, the timeouts and the default language are written
            ' into one document and returned as indented XML.
            Dim doc As New XmlDocument
            Dim writer As SmartSenseModuleResourceXmlWriter = Me.CreateWriter(Of SmartSenseModuleResourceXmlWriter)(Nothing)
            writer.WriteMeasurementSystemToXmlNode(doc)
            writer.WriteTimeoutsToXmlNode(doc)
            writer.WriteDefaultLanguageToXmlNode(doc)
            Return XmlTools.WriteIndentedXml(doc)
        End Function
        Private Function GetCompilationSystemRegistersData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Dim doc = New XmlDocument()
            Dim writer As SmartSenseModuleResourceXmlWriter = Me.CreateWriter(Of SmartSenseModuleResourceXmlWriter)(Nothing)
            writer.WriteSystemRegistersToXmlNode(doc, moduleOutput)
            Return XmlTools.WriteIndentedXml(doc)
        End Function
        Private Function GetCompilationDefinitionsData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Return ObjectXmlHelper.WriteToXml(moduleOutput.Definitions)
        End Function
        Private Function GetCompilationLanguagesData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            ' The language collection is written without the language file and without its CRC.
            Dim writer As SmartSenseCompilationLanguageCollectionXmlWriter = moduleOutput.Languages.CreateWriter(Of SmartSenseCompilationLanguageCollectionXmlWriter)(Nothing)
            writer.XmlIncludeLanguageFile = False
            writer.XmlIncludeLanguageFileCrc = False
            Return writer.WriteToXml
        End Function
        Private Function GetCompilationCustomImagesData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Return ObjectXmlHelper.WriteToXml(moduleOutput.CustomImages)
        End Function
        Private Function GetCompilationValuesData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Return ObjectXmlHelper.WriteToXml(moduleOutput.Values)
        End Function
        Private Function GetCompilationValueRegistersData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Return ObjectXmlHelper.WriteToXml(moduleOutput.ValueRegisters)
        End Function
        Private Function GetCompilationGroupDefinitionsData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Return ObjectXmlHelper.WriteToXml(moduleOutput.GroupDefinitions)
        End Function
        Private Function GetCompilationCustomActionsData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Return ObjectXmlHelper.WriteToXml(moduleOutput.CustomActions)
        End Function
        Private Function GetCompilationLayoutsData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Return ObjectXmlHelper.WriteToXml(moduleOutput.Layouts)
        End Function

        Private Function GetCompilationBLEProfilesData(moduleOutput As SmartSenseModuleCompilationOutput) As String
            Return ObjectXmlHelper.WriteToXml(moduleOutput.BLEProfiles)
        End Function
#End Region

#Region "Compilation crc"

        Private Function ComputeCompilationResultCrc() As UInteger
            Dim builder As System.Text.StringBuilder = New System.Text.StringBuilder
            builder.AppendLine(Me.CompilationConfigurationParametersData.Value)
            builder.AppendLine(Me.CompilationSystemRegistersData.Value)
            builder.AppendLine(Me.CompilationDefinitionsData.Value)
            builder.AppendLine(Me.CompilationLanguagesData.Value)
            builder.AppendLine(Me.CompilationCustomImagesData.Value)
            builder.AppendLine(Me.CompilationValuesData.Value)
            builder.AppendLine(Me.CompilationValueRegistersData.Value)
            builder.AppendLine(Me.CompilationGroupDefinitionsData.Value)
            builder.AppendLine(Me.CompilationCustomActionsData.Value)
            builder.AppendLine(Me.CompilationLayoutsData.Value)
            builder.AppendLine(Me.CompilationBLEProfileData.Value)

            ' Each string is followed by a line break before hashing, so the same text shifted
            ' from one field to the next still produces a different byte sequence, which is hashed
            ' as UTF-8 with CRC32.
            Dim data() = System.Text.Encoding.UTF8.GetBytes(builder.ToString)
            Dim crc As CRC32 = New CRC32
            Return BinaryConverter.ToUInt32(crc.ComputeHash(data))
        End Function
        Private Sub UpdateCompilationResultCrc()
            m_CompilationResultCrc = ComputeCompilationResultCrc()
        End Sub
        Private Function CompilationResultCrcHasChanged() As Boolean
            ' Recomputes the CRC on each call instead of tracking edits, so any path that changes
            ' a compilation string is detected.
            Return m_CompilationResultCrc <> ComputeCompilationResultCrc()
        End Function

#End Region

#End Region

#Region "Insertion strategy"

        Public Function InsertIntoProject(placeHolderInsertHelper As CodeLibrary.CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            ' Insertion into another project is handed to SmartSenseModuleResourceInsertHelper,
            ' which receives this module, the preferred index and whether to override the
            ' configuration.
            Dim insertHelper As SmartSenseModuleResourceInsertHelper = New SmartSenseModuleResourceInsertHelper(placeHolderInsertHelper, prj)
            Return insertHelper.InsertModule(Me, preferredIndex, overrideConfiguration)
        End Function

#End Region

        Protected Overrides Sub CopyRelationsTo(resource As ConfigurableResource)
            ' Since a Smart Sense Inputs are inactive resources, CopyRelations
            ' only based on index shall not be called. The base CopyRelationsTo implementation
            ' is then overriden here in order to preserve the commmon behaviour without copying the inputs.
            For Each inputRelation As ResourceRelationship In GetRelationsAsSource(GetType(SmartSenseObjectResource))
                Dim inputType As SmartSenseInputType = DirectCast(inputRelation.ToResource, SmartSenseObjectResource).InputType.Value
                Dim newInputResource As ConfigurableResource = Nothing
                For Each newInputRelation As ResourceRelationship In DirectCast(resource, ResourceUsageInfo).GetRelationsAsSource(GetType(SmartSenseObjectResource))
                    If (DirectCast(newInputRelation.ToResource, SmartSenseObjectResource).InputType.Value = inputType) Then
                        newInputResource = DirectCast(newInputRelation.ToResource, ConfigurableResource)
                        Exit For
                    End If
                Next

                If (newInputResource IsNot Nothing) Then
                    DirectCast(inputRelation.ToResource, ConfigurableResource).CopyTo(newInputResource)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Empty on purpose: nothing is configured on the device for this resource's relations.
        ''' </summary>
        Public Overrides Sub ConfigureDeviceForRelations(platform As Platforms.Platform)
            ' Do not write to device.
        End Sub
    End Class
End Namespace
