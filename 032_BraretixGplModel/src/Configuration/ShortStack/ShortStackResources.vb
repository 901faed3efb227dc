' Models a ComSensor module resource on a ShortStack device, together with the records that bind
' the module's registers to other ShortStack resources. The module resource registers its own
' properties, creates and associates a SmartVueResource when it is set up, and loads its binding
' list from BindingsXml through that config's scene manager. On save it cleans the list and writes
' it back into BindingsXml, and any change to BindingsXml reloads the list. Validation checks that
' the MAC address is unique, validates the config, and checks that every binding still resolves to
' an active resource. SmartVueBindingInfo stores a register and a packed 32-bit object identifier,
' and turns that identifier into a resource and a display name.
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data
Imports Braretix.Network.Services.Lon.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Compilation
Imports System.Xml
Imports Braretix.Gpl.Model.Exceptions.Platforms.ShortStack
Imports System.Reflection
Imports Braretix.Common.Xml
Imports Braretix.Gpl.Model.Exceptions
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Context
Imports System.Text
Imports Braretix.Gpl.Model.ConfigurableProperties.ShortStack
Imports Braretix.Gpl.Model.Events
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports System.Linq

Namespace Configuration.ShortStack


#Region " SmartVule "

    ''' <summary>
    ''' The Description value is read back by reflection with inherit set to False and index (0). A
    ''' subclass therefore needs its own Description attribute, because that text prefixes every
    ''' default input name.
    ''' </summary>
    <Serializable()> _
    <Description("ComSensor")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <Common.ResourceConfigurationInfo("SmartVueModule")> _
    <PointTypeId(15)> _
    Public Class ShortStackSmartVueModuleResource : Inherits ShortStackResource : Implements ISynchronizationManagerResource, ICommonResourceAssociation


        ''' <summary>
        ''' Returns the first resource this one is the source of a relation to, or Nothing when
        ''' there are none. The association is only added in InternalSetupResource, so callers such
        ''' as UpdateRegisterBindings and Delete check for Nothing.
        ''' </summary>
        Public Shadows ReadOnly Property Config As SmartVueResource
            Get
                Dim assocList = GetRelationsAsSource()
                If assocList.Count = 0 Then Return Nothing
                Return assocList(0).ToResource
            End Get
        End Property

        ''' <summary>
        ''' Property lookups are by name string and must match the names added in
        ''' InitializeProperties.
        ''' </summary>
        Public Shadows ReadOnly Property ModelType As ScalarProperty
            Get
                Return Properties("ModelType")
            End Get
        End Property

        Public Shadows ReadOnly Property MacAddress As ScalarProperty
            Get
                Return Properties("MacAddress")
            End Get
        End Property

        ''' <summary>
        ''' Not serialized. It is rebuilt from BindingsXml, which is serialized, in
        ''' InternalSetupResource and whenever BindingsXml changes. The initializer keeps it
        ''' non-null until the loader replaces it.
        ''' </summary>
        <NonSerialized()> _
        Private m_RegisterBindings As List(Of SmartVueBindingInfo) = New List(Of SmartVueBindingInfo)

        Public ReadOnly Property RegisterBindings As List(Of SmartVueBindingInfo)
            Get
                Return m_RegisterBindings
            End Get
        End Property

        Public ReadOnly Property BindingsXml As StringProperty
            Get
                Return Properties("BindingsXml")
            End Get
        End Property

        Public ReadOnly Property SpaceTempInputName As StringProperty
            Get
                Return Properties("SpaceTempInputName")
            End Get
        End Property

        Public ReadOnly Property HumidityInputName As StringProperty
            Get
                Return Properties("HumidityInputName")
            End Get
        End Property

        Public ReadOnly Property CO2InputName As StringProperty
            Get
                Return Properties("CO2InputName")
            End Get
        End Property

        Public ReadOnly Property MotionInputName As StringProperty
            Get
                Return Properties("MotionInputName")
            End Get
        End Property

        Protected Overrides ReadOnly Property ManageRelationsFirst As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Each access calls GetCommonResource again, so the common resource is looked up anew
        ''' rather than cached.
        ''' </summary>
        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovMinSendTime
            End Get
        End Property

        Public ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovPeriod
            End Get
        End Property

        Public ReadOnly Property OutputVariableName As String
            Get
                Return GetCommonResource().GetCommonVariableName()
            End Get
        End Property

        Public ReadOnly Property OutputVariableFormat As String
            Get
                Return GetCommonResource().GetCommonVariableFormat()
            End Get
        End Property

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor used by the binary serialization pattern that the
        ''' Serializable attribute enables.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub


        ''' <summary>
        ''' Base properties come first, then the seven module properties, then defaults derived from
        ''' Index.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            Me.Properties.Add(New ScalarProperty(Me, "ModelType", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New ScalarProperty(Me, "MacAddress", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New StringProperty(Me, "BindingsXml"))
            Me.Properties.Add(New StringProperty(Me, "SpaceTempInputName", 32))
            Me.Properties.Add(New StringProperty(Me, "HumidityInputName", 32))
            Me.Properties.Add(New StringProperty(Me, "CO2InputName", 32))
            Me.Properties.Add(New StringProperty(Me, "MotionInputName", 32))

            Dim selfDescriptionAttributes = Me.GetType.GetCustomAttributes(GetType(DescriptionAttribute), False)
            ' Example: a Description of "ComSensor" and Index 2 give "ComSensor 3 Temp",
            ' "ComSensor 3 Humid" and so on. CopyTo and UpdateObjectName later recognise names
            ' that still follow this pattern.
            Dim selfDes As DescriptionAttribute = selfDescriptionAttributes(0)

            Me.SpaceTempInputName.Value = String.Format("{0} {1} Temp", selfDes.Description, Me.Index + 1)
            Me.HumidityInputName.Value = String.Format("{0} {1} Humid", selfDes.Description, Me.Index + 1)
            Me.CO2InputName.Value = String.Format("{0} {1} CO2", selfDes.Description, Me.Index + 1)
            Me.MotionInputName.Value = String.Format("{0} {1} Motion", selfDes.Description, Me.Index + 1)
            ' Index -1 gets MAC address 255, the same value SetupSynchronizationManagerResource
            ' assigns. Any other index maps to Index + 1, so index 0 gets address 1.
            If Me.Index = -1 Then
                Me.MacAddress.Value = 255
            Else
                Me.MacAddress.Value = Me.Index + 1
            End If
            Me.MacAddress.KeepDefaultOnClone = True

            Me.BindingsXml.Encoding = CharacterEncoding.UTF8

            ' Register in the generic properties.
            Me.ModelType.ResourceDrivenUserTrigger = True ' Everytime the type changes, lets update all resource-driven objects

            ' Ignore in BinaryStream properties
            Me.ModelType.IncludeInBinaryStream = False
            ' Of the properties added here, only MacAddress remains in the binary stream. The
            ' type, the bindings XML and the four names are excluded.
            Me.BindingsXml.IncludeInBinaryStream = False

            Me.SpaceTempInputName.IncludeInBinaryStream = False
            Me.HumidityInputName.IncludeInBinaryStream = False
            Me.CO2InputName.IncludeInBinaryStream = False
            Me.MotionInputName.IncludeInBinaryStream = False
            ' Save runs only after every default has been assigned.
            Save()
        End Sub

        ''' <summary>
        ''' BindingsXml is not stored inline. It is wrapped in an OuterableObject with a relative
        ''' path numbered Index + 1, so index 0 maps to ComSensorBindings1.xml. Every other property
        ''' goes through the base handling.
        ''' </summary>
        Protected Overrides Sub SerializeProperty(ByVal prop As ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
            If prop Is BindingsXml Then
                info.AddValue(BindingsXml.Name, New OuterableObject(String.Format("Config\ShortStack\ComSensors\ComSensorBindings{0}.xml", Me.Index + 1), BindingsXml.GetSerializedValue()))
            Else
                MyBase.SerializeProperty(prop, info)
            End If
        End Sub

        Protected Overrides Sub DeserializeProperty(ByVal prop As ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)

            ' When the stored data has a ModelType entry, its string is restored unchanged. When
            ' the entry is missing, the fixed value from CStr(7) is applied instead of failing.
            If prop Is ModelType Then
                'We need to change the model type to BTL.ComSensorPro to not fail validation tests.
                'The check below will be taken into consideration when deserializing from .dc file.  (does not change the js config file).
                Dim serializedValue As String = String.Empty
                If Braretix.Shared.Serialization.SerializationTools.TryGetElementInSerializationInfo(info, prop.Name, serializedValue) Then
                    CType(prop, ResourceProperty).SetSerializedValue(serializedValue)
                Else
                    CType(prop, ResourceProperty).SetSerializedValue(CStr(7))
                End If
            Else
                MyBase.DeserializeProperty(prop, info)
            End If
        End Sub

        ''' <summary>
        ''' The order matters here. The base setup runs first, then the SmartVueResource is created
        ''' and associated so that Config resolves. Only after that can the bindings be loaded,
        ''' because the loader needs Config.SceneManager.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()

            MyBase.InternalSetupResource()

            Dim ssConfig = ResourceManager.CreateNextResource(GetType(SmartVueResource), Nothing)
            ResourceManager.AddRelation(Me, ssConfig, ResourceRelationshipType.Association)

            If Config IsNot Nothing Then
                m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, Config.SceneManager)
            End If

            ' A new resource is saved right away, which runs InternalSave and writes the freshly
            ' loaded list into BindingsXml.
            If IsNew Then
                Save()
            End If

            'Common resource...
            If m_IsStub = False AndAlso Me.Index >= 0 Then
                Dim commonVar = GetCommonResource()
                ResourceManager.AddRelation(Me, commonVar, ResourceRelationshipType.Association)
            End If
        End Sub

        ''' <summary>
        ''' Nothing is cached, and every caller triggers a new lookup. On generation 1 templates,
        ''' modules share one inactive common resource per group of four through integer division:
        ''' indexes 0 to 3 map to 0, and index 5 maps to 1. Other generations ask the status helper
        ''' for this resource.
        ''' </summary>
        Friend Function GetCommonResource() As INetworkVariableStatusResource
            Dim commonResource As INetworkVariableStatusResource
            If CType(DevicePlatform, ShortStackPlatform).DeviceTemplate.Generation = 1 Then
                'A temperature resource is defined for each group of 4 ComSensors in gen1 devices
                commonResource = ResourceManager.CreateInactiveResource(GetType(ShortStackSmartVueModuleCommonResource), Me.Index \ 4)
            Else
                commonResource = New ShortStackNetworkVariableStatusHelper().GetNetworkVariableStatusResource(Me)
            End If
            Return commonResource
        End Function

        ''' <summary>
        ''' Prefers the NetworkName value when the helper returned a
        ''' ShortStackNetworkVariableStatusResource. Any other common resource supplies its common
        ''' variable name.
        ''' </summary>
        Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
            Dim commonResource = GetCommonResource()
            If TypeOf commonResource Is ShortStackNetworkVariableStatusResource Then
                Return CType(commonResource, ShortStackNetworkVariableStatusResource).NetworkName.Value
            Else
                Return commonResource.GetCommonVariableName()
            End If

        End Function

        ''' <summary>
        ''' Looks up the network variable whose ProgrammaticName equals the common variable name
        ''' under the "Program" LonMark object. It then changes that variable's format to the common
        ''' format, scoped to the service's program id, before returning it.
        ''' </summary>
        Public Function GetCommonNetworkVariable() As INetworkVariable
            Dim lonService = DevicePlatform.Device.GetService(Of ILonService)
            Dim nv = DirectCast(DirectCast(lonService.LonMarkObjects("Program"), ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & GetCommonResource.GetCommonVariableName, False), INetworkVariable) 'For Sync Manager, always holding a SNVT_temp_p since it's a common out resource
            nv.ChangeFormat(New TypeFormatInfo(GetCommonResource.GetCommonVariableFormat(), Drf.FileScope.First, lonService.ProgramId)) 'Set Common variable to good format, not the onlies stub manager
            Return nv
        End Function

        ''' <summary>
        ''' After the base save, the binding list is cleaned against the resource manager,
        ''' serialized to XML and stored in BindingsXml. BindingsXml is then saved on its own.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()
            If RegisterBindings IsNot Nothing Then
                SmartVueBindingInfoObjectHelper.CleanRegisterBindingsInfo(RegisterBindings, ResourceManager)
                BindingsXml.Value = SmartVueBindingInfoObjectHelper.SaveRegisterBindingsToXml(RegisterBindings)
                BindingsXml.Save()
            End If
        End Sub

        ''' <summary>
        ''' Checks run in a fixed order: a duplicate MAC address first, then the associated config,
        ''' then the register bindings. The first failure ends validation with an exception.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            If IsMacAddressAlreadyInUse() Then
                Throw New InvalidConfigurationException(String.Format("More than one ComSensor share the same {0}.", MacAddress.DisplayName), Nothing, ErrorSeverity.Critical)
            End If

            Config.ValidateConfiguration(platform) 'validate SceneBindingInfo

            'We take the approach of compiling everything and throwing an exception listing
            'the 1st error to occur. We could imagine testing all the objects one by one.
            Dim compil As ShortStackSmartVueCompilationOutput = New ShortStackSmartVueCompilationOutput
            CompileRegisterBindings(compil)
            If compil.CompilationFailed = True Then
                ' The plural suffix follows the count: 1 fatal error reads "1 error", and 3 read
                ' "3 errors".
                Throw New InvalidConfigurationException(String.Format("There are {0} error{1} in the ComSensor which prevent the configuration from being sent to the device.",
                                                                         compil.NumberOfFatalErrors,
                                                                         IIf(compil.NumberOfFatalErrors = 1, String.Empty, "s")))
            End If
        End Sub

        ''' <summary>
        ''' Compares against every other module resource, excluded by reference, and returns True as
        ''' soon as any of them has the same MacAddress value.
        ''' </summary>
        Public Function IsMacAddressAlreadyInUse() As Boolean
            Dim otherDevices = ResourceManager.GetResources(Of ShortStackSmartVueModuleResource)(True).FindAll(Function(res As ShortStackSmartVueModuleResource) res IsNot Me)
            Return otherDevices.OrderBy(Function(res) CInt(res.MacAddress.Value)).FirstOrDefault(Function(otherDevice) otherDevice.MacAddress.Value = MacAddress.Value) IsNot Nothing
        End Function

        ''' <summary>
        ''' Flags a binding in two cases: its resource resolves but is inactive, or no named
        ''' resource resolves while the identifier is not NotLinked. Null entries and unlinked
        ''' bindings produce no error. Each error is attached to the binding's register value.
        ''' </summary>
        Public Sub CompileRegisterBindings(ByVal output As Common.SmartVueCompilationOutput)
            For Each regInfos As SmartVueBindingInfo In m_RegisterBindings
                If regInfos IsNot Nothing Then
                    Dim resRef = regInfos.GetResourceFromObjectIdentifier(ResourceManager)
                    Dim resRefName As String = String.Empty
                    If resRef IsNot Nothing Then
                        resRefName = resRef.Name
                    End If
                    If resRef IsNot Nothing AndAlso resRef.Active = False Then
                        output.AddError("The LonWorks object is no longer available.", ErrorSeverity.Critical, regInfos.Register.Value)
                    ElseIf String.IsNullOrEmpty(resRefName) AndAlso regInfos.ResourceIdentifier.Value <> UInteger.MaxValue Then
                        'The referenced resource will be deleted when the current configuration will be saved (resolved in project.Save).
                        'Unused binding list is saved in RALNEZO file for backup purpose.
                        output.AddError("The LonWorks object is no longer available.", ErrorSeverity.Critical, regInfos.Register.Value)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Keeps the in-memory binding list in step with the XML whenever BindingsXml changes.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)

            MyBase.OnResourcePropertyChanged(e)

            If e.Property Is Me.BindingsXml Then
                UpdateRegisterBindings()
            End If
        End Sub

        ''' <summary>
        ''' Without an associated config the current list is kept unchanged, since the loader needs
        ''' the config's scene manager.
        ''' </summary>
        Friend Sub UpdateRegisterBindings()
            If Config IsNot Nothing Then
                m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, Config.SceneManager)
            End If
        End Sub

        ''' <summary>
        ''' Set only by SetupSynchronizationManagerResource. It is not serialized, so a deserialized
        ''' instance starts as non-stub.
        ''' </summary>
        <NonSerialized()>
        Private m_IsStub As Boolean

        Public Sub SetupSynchronizationManagerResource() Implements ISynchronizationManagerResource.SetupSynchronizationManagerResource
            Me.MacAddress.Value = 255
            m_IsStub = True 'Stub Synchronization manager
        End Sub

        ''' <summary>
        ''' After the base change, resource-driven users are refreshed so that text depending on the
        ''' measurement system follows the new system.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As Network.Data.MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)

            'Change resource-drvien cov descriptions.
            UpdateResourceDrivenUsers()
        End Sub

        ''' <summary>
        ''' Turns the numeric ModelType into the matching SmartVueModelType member name, then reads
        ''' that enum field's SupportedSmartVueInputType attributes. Returns True if any attribute
        ''' names the requested input type, and False when the field has none.
        ''' </summary>
        Public Function SupportsInputType(inputType As Common.SmartVueInputType) As Boolean
            Dim model As String = System.Enum.GetName(GetType(Common.SmartVueModelType), CInt(Me.ModelType.Value))
            Dim fieldInfo As FieldInfo = GetType(Common.SmartVueModelType).GetField(model)
            If fieldInfo.IsDefined(GetType(Common.SupportedSmartVueInputTypeAttribute), False) Then
                Dim atts As Common.SupportedSmartVueInputTypeAttribute() = CType(fieldInfo.GetCustomAttributes(GetType(Common.SupportedSmartVueInputTypeAttribute), False), Common.SupportedSmartVueInputTypeAttribute())
                For Each att As Common.SupportedSmartVueInputTypeAttribute In atts
                    If att.InputType = inputType Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' After the base copy, each input name on the target is renumbered only if it still
        ''' matches the default pattern: this resource's Description, any digits, then the suffix,
        ''' compared case-insensitively. Example: "ComSensor 1 Temp" copied to a resource at index 4
        ''' becomes "ComSensor 5 Temp", while a custom name such as "Lobby Temp" is left alone.
        ''' </summary>
        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            MyBase.CopyTo(resource)

            Dim comSensorResource = CType(resource, ShortStackSmartVueModuleResource)
            Dim resourceDes As DescriptionAttribute = Me.GetType.GetCustomAttributes(GetType(DescriptionAttribute), False)(0)

            Dim spaceTempPattern = String.Format("^{0} {1} Temp$", resourceDes.Description, "\d+")
            If System.Text.RegularExpressions.Regex.IsMatch(comSensorResource.SpaceTempInputName.Value, spaceTempPattern, Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant) Then
                comSensorResource.SpaceTempInputName.Value = String.Format("{0} {1} Temp", resourceDes.Description, resource.Index + 1)
                comSensorResource.SpaceTempInputName.Save()
            End If

            Dim humidityPattern = String.Format("^{0} {1} Humid$", resourceDes.Description, "\d+")
            If System.Text.RegularExpressions.Regex.IsMatch(comSensorResource.HumidityInputName.Value, humidityPattern, Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant) Then
                comSensorResource.HumidityInputName.Value = String.Format("{0} {1} Humid", resourceDes.Description, resource.Index + 1)
                comSensorResource.HumidityInputName.Save()
            End If

            Dim co2Pattern = String.Format("^{0} {1} CO2$", resourceDes.Description, "\d+")
            If System.Text.RegularExpressions.Regex.IsMatch(comSensorResource.CO2InputName.Value, co2Pattern, Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant) Then
                comSensorResource.CO2InputName.Value = String.Format("{0} {1} CO2", resourceDes.Description, resource.Index + 1)
                comSensorResource.CO2InputName.Save()
            End If

            Dim motionPattern = String.Format("^{0} {1} Motion$", resourceDes.Description, "\d+")
            If System.Text.RegularExpressions.Regex.IsMatch(comSensorResource.MotionInputName.Value, motionPattern, Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant) Then
                comSensorResource.MotionInputName.Value = String.Format("{0} {1} Motion", resourceDes.Description, resource.Index + 1)
                comSensorResource.MotionInputName.Save()
            End If

        End Sub

        ''' <summary>
        ''' After the base delete, the config is reset only when the manager is missing or no
        ''' resource of this type remains, so deleting one of several modules leaves the shared
        ''' config intact.
        ''' </summary>
        Public Overrides Sub Delete()
            MyBase.Delete()

            'reset config resource
            Dim smartvueResources = Me.ResourceManager?.GetResources(Me.GetType)
            If smartvueResources Is Nothing OrElse smartvueResources.Count = 0 Then 'last/only smartvue from config
                If Config IsNot Nothing Then
                    Config.ResetConfiguration()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Renames the default-pattern input names so their number follows the new index.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)
            UpdateResourceNames(oldIndex, newIndex)
        End Sub

        Private Sub UpdateResourceNames(oldIndex As Integer, newIndex As Integer)

            Dim currentResDes As DescriptionAttribute = Me.GetType.GetCustomAttributes(GetType(DescriptionAttribute), False)(0)

            UpdateObjectName(Me.SpaceTempInputName, "Temp", currentResDes.Description, oldIndex, newIndex)
            UpdateObjectName(Me.HumidityInputName, "Humid", currentResDes.Description, oldIndex, newIndex)
            UpdateObjectName(Me.CO2InputName, "CO2", currentResDes.Description, oldIndex, newIndex)
            UpdateObjectName(Me.MotionInputName, "Motion", currentResDes.Description, oldIndex, newIndex)
        End Sub

        ''' <summary>
        ''' Renames only on an exact, case-sensitive match with the old default. Example: moving
        ''' from index 0 to index 2 turns "ComSensor 1 Humid" into "ComSensor 3 Humid". Unlike the
        ''' regex check in CopyTo, a name with a different number stays as it is.
        ''' </summary>
        Private Sub UpdateObjectName(prop As StringProperty, typename As String, description As String, oldindex As Integer, newindex As Integer)
            If prop.Value.Equals(String.Format("{0} {1} {2}", description, oldindex + 1, typename)) Then
                prop.Value = String.Format("{0} {1} {2}", description, newindex + 1, typename)
                prop.Save()
            End If
        End Sub

    End Class

#End Region

    Public Class SmartVue

    End Class

#Region " SmartVueBindingInfo "

    ''' <summary>
    ''' Pairs one register with a 32-bit object identifier. The identifier starts at NotLinked
    ''' (UInteger.MaxValue), which IsBoundToShortStackResource and CompileRegisterBindings treat as
    ''' "no resource".
    ''' </summary>
    Public Class SmartVueBindingInfo

        Private m_Register As GenericProperty(Of Common.SmartVueRegister)
        Private m_ResourceIdentifier As GenericProperty(Of UInt32)

        Public Const NotLinked As UInteger = UInteger.MaxValue

        Public ReadOnly Property Register As GenericProperty(Of Common.SmartVueRegister)
            Get
                Return m_Register
            End Get
        End Property

        Public ReadOnly Property ResourceIdentifier As GenericProperty(Of UInt32)
            Get
                Return m_ResourceIdentifier
            End Get
        End Property

        ''' <summary>
        ''' Built anew from ResourceIdentifier on every access, so it always reflects the current
        ''' value.
        ''' </summary>
        Public ReadOnly Property ObjectIdentifier As ShortStackObjectIdentifier
            Get
                Return New ShortStackObjectIdentifier(Me.ResourceIdentifier.Value)
            End Get
        End Property

        Public Sub New()
            m_Register = New GenericProperty(Of Common.SmartVueRegister)(Me, "Register")
            m_ResourceIdentifier = New GenericProperty(Of UInt32)(Me, "ResourceIdentifier", NotLinked)
        End Sub

        Public Sub New(register As Common.SmartVueRegister, resourceIdentifier As UInt32)
            m_Register = New GenericProperty(Of Common.SmartVueRegister)(Me, "Register")
            m_ResourceIdentifier = New GenericProperty(Of UInt32)(Me, "ResourceIdentifier", NotLinked)
            Me.m_Register.Value = register
            Me.m_ResourceIdentifier.Value = resourceIdentifier
        End Sub

        ''' <summary>
        ''' Reads the XML attributes with defaults: the register section falls back to
        ''' StandardRegisters, the index to -1 and the identifier to NotLinked. A negative or
        ''' missing index leaves Register unset; otherwise the register is fetched from the scene
        ''' manager.
        ''' </summary>
        Public Sub New(node As XmlNode, manager As Common.SmartVueSceneManager)
            m_Register = New GenericProperty(Of Common.SmartVueRegister)(Me, "Register")
            m_ResourceIdentifier = New GenericProperty(Of UInt32)(Me, "ResourceIdentifier", NotLinked)
            Dim section As Common.SmartVueRegisterSection = CInt(XmlTools.GetAttributeValue("registerSection", node, Common.SmartVueRegisterSection.StandardRegisters))
            Dim index As Integer = XmlTools.GetAttributeValue("registerIndex", node, -1)
            If index > -1 Then
                Me.m_Register.Value = manager.GetRegister(section, index)
            End If
            Me.m_ResourceIdentifier.Value = XmlTools.GetAttributeValue("resourceIdentifier", node, NotLinked)
        End Sub

        ''' <summary>
        ''' Unbound when there is no register, the register is a default register, the register has
        ''' no scene manager, or the identifier is NotLinked.
        ''' </summary>
        Public Function IsBoundToShortStackResource() As Boolean
            If Me.Register.Value Is Nothing Then
                Return False
            ElseIf Me.Register.Value.IsDefaultRegister Then
                Return False
            ElseIf Me.Register.Value.SceneManager Is Nothing Then
                Return False
            Else
                Return Me.m_ResourceIdentifier.Value <> NotLinked
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing for unbound entries. For network variable inputs, outputs and setpoint
        ''' constants, the identifier packs the resource index into the bits above bit 10. For
        ''' example, InstanceId 6147 shifted right by 11 gives index 3, and the low 11 bits, also 3,
        ''' select a field. Other types use InstanceId directly as the index.
        ''' </summary>
        Public Function GetResourceFromObjectIdentifier(ByVal resourceManager As ResourceManager) As ShortStackResource
            If IsBoundToShortStackResource() = False Then Return Nothing

            Dim resourceType As Type = Me.ObjectIdentifier.GetAssociatedResourceType
            Dim resourceIndex As Integer

            ' Params in networkvariable inputs
            If resourceType Is GetType(ShortStackNetworkVariableInputResource) OrElse resourceType Is GetType(ShortStackNetworkVariableOutputResource) OrElse resourceType Is GetType(ShortStackSetpointConstantResource) Then
                resourceIndex = Me.ObjectIdentifier.InstanceId >> 11
            Else
                resourceIndex = Me.ObjectIdentifier.InstanceId
            End If

            ' An index at or above the platform's maximum for that resource type yields Nothing
            ' rather than a lookup.
            If resourceIndex < resourceManager.Project.DevicePlatform.GetMaximumNumberOfResource(resourceType) Then
                Return resourceManager.GetResourceInfo(resourceType, resourceIndex, True)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns an empty string when nothing resolves. Structured network variables and setpoint
        ''' constants get "name.field", where the field is the flattened tree node picked by the low
        ''' 11 bits of InstanceId. For example, low bits of 3 select the fourth node. A field index
        ''' beyond the node count also leaves the result empty.
        ''' </summary>
        Public Function GetFullResourceNameFromObjectIdentifier(ByVal resourceManager As ResourceManager) As String
            Dim fullResourceName As String = String.Empty
            Dim resourceFromObjectIdentifier = GetResourceFromObjectIdentifier(resourceManager)
            If resourceFromObjectIdentifier Is Nothing Then Return fullResourceName

            ' Cases are tested in order, so a network variable resource is matched before the
            ' setpoint case. Any other type falls back to its plain Name.
            Select Case True
                Case TypeOf resourceFromObjectIdentifier Is ShortStackNetworkVariableResource
                    Dim networkVarRes = CType(resourceFromObjectIdentifier, ShortStackNetworkVariableResource)
                    If networkVarRes.Type IsNot Nothing AndAlso networkVarRes.Type.TypeRootNode IsNot Nothing AndAlso networkVarRes.Type.TypeRootNode.IsStructure Then
                        Dim treeNodes As List(Of Braretix.Network.Data.Lon.Drf.TreeNodeBase) = New List(Of Braretix.Network.Data.Lon.Drf.TreeNodeBase)
                        ShortStackNetworkVariableResource.FillTreeNodeList(treeNodes, networkVarRes.Type.TypeRootNode)
                        Dim index = Me.ObjectIdentifier.InstanceId And &H7FF
                        If index < treeNodes.Count Then
                            fullResourceName = String.Concat(networkVarRes.Name, ".", treeNodes(index).FullName)
                        End If
                    Else
                        fullResourceName = networkVarRes.Name
                    End If
                Case TypeOf resourceFromObjectIdentifier Is ShortStackSetpointConstantResource
                    Dim setpointRes = CType(resourceFromObjectIdentifier, ShortStackSetpointConstantResource)
                    Dim treeNodes As List(Of Braretix.Network.Data.Lon.Drf.TreeNodeBase) = New List(Of Braretix.Network.Data.Lon.Drf.TreeNodeBase)
                    ShortStackNetworkVariableResource.FillTreeNodeList(treeNodes, setpointRes.Setpoint.ValueNode)
                    Dim index = Me.ObjectIdentifier.InstanceId And &H7FF
                    If index < treeNodes.Count Then
                        fullResourceName = String.Concat(setpointRes.Name, ".", treeNodes(index).FullName)
                    End If
                Case Else
                    fullResourceName = resourceFromObjectIdentifier.Name
            End Select

            Return fullResourceName
        End Function

    End Class

#End Region


End Namespace
