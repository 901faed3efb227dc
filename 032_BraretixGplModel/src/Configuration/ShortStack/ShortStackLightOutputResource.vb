' Models one light output of a ShortStack light-and-sunblind module as a configurable project
' resource. It holds the output's settings and the network-variable configuration properties, and
' binds them to LonMark paths built from the resource index. Module catalog data (LightOutputInfo)
' is matched by ProgrammerName and applied through ConfigureProperties, from three places: lazily,
' before configuration data is produced, and after deserialization. Live value and manual-mode
' reads go through a shared "common" network variable owned by a status resource, which this
' output indexes into. InsertIntoProject merges a copied output into a target project by finding
' or creating its parent module there.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.Common.ObjectResourceHelper
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Instances are numbered by Index, and every generated programmatic name below is derived from
    ''' Index + 1.
    ''' </summary>
    <Serializable()> <Description("Light Output")> <IncludeInStatistics(True)> <DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or  _
                                                ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or _
                                                ResourceMode.Dynamic)> <Global.Braretix.Gpl.Model.Configuration.Common.ResourceConfigurationInfo("LightOutput")> <Global.Braretix.Gpl.Model.Configuration.ResourceBlockInfo(GetType(Shapes.Blocks.ShortStack.ShortStackLightOutput))> <PointTypeId(21)> Public Class ShortStackLightOutputResource
        Inherits ShortStackObjectResource
        Implements INetworkVariableModifiableValue
        Implements ISynchronizationManagerResource
        Implements ICustomProjectResourceInsertion
        Implements ICommonResourceAssociation

        ''' <summary>
        ''' Not serialized, so after a load it is Nothing until the LightOutputInfo getter,
        ''' ConfigureProperties or OnDeserializationProcessCompleted fills it again.
        ''' </summary>
        <NonSerialized()> Private m_LightOutputInfo As LightOutputInfo

#Region " Public Properties "

        ''' <summary>
        ''' Each property here looks up its object by key in the Properties collection filled by
        ''' InitializeProperties, so a key renamed in one place must be renamed in the other or the
        ''' lookup fails.
        ''' </summary>
        Public ReadOnly Property ModuleNumber As ScalarProperty
            Get
                Return Properties("ModuleNumber")
            End Get
        End Property

        Public ReadOnly Property OutputNumber As ScalarProperty
            Get
                Return Properties("OutputNumber")
            End Get
        End Property

        Public ReadOnly Property OutputType As EnumerationProperty(Of LightAndSunblindOutputType)
            Get
                Return Properties("OutputType")
            End Get
        End Property

        Public ReadOnly Property RampDimming As ScalarWithUnitsProperty
            Get
                Return Properties("RampDimming")
            End Get
        End Property

        Public ReadOnly Property DimmingManagement As ScalarWithUnitsProperty
            Get
                Return Properties("DimmingManagement")
            End Get
        End Property

        Public ReadOnly Property DefaultAction As ScalarWithUnitsProperty
            Get
                Return Properties("DefaultAction")
            End Get
        End Property

        Public ReadOnly Property FadeTime As ScalarWithUnitsProperty
            Get
                Return Properties("FadeTime")
            End Get
        End Property

        Public ReadOnly Property Options As BitFieldProperty
            Get
                Return Properties("Options")
            End Get
        End Property

        Public ReadOnly Property ReverseAction As BooleanProperty
            Get
                Return Properties("ReverseAction")
            End Get
        End Property

        Public ReadOnly Property LampActuatorConfiguration As DrfConfigurationProperty
            Get
                Return Properties("LampActuatorConfiguration")
            End Get
        End Property

        Public ReadOnly Property TypeId As ScalarProperty
            Get
                Return Properties("TypeId")
            End Get
        End Property

        Public ReadOnly Property IsNewLightOutput As BooleanProperty
            Get
                Return Properties("IsNewLightOutput")
            End Get
        End Property

        ''' <summary>
        ''' The getter loads lazily through ReadLightOutputConfigurationFromFile. It can still
        ''' return Nothing when no module relation exists, the module is unknown, or no catalog
        ''' entry matches ProgrammerName.
        ''' </summary>
        Public Property LightOutputInfo As LightOutputInfo
            Get
                If m_LightOutputInfo Is Nothing Then
                    ' This call reaches ConfigureProperties, which assigns m_LightOutputInfo
                    ' through the setter as a side effect.
                    ReadLightOutputConfigurationFromFile()
                End If

                Return m_LightOutputInfo
            End Get
            Set(value As LightOutputInfo)
                m_LightOutputInfo = value
            End Set
        End Property

        Public ReadOnly Property ObjectType As ScalarProperty
            Get
                Return Properties("ObjectType")
            End Get
        End Property

        Public ReadOnly Property InputLampValueCovPeriod As DrfConfigurationProperty
            Get
                Return Properties("InputLampValueCovPeriod")
            End Get
        End Property

        Public ReadOnly Property InputRunHoursCovPeriod As DrfConfigurationProperty ' SCPTmaxRcvTime
            Get
                Return Properties("InputRunHoursCovPeriod")
            End Get
        End Property

        Public ReadOnly Property OutputLampValueFeedbackCovMinSendTime As DrfConfigurationProperty
            Get
                Return Properties("OutputLampValueFeedbackCovMinSendTime")
            End Get
        End Property

        Public ReadOnly Property OutputRunHoursCovMinSendTime As DrfConfigurationProperty
            Get
                Return Properties("OutputRunHoursCovMinSendTime")
            End Get
        End Property

        Public ReadOnly Property OutputLampValueCovMinSendTime As DrfConfigurationProperty
            Get
                Return Properties("OutputLampValueCovMinSendTime")
            End Get
        End Property

        Public ReadOnly Property OutputLampValueFeedbackCovPeriod As DrfConfigurationProperty ' SCPTmaxSendTime
            Get
                Return Properties("OutputLampValueFeedbackCovPeriod")
            End Get
        End Property

        Public ReadOnly Property OutputRunHoursCovPeriod As DrfConfigurationProperty
            Get
                Return Properties("OutputRunHoursCovPeriod")
            End Get
        End Property

        Public ReadOnly Property OutputLampValueCovPeriod As DrfConfigurationProperty ' SCPTmaxSendTime
            Get
                Return Properties("OutputLampValueCovPeriod")
            End Get
        End Property

        Public ReadOnly Property LmoName As String
            Get
                ' Zero-padded to two digits, so Index 0 gives "LampAct01" and Index 11 gives
                ' "LampAct12". This name is the root of every binding path built in
                ' InternalSetupResource.
                Return String.Format("LampAct{0:00}", Me.Index + 1)
            End Get
        End Property

        Public ReadOnly Property InputLampValueName As String
            Get
                ' Unpadded, unlike LmoName: Index 0 gives "nviLampValue_1", and the other
                ' network-variable names follow the same pattern.
                Return String.Format("nviLampValue_{0}", Me.Index + 1)
            End Get
        End Property

        Public ReadOnly Property OutputLampValueFeedbackName As String
            Get
                Return String.Format("nvoLampValueFb_{0}", Me.Index + 1)
            End Get
        End Property

        Public ReadOnly Property InputRunHoursName As String
            Get
                Return String.Format("nviRunHours_{0}", Me.Index + 1)
            End Get
        End Property

        Public ReadOnly Property OutputRunHoursName As String
            Get
                Return String.Format("nvoRunHours_{0}", Me.Index + 1)
            End Get
        End Property

        Public ReadOnly Property OutputLampValueName As String
            Get
                Return String.Format("nvoLampValue_{0}", Me.Index + 1)
            End Get
        End Property

        Public ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                ' Resolved through the shared status resource on each access rather than stored
                ' here, so all outputs that share that resource see the same property object.
                Return Me.GetCommonResource.CovPeriod
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return Me.GetCommonResource.CovMinSendTime
            End Get
        End Property

        Public ReadOnly Property ProgrammerName As StringProperty
            Get
                Return Properties("ProgrammerName")
            End Get
        End Property

        Public ReadOnly Property ModuleIdentifier As ScalarProperty
            Get
                Return Properties("ModuleIdentifier")
            End Get
        End Property

#End Region


#Region " Object Management "

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            ' Properties are registered first and configured afterwards, because the typed
            ' accessors used below only work once their keys exist.
            Properties.Add(New ScalarProperty(Me, "ModuleNumber", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "OutputNumber", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New EnumerationProperty(Of LightAndSunblindOutputType)(Me, "OutputType", 1))
            Properties.Add(New ScalarWithUnitsProperty(Me, "DimmingManagement", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "FadeTime", ScalarPropertyType.UnsignedInteger32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "DefaultAction", ScalarPropertyType.Real32Bits))
            Properties.Add(New BitFieldProperty(Me, "Options", 8))
            Properties.Add(New DrfConfigurationProperty(Me, "LampActuatorConfiguration"))
            Properties.Add(New DrfConfigurationProperty(Me, "InputLampValueCovPeriod"))
            Properties.Add(New DrfConfigurationProperty(Me, "InputRunHoursCovPeriod"))
            Properties.Add(New DrfConfigurationProperty(Me, "OutputLampValueFeedbackCovMinSendTime"))
            Properties.Add(New DrfConfigurationProperty(Me, "OutputLampValueFeedbackCovPeriod"))
            Properties.Add(New DrfConfigurationProperty(Me, "OutputRunHoursCovMinSendTime"))
            Properties.Add(New DrfConfigurationProperty(Me, "OutputRunHoursCovPeriod"))
            Properties.Add(New DrfConfigurationProperty(Me, "OutputLampValueCovMinSendTime"))
            Properties.Add(New DrfConfigurationProperty(Me, "OutputLampValueCovPeriod"))

            Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New StringProperty(Me, "ProgrammerName"))
            Properties.Add(New ScalarProperty(Me, "TypeId", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BooleanProperty(Me, "IsNewLightOutput"))

            Properties.Add(New ScalarProperty(Me, "ModuleIdentifier", ScalarPropertyType.SignedInteger8Bits))
            Properties.Add(New BooleanProperty(Me, "ReverseAction"))

            ' Captures whether the resource is new at construction. ConfigureProperties passes
            ' this flag on to the module manager and then clears it, so only the first
            ' configuration is treated as new.
            Me.IsNewLightOutput.Value = Me.IsNew
            ' Properties marked IncludeInBinaryStream = False are left out of the binary stream.
            ' Those with CanBeSerialized = False are not persisted at all.
            Me.ObjectType.IncludeInBinaryStream = False
            Me.TypeId.IncludeInBinaryStream = False
            Me.IsNewLightOutput.IncludeInBinaryStream = False
            Me.IsNewLightOutput.CanBeSerialized = False
            Me.ProgrammerName.IncludeInBinaryStream = False
            ' These values are the defaults applied before any catalog data is available.
            Me.DimmingManagement.Value = 1
            Me.DimmingManagement.IncludeInBinaryStream = False
            Me.FadeTime.IncludeInBinaryStream = False
            Me.DefaultAction.IncludeInBinaryStream = False
            Me.Options.IncludeInBinaryStream = False
            Me.LampActuatorConfiguration.CanBeSerialized = False
            ' -1 is the initial identifier, meaning no module has been assigned yet.
            Me.ModuleIdentifier.Value = -1
            Me.ModuleIdentifier.IncludeInBinaryStream = False
            Me.ModuleNumber.KeepDefaultOnClone = True
            ' ReverseAction is not persisted itself. It is restored from bit 0 of Options in
            ' DeserializeProperty and written back to that bit in GetConfigurationData.
            Me.ReverseAction.CanBeSerialized = False
            Me.ReverseAction.IncludeInBinaryStream = False
            ' Saving here commits the defaults set above as the property values.
            Me.Save()
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' m_IsStub is set only by SetupSynchronizationManagerResource, so synchronization
            ' stubs and negative indexes get no association to the status resource.
            If Not m_IsStub AndAlso Index >= 0 Then
                ResourceManager.AddRelation(Me, Me.GetCommonResource, ResourceRelationshipType.Association)
            End If

            ' The device's LON service supplies the ProgramId used to qualify the user-defined
            ' lamp actuator configuration type.
            Dim lonService As ILonService = CType(CType(Me.DevicePlatform.Device, INetworkObject).GetService(Of ILonService)(), ILonService)
            ' For Index 0 this is LonMarkObjects:ProgrammaticName="LampAct01". Every
            ' network-variable path below extends it.
            Dim commonNVObjectName As String = String.Format("LonMarkObjects:ProgrammaticName=""{0}""", Me.LmoName)

            ' The base path is concatenated into the format string, so the only placeholder filled
            ' is the property name appended after it.
            Dim configPropertyFullName As String = String.Format(commonNVObjectName & "/ConfigurationProperties:ProgrammaticName={0}", "UCPTlampActuatorConfiguration")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.LampActuatorConfiguration, configPropertyFullName))
            Me.LampActuatorConfiguration.Format = New TypeFormatInfo("UCPTlampActuatorConfiguration", lonService.ProgramId)

            ' The local variable shadows the property of the same name, so Me. is needed to read
            ' the property. For Index 0 the resulting path ends in
            ' /NetworkVariables:ProgrammaticName=nviLampValue_1.
            Dim InputLampValueName As String = String.Format(commonNVObjectName & "/NetworkVariables:ProgrammaticName={0}", Me.InputLampValueName)
            ' Input variables get only a maximum receive time. Output variables below get both a
            ' minimum and a maximum send time.
            configPropertyFullName = String.Format(InputLampValueName & "/ConfigurationProperties:ProgrammaticName={0}", "SCPTmaxRcvTime")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.InputLampValueCovPeriod, configPropertyFullName))
            Me.InputLampValueCovPeriod.Format = New TypeFormatInfo("SCPTmaxRcvTime")

            Dim InputRunHoursName As String = String.Format(commonNVObjectName & "/NetworkVariables:ProgrammaticName={0}", Me.InputRunHoursName)
            configPropertyFullName = String.Format(InputRunHoursName & "/ConfigurationProperties:ProgrammaticName={0}", "SCPTmaxRcvTime")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.InputRunHoursCovPeriod, configPropertyFullName))
            Me.InputRunHoursCovPeriod.Format = New TypeFormatInfo("SCPTmaxRcvTime")

            ' The feedback, run-hours and lamp-value outputs each get two bindings on the same
            ' network-variable path, differing only in the configuration property name.
            Dim OutputLampValueFeedbackName As String = String.Format(commonNVObjectName & "/NetworkVariables:ProgrammaticName={0}", Me.OutputLampValueFeedbackName)
            configPropertyFullName = String.Format(OutputLampValueFeedbackName & "/ConfigurationProperties:ProgrammaticName={0}", "SCPTminSendTime")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputLampValueFeedbackCovMinSendTime, configPropertyFullName))
            Me.OutputLampValueFeedbackCovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime")

            configPropertyFullName = String.Format(OutputLampValueFeedbackName & "/ConfigurationProperties:ProgrammaticName={0}", "SCPTmaxSendTime")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputLampValueFeedbackCovPeriod, configPropertyFullName))
            Me.OutputLampValueFeedbackCovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime")

            Dim OutputRunHoursName As String = String.Format(commonNVObjectName & "/NetworkVariables:ProgrammaticName={0}", Me.OutputRunHoursName)
            configPropertyFullName = String.Format(OutputRunHoursName & "/ConfigurationProperties:ProgrammaticName={0}", "SCPTminSendTime")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputRunHoursCovMinSendTime, configPropertyFullName))
            Me.OutputRunHoursCovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime")

            configPropertyFullName = String.Format(OutputRunHoursName & "/ConfigurationProperties:ProgrammaticName={0}", "SCPTmaxSendTime")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputRunHoursCovPeriod, configPropertyFullName))
            Me.OutputRunHoursCovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime")

            Dim OutputLampValueName As String = String.Format(commonNVObjectName & "/NetworkVariables:ProgrammaticName={0}", Me.OutputLampValueName)
            configPropertyFullName = String.Format(OutputLampValueName & "/ConfigurationProperties:ProgrammaticName={0}", "SCPTminSendTime")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputLampValueCovMinSendTime, configPropertyFullName))
            Me.OutputLampValueCovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime")

            configPropertyFullName = String.Format(OutputLampValueName & "/ConfigurationProperties:ProgrammaticName={0}", "SCPTmaxSendTime")
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputLampValueCovPeriod, configPropertyFullName))
            Me.OutputLampValueCovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime")

            ' Defaults are written only for new resources, so loaded projects keep their stored
            ' periods. Save commits them.
            If Me.IsNew Then
                InputLampValueCovPeriod.Value = 600
                InputRunHoursCovPeriod.Value = 600
                OutputLampValueFeedbackCovMinSendTime.Value = 10
                OutputRunHoursCovMinSendTime.Value = 10
                OutputLampValueCovMinSendTime.Value = 10
                OutputLampValueFeedbackCovPeriod.Value = 600
                OutputRunHoursCovPeriod.Value = 600
                OutputLampValueCovPeriod.Value = 600
                Me.Save()
            End If

        End Sub

        Public Function GetCommonNetworkVariable() As INetworkVariable
            ' Looks up the common variable by name under the "Program" LonMark object, not under
            ' this output's own LampActNN object.
            Dim lonService As ILonService = CType(Me.DevicePlatform.Device, INetworkObject).GetService(Of ILonService)()
            Dim lonMarkObjects As ILonObject = CType(lonService.LonMarkObjects("Program"), ILonObject)
            Dim networkVariable As INetworkVariable = _
                CType(lonMarkObjects.GetObjectFromQuery( _
                    "NetworkVariables:ProgrammaticName=" & CommonOutputVariableName, False), INetworkVariable)

            ' The format is reapplied on every call, using the status resource's current variable
            ' format, so callers always read the variable with the shared layout.
            CType(networkVariable, ILonDataObject).ChangeFormat( _
                New TypeFormatInfo(GetCommonResource.GetCommonVariableFormat(), CType(-1, FileScope), lonService.ProgramId))

            Return networkVariable
        End Function

        ''' <summary>
        ''' Sets LightOutputInfo first, then lets the module manager push the catalog properties
        ''' into this resource. The measurement-system conversion runs afterwards so that freshly
        ''' applied values follow the project's units.
        ''' </summary>
        Public Sub ConfigureProperties(lightOutputInfo As LightOutputInfo)
            Me.LightOutputInfo = lightOutputInfo
            LightAndSunblindModuleManager.ConfigureResourceProperties(Me, lightOutputInfo.LightOutputProperties, Me.IsNewLightOutput.Value)
            Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
            ' Cleared only after the manager has used it, so any later call is treated as
            ' configuring an existing output.
            IsNewLightOutput.Value = False
        End Sub

        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ' Refreshes properties from the module catalog before copying values, so the returned
            ' data reflects the current catalog entry.
            ReadLightOutputConfigurationFromFile()

            ' Mirrors ReverseAction into bit 0 of Options. DeserializeProperty does the reverse on
            ' load.
            Me.Options.Value(0).Value = Me.ReverseAction.Value
            Me.Options.Save()

            ' The lamp actuator structure is filled only when it already has a value and a parent
            ' module relation exists. Nodes 0 to 3 take dimming management, fade time, default
            ' action and the reverse bit, in that order.
            If Me.LampActuatorConfiguration.Value IsNot Nothing AndAlso Me.GetRelationsAsTarget.Count > 0 Then
                Me.LampActuatorConfiguration.ValueNode.Nodes(0).Value = Me.DimmingManagement.Value()
                Me.LampActuatorConfiguration.ValueNode.Nodes(1).Value = Me.FadeTime.Value()
                Me.LampActuatorConfiguration.ValueNode.Nodes(2).Value = Me.DefaultAction.Value()
                Me.LampActuatorConfiguration.ValueNode.Nodes(3).Value = Me.Options.Value(0).Value()
            End If

            Return MyBase.GetConfigurationData()
        End Function

        Private Sub ReadLightOutputConfigurationFromFile()
            ' Without a relation in which a module is the source, there is no module identifier to
            ' look up, so nothing is loaded.
            If Me.GetRelationsAsTarget.Count = 0 Then
                Return
            End If

            ' Only the first target relation is used, and its source is cast to the module
            ' resource type.
            Dim lightSunblindModuleResource As ShortStackLightAndSunblindModuleResource = _
                CType(Me.GetRelationsAsTarget()(0).FromResource, ShortStackLightAndSunblindModuleResource)
            ' Uses the parent module's ModuleIdentifier. OnDeserializationProcessCompleted uses
            ' this resource's own copy instead.
            Dim lightSunblindModule As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(lightSunblindModuleResource.ModuleIdentifier.Value))

            If lightSunblindModule Is Nothing Then
                Return
            End If

            Dim lightOutputs As List(Of LightOutputInfo) = lightSunblindModule.LightOutputs

            ' Matching ignores case, and the first matching entry wins. If none matches, nothing
            ' is configured and LightOutputInfo stays as it was.
            For Each info As LightOutputInfo In lightOutputs
                If info.Name.Equals(Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    ConfigureProperties(info)
                    Exit For
                End If
            Next
        End Sub

#End Region

#Region "Custom commands"

        ''' <summary>
        ''' Returns the name of the first related parent module, or an empty string when the output
        ''' is not attached to any module.
        ''' </summary>
        Public Function GetModuleNameToDisplay() As String
            If Me.GetRelationsAsTarget.Count > 0 Then
                Return Me.GetRelationsAsTarget()(0).FromResource.Name
            End If

            Return String.Empty
        End Function

        Friend Function GetCommonResource() As INetworkVariableStatusResource
            ' A new helper is created on every call, so the status resource is resolved again each
            ' time rather than cached.
            Return (New ShortStackNetworkVariableStatusHelper).GetNetworkVariableStatusResource(Me)
        End Function

        Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
            Dim commonResource As INetworkVariableStatusResource = GetCommonResource()
            ' A ShortStack status resource reports its configured network name. Any other status
            ' resource falls back to its common variable name.
            If TypeOf commonResource Is ShortStackNetworkVariableStatusResource Then
                Return CType(commonResource, ShortStackNetworkVariableStatusResource).NetworkName.Value
            Else
                Return commonResource.GetCommonVariableName()
            End If
        End Function

        Public ReadOnly Property CommonOutputVariableName As String
            Get
                Return Me.GetCommonResource.GetCommonVariableName()
            End Get
        End Property

#End Region

#Region "Light Output Interface"
        ''' <summary>
        ''' Manual flags sit in the second half of the common variable's nodes. With a per-resource
        ''' maximum of 4 and Index 5, the node is 5 Mod 4 + 4 = 5 (Mod binds tighter than +).
        ''' </summary>
        Public Overloads Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
            Dim networkVariable As INetworkVariable = Me.GetCommonNetworkVariable
            If forceRefresh Then
                ' Without forceRefresh the cached node value is returned.
                CType(networkVariable, ILonDataObject).Refresh()
            End If

            ' The slot count is the smaller of the platform's limit for this type and the values
            ' one network variable can hold.
            Dim maximumValuesPerResource As Integer = Math.Min(Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType), Me.GetCommonResource.NumberOfValuesPerNV)
            Dim nodeIndex As Integer = Me.Index Mod maximumValuesPerResource + maximumValuesPerResource

            Return CBool(CType(networkVariable, ILonDataObject).RootFieldNode.Nodes(nodeIndex).Value)
        End Function

        Public Overloads Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
            Dim networkVariable As INetworkVariable = Me.GetCommonNetworkVariable
            If forceRefresh Then
                CType(networkVariable, ILonDataObject).Refresh()
            End If

            Dim maximumValuesPerResource As Integer = Math.Min(Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType), Me.GetCommonResource.NumberOfValuesPerNV)
            ' Values sit in the first half, so with the same numbers as IsManual (maximum 4, Index
            ' 5) the value is read from node 1.
            Dim nodeIndex As Integer = Me.Index Mod maximumValuesPerResource

            Return CType(networkVariable, ILonDataObject).RootFieldNode.Nodes(nodeIndex).Value
        End Function

        Public ReadOnly Property ValueType() As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
            Get
                Return ModifiableValueType.Numeric
            End Get
        End Property

        Public Sub Write(value As Double, modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
            ' Requires the device platform to be a ShortStackPlatform, because the cast fails for
            ' any other platform.
            ShortStackObjectResourceModifyHelper.Write(CType(Me.DevicePlatform, ShortStackPlatform), Me, value, modeIsManual)
        End Sub
#End Region

#Region "Delete"
        Public Overrides Sub Delete()
            Dim helper As New ShortStackNetworkVariableStatusHelper
            ' The shared status resource is deactivated before the base deletion removes this
            ' resource.
            helper.DeactivateNetworkVariableStatusResource(Me)
            MyBase.Delete()
        End Sub
#End Region


        ''' <summary>
        ''' Not serialized, so it is False again after a load until
        ''' SetupSynchronizationManagerResource is called.
        ''' </summary>
        <NonSerialized()> Private m_IsStub As Boolean

        Public Sub SetupSynchronizationManagerResource() Implements ISynchronizationManagerResource.SetupSynchronizationManagerResource
            m_IsStub = True
        End Sub

        Public Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Global.Braretix.Gpl.Model.Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            ' Find the light and sunblind module
            Dim existingLightSunblindModule As ShortStackLightAndSunblindModuleResource = Nothing
            ' A matching module must agree on both ModuleIdentifier and module number.
            Dim currentPrjLightSunblindModules As List(Of ResourceUsageInfo) = prj.ResourceManager.GetResources(GetType(ShortStackLightAndSunblindModuleResource), True)
            For Each mod_ As ShortStackLightAndSunblindModuleResource In currentPrjLightSunblindModules
                If mod_.ModuleIdentifier.Value = Me.ModuleIdentifier.Value AndAlso mod_.Number.Value = Me.ModuleNumber.Value Then
                    existingLightSunblindModule = mod_
                    Exit For
                End If
            Next

            Dim existingLightOutput As ShortStackLightOutputResource = Nothing
            Dim lightSunblindModule As ShortStackLightAndSunblindModuleResource = Nothing
            If existingLightSunblindModule Is Nothing Then
                ' When the target project has no such module, one is created, registered and given
                ' this output's identifier and number before outputs are searched under it.
                lightSunblindModule = prj.ResourceManager.CreateNextResource(GetType(ShortStackLightAndSunblindModuleResource), Nothing, String.Empty, True)
                prj.ResourceManager.AddResourceInfo(lightSunblindModule)
                lightSunblindModule.ModuleIdentifier.Value = Me.ModuleIdentifier.Value
                lightSunblindModule.Number.Value = Me.ModuleNumber.Value
                lightSunblindModule.Save()
                existingLightOutput = FindLightOutputFromModule(lightSunblindModule)
            Else
                existingLightOutput = FindLightOutputFromModule(existingLightSunblindModule)
            End If

            ' Copy configuration to the existing resource only if overrideConfiguration is set to true
            ' Or if the resource is inserted by the snippet
            Dim isReplacedByConfig As Boolean = False
            ' If no matching output exists under the module, nothing is copied and the result
            ' carries Nothing.
            If existingLightOutput IsNot Nothing Then
                ' Incoming bindings of the target are disposed before the copy, so that stale
                ' bindings do not remain attached to the replaced configuration.
                If overrideConfiguration OrElse placeHolderInsertHelper.IsSnippetCreatedResource(existingLightOutput) Then
                    ' Cleanup
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(existingLightOutput, True)

                    ' Copy configuration
                    Me.CopyTo(existingLightOutput)
                    isReplacedByConfig = True
                End If
            End If

            ' The flag tells the caller whether the existing resource now holds this resource's
            ' configuration.
            Return New CustomProjectResourceInsertionResult(existingLightOutput, isReplacedByConfig)
        End Function

        Private Function FindLightOutputFromModule(lightSunblindModule As ShortStackLightAndSunblindModuleResource) As ShortStackLightOutputResource
            ' Searches the module's source relations to light outputs and matches ProgrammerName
            ' case-insensitively. It returns the first match, or Nothing.
            For Each sourceAssociation As ResourceRelationship In lightSunblindModule.GetRelationsAsSource(GetType(ShortStackLightOutputResource))
                If String.Equals(CType(sourceAssociation.ToResource, ShortStackLightOutputResource).ProgrammerName.Value, Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    Return CType(sourceAssociation.ToResource, ShortStackLightOutputResource)
                End If
            Next
            Return Nothing
        End Function

        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()

            ' An ObjectType of 1 displays the resource as ON/OFF. Any other value uses an
            ' engineering-units format with unit code 98.
            If Me.ObjectType.Value = 1 Then
                Me.ResourceFormat = New Shapes.Blocks.BooleanFormat("ON", "OFF")
            Else
                Me.ResourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(CType(98, EngineeringUnits))
            End If
        End Sub

        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            MyBase.DeserializeProperty(prop, info)

            ' Options is deserialized while ReverseAction is not, so ReverseAction is rebuilt here
            ' from bit 0.
            If prop Is Me.Options Then
                Me.ReverseAction.Value = Me.Options.Value(0).Value
                Me.ReverseAction.Save()
            End If
        End Sub

        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            Try
                ' Without a resource manager no catalog lookup is attempted. The Finally block
                ' still runs the base completion.
                If Me.ResourceManager Is Nothing Then
                    Return
                End If

                Dim lightSunblindModule As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(Me.ModuleIdentifier.Value))
                If Not lightSunblindModule Is Nothing Then
                    ' SingleOrDefault throws if the catalog holds more than one output with the
                    ' same name, ignoring case.
                    Dim lightOutput As LightOutputInfo = lightSunblindModule.LightOutputs.SingleOrDefault(Function(info) info.Name.Equals(Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase))

                    If Not lightOutput Is Nothing Then
                        ConfigureProperties(lightOutput)
                    End If

                    ' Saves whenever the module is known, even if no output matched.
                    Me.Save()
                End If
            Finally
                ' Placed in Finally so base completion runs even when the lookup or configuration
                ' throws.
                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub
    End Class
End Namespace
