' Models one hardware output of a ShortStack device as a configurable resource. It holds
' signal-type, range, timing and change-of-value properties and maps them onto the output and
' input network variables of the output's LonMark object. It also keeps those variables' type,
' format and names in step with the resource. Outputs carry a flat platform index that is split
' into main-device outputs followed by fixed-size blocks per extended I/O module, and the naming,
' display and common-variable helpers all derive from that split. Reads and manual state come from
' a common network variable that packs a group of outputs and is owned by an associated common
' resource. Name changes flow from property events through SetNetworkNames into the name
' properties, and then into a queued rename task or a direct rename of the device variables.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack
    <Serializable, Description("Hardware Output"), IncludeInStatistics(True), DefaultResourceMode(ResourceMode.MultipleIndexes Or
        ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed),
     ResourceConfigurationInfo("HardwareOutput"), PointTypeId(4)>
    Public Class ShortStackHardwareOutputResource
        Inherits ShortStackObjectResource
        Implements ICustomAvailability
        Implements INetworkVariableModifiableValue,
                   INetworkVariableChangeableType,
                   INetworkVariableChangeableName,
                   Configuration.Common.IPresentValueHolder,
                   ICommonResourceAssociation

        ''' <summary>
        ''' Applied to CovIncrement whenever an analog or PWM signal type is chosen; digital, pulse
        ''' and floating types set zero instead.
        ''' </summary>
        Private Const DefaultCovIncrement As Integer = 5 '°C/°F/%/Pa

        ''' <summary>
        ''' Network variable type chosen for this output; it is excluded from field serialization
        ''' and instead written as its full type name in GetObjectData and rebuilt in SetObjectData.
        ''' </summary>
        <NonSerialized()> Private m_Type As Braretix.Network.Data.Lon.TypeFormatInfo
        ''' <summary>
        ''' Passed to Rename as the force flag; it is set true when a computed name equals the
        ''' programmatic name, and both the control and status setters write it.
        ''' </summary>
        <NonSerialized()> Private m_ForceSendNetworkVariableName As Boolean
        ''' <summary>
        ''' -1 marks the feature mask as not yet computed; the property getter fills it on first use
        ''' from the device template.
        ''' </summary>
        <NonSerialized()> Private m_SupportSignalTypeFeatures As HardwareOutputFeatures = -1

        Protected ReadOnly Property SupportSignalTypeFeatures As HardwareOutputFeatures
            Get
                ' The first read after construction or deserialization queries the template;
                ' OnIndexChanged recomputes the mask because features depend on the index.
                If m_SupportSignalTypeFeatures < 0 Then
                    m_SupportSignalTypeFeatures = InitializeFeatures()
                End If
                Return m_SupportSignalTypeFeatures
            End Get
        End Property

        ''' <summary>
        '''       Holds the current type to apply
        ''' </summary>
        ''' <returns></returns>
        Public Property Type As Braretix.Network.Data.Lon.TypeFormatInfo Implements INetworkVariableChangeableType.Type
            Get
                Return m_Type
            End Get
            Set(value As Braretix.Network.Data.Lon.TypeFormatInfo)
                ' The incoming value is reduced to its bare type before comparing, so infos that
                ' differ only in format count as the same type and the setter exits early.
                value = value.Type
                If m_Type = value Then
                    Return
                End If
                If IsNothing(value) Then
                    Return
                End If
                ' A clone is reset to the project's default US or SI units, so the stored type
                ' stays plain while the format sent to the variables follows the measurement
                ' system.
                Dim tmp = value.Clone()
                If Project.MeasurementSystem = MeasurementSystem.US Then
                    tmp.ChangeToDefaultUS()
                Else
                    tmp.ChangeToDefaultSI()
                End If
                ' Format is applied before m_Type is updated, so the Format setter's equality
                ' check compares against the previous type and propagates the new format.
                Format = tmp

                ' The event is built before the field is overwritten so that its old value is the
                ' previous type.
                Dim eventargs As New PropertyChangedEventArgs(Me, "Type", m_Type, value)
                m_Type = value
                OnPropertyChanged(eventargs)
                'Call the change project so the properties relevant to the selected type are displayed
                Project.NotifyProjectChanged()
            End Set
        End Property

        ''' <summary>
        ''' Holds the format type of this resource
        ''' </summary>
        Public Property Format As Braretix.Network.Data.Lon.TypeFormatInfo Implements INetworkVariableChangeableType.Format
            Get
                ' Reads return the stored type; the unit-adjusted format passed to the setter is
                ' pushed to the variables and the resource format rather than kept in a field.
                Return Type
            End Get
            Set(value As Braretix.Network.Data.Lon.TypeFormatInfo)
                If Object.Equals(value, m_Type) Then
                    Return
                End If
                Dim eventargs As New PropertyChangedEventArgs(Me, "Format", m_Type, value)

                ' Both variables get the new format; either one is Nothing when there is no
                ' platform or no matching LonMark object, and is then skipped.
                Dim nvi = GetNetworkVariableInput()
                If Not IsNothing(nvi) Then
                    nvi.ChangeFormat(value, True)
                End If
                Dim nvo = GetNetworkVariableOutput()
                If Not IsNothing(nvo) Then
                    nvo.ChangeFormat(value, True)
                End If

                ' The resource format, the CovIncrement format and resource-driven users all
                ' follow the new format; users are refreshed last, after the change event has been
                ' raised.
                ResourceFormat = New DrfFormat(value.Clone())
                CType(ResourceFormat, DrfFormat).AutoSelect = False

                CovIncrement.Format = value.Clone
                OnPropertyChanged(eventargs)
                UpdateResourceDrivenUsers()
            End Set
        End Property

        Public ReadOnly Property SignalType As EnumerationProperty(Of OutputSignalType)
            Get
                ' Each typed accessor here casts the entry registered under the same key in
                ' InitializeProperties, so a key renamed there breaks the lookup here.
                Return DirectCast(Properties("SignalType"), EnumerationProperty(Of OutputSignalType))
            End Get
        End Property

        Public ReadOnly Property Minimum As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("Minimum"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property Maximum As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("Maximum"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property WarmUpTime As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("WarmUpTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CoolDownTime As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("CoolDownTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property Options As BitFieldProperty
            Get
                Return DirectCast(Properties("Options"), BitFieldProperty)
            End Get
        End Property

        Public ReadOnly Property PwmPeriod As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("PwmPeriod"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property [Default] As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("Default"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return DirectCast(Properties("CovPeriod"), DrfConfigurationProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return DirectCast(Properties("CovMinSendTime"), DrfConfigurationProperty)
            End Get
        End Property

        Public ReadOnly Property CovIncrement As DrfConfigurationProperty
            Get
                Return DirectCast(Properties("CovIncrement"), DrfConfigurationProperty)
            End Get
        End Property

        Public ReadOnly Property CovPeriodCommon As DrfConfigurationProperty
            Get
                ' These read the change-of-value timing from the common resource of this output's
                ' group, not from this resource's own CovPeriod and CovMinSendTime.
                Return GetCommonResource().CovPeriod
            End Get
        End Property

        Public ReadOnly Property CovMinSendTimeCommon As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovMinSendTime
            End Get
        End Property

        Public ReadOnly Property CovPeriodNetworkControl As DrfConfigurationProperty
            Get
                Return DirectCast(Properties("CovPeriodNetworkControl"), DrfConfigurationProperty)
            End Get
        End Property

        Public ReadOnly Property Available As Boolean Implements ICustomAvailability.Available
            Get
                ' Only a Floating signal type makes the output unavailable; every other value,
                ' including Unassigned, reports available.
                Return (Not SignalType.Value = OutputSignalType.Floating)
            End Get
        End Property

        Public ReadOnly Property ValueType As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
            Get
                ' Digital outputs are handled as booleans; every other signal type, including
                ' pulse and floating, is numeric.
                If SignalType.Value = OutputSignalType.Digital Then
                    Return ModifiableValueType.Boolean
                End If
                Return ModifiableValueType.Numeric
            End Get
        End Property

        Public ReadOnly Property ManualNetworkName As BooleanProperty
            Get
                Return DirectCast(Properties("ManualNetworkName"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Interface view of ManualNetworkName as a plain Boolean that reads and writes the same
        ''' property value.
        ''' </summary>
        Private Property INetworkVariableChangeableName_ManualNetworkName As Boolean Implements INetworkVariableChangeableName.ManualNetworkName
            Get
                Return ManualNetworkName.Value
            End Get
            Set(value As Boolean)
                ManualNetworkName.Value = value
            End Set
        End Property

        Public ReadOnly Property StatusNetworkName As StringProperty
            Get
                Return DirectCast(Properties("StatusNetworkName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ControlNetworkName As StringProperty
            Get
                Return DirectCast(Properties("ControlNetworkName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property LmoName As String
            Get
                ' LonMark object name: module suffix with delimiter, then a two-digit one-based
                ' index relative to the module without offset, so main-device output 0 gives
                ' HwOut01.
                Return String.Format("HwOut{0}{1:00}", GetSourceDeviceObjectSuffix(True), GetRelativeResourceIndex(True, False))
            End Get
        End Property

        Public ReadOnly Property VariableName As String
            Get
                ' Variable base name: suffix without delimiter, an underscore, then the unpadded
                ' one-based relative index, so main-device output 0 gives HwOutput_1,
                ' nvoHwOutput_1 and nviHwOutput_1.
                Return String.Format("HwOutput{0}_{1}", GetSourceDeviceObjectSuffix(False), GetRelativeResourceIndex(True, False))
            End Get
        End Property

        Public ReadOnly Property OutputVariableName As String
            Get
                Return "nvo" & VariableName
            End Get
        End Property

        Public ReadOnly Property InputVariableName As String
            Get
                Return "nvi" & VariableName
            End Get
        End Property

        Public ReadOnly Property CommonOutputVariableName As String
            Get
                Return GetCommonNetworkVariableName()
            End Get
        End Property

        Public ReadOnly Property CommonOutputVariableFormat As String
            Get
                Return GetCommonResource().GetCommonVariableFormat()
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            ' When no type was ever set, SNVT_switch is written and also kept in the field, so
            ' saved data always carries a type name.
            If m_Type Is Nothing Then
                m_Type = New Braretix.Network.Data.Lon.TypeFormatInfo("SNVT_switch")
            End If
            info.AddValue("Type", m_Type.FullTypeName)
        End Sub

        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            Dim typeName = String.Empty
            ' The type is rebuilt only when the element exists; otherwise m_Type stays Nothing
            ' until InternalSetupResource or GetObjectData assigns SNVT_switch.
            If SerializationTools.TryGetElementInSerializationInfo(info, "Type", typeName) Then
                m_Type = New Braretix.Network.Data.Lon.TypeFormatInfo(typeName)
            End If
        End Sub

        ''' <summary>
        ''' Registers every property under the key the accessors use and then sets initial values;
        ''' registration must come first because the later steps go through those accessors.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Properties.Add(New EnumerationProperty(Of OutputSignalType)(Me, "SignalType", 1))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Minimum", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Maximum", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "WarmUpTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.SECOND)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CoolDownTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.SECOND)))

            Properties.Add(New BitFieldProperty(Me, "Options", 1))
            Properties.Add(New ScalarWithUnitsProperty(Me, "PwmPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.MILLISECOND)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Default", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(EngineeringUnits.PERCENT)))


            Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
            Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
            Properties.Add(New DrfConfigurationProperty(Me, "CovIncrement"))
            Properties.Add(New DrfConfigurationProperty(Me, "CovPeriodNetworkControl"))

            Properties.Add(New BooleanProperty(Me, "ManualNetworkName"))
            Properties.Add(New StringProperty(Me, "StatusNetworkName"))
            Properties.Add(New StringProperty(Me, "ControlNetworkName"))

            ' Bit 0 of Options is exposed under the name ReverseAction.
            Options.Bits(0).ChangeName("ReverseAction")

            ' The three name properties are kept out of the binary stream; SetNetworkNames
            ' recomputes them from the resource name and settings.
            ManualNetworkName.IncludeInBinaryStream = False
            StatusNetworkName.IncludeInBinaryStream = False
            ControlNetworkName.IncludeInBinaryStream = False

            ManualNetworkName.Value = False
            SignalType.ResourceDrivenUserTrigger = True

            ' PwmPeriod is created in milliseconds but switched to seconds with value 10 and
            ' frozen, so its unit cannot be changed; Default is frozen in percent.
            PwmPeriod.Units = UnitsManager.GetUnit(EngineeringUnits.SECOND)
            PwmPeriod.Value = 10
            PwmPeriod.FreezeUnits = True
            [Default].FreezeUnits = True

            ' Commits the initial values set above as the resource's saved state.
            Save()
        End Sub

        ''' <summary>
        ''' Hardware features vary per output position, so the cached mask is rebuilt for the new
        ''' index.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)
            m_SupportSignalTypeFeatures = InitializeFeatures()
        End Sub

        ''' <summary>
        ''' Copying needs both the base checks and a ShortStack target whose hardware supports this
        ''' resource's current signal type.
        ''' </summary>
        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
            If Not MyBase.CanCopyTo(resource) Then
                Return False
            End If
            Return IsConfigurationSupported(resource)
        End Function

        Public Overrides Sub ValidateConfiguration(platform As Platform)
            ' A supported configuration returns silently; otherwise an
            ' InvalidConfigurationException is thrown with a message naming the output.
            MyBase.ValidateConfiguration(platform)
            If IsConfigurationSupported(Me) Then
                Return
            End If
            Dim message As String
            If SignalType.Value = OutputSignalType.Floating Then
                ' A floating output is named by its floating pair's display index when a pair is
                ' found, otherwise by its own index.
                Dim outputName = If(GetFloatingResource() Is Nothing, "output #" & GetIndexToDisplay(),
                                    "floating output #" & GetFloatingResource().GetIndexToDisplay())
                message = String.Format("Unable to apply the configuration on {0} due to the following error: {1}", outputName,
                                        "selected output cannot be used inside a floating pair.")
            Else
                ' An unsupported non-floating type is reset to Unassigned before throwing;
                ' SupportsSignalType accepts Unassigned for every output, so the resource is left
                ' in a type it can hold.
                SignalType.Value = OutputSignalType.Unassigned
                ' The signal type is not supported by the associated component on the device.
                message = String.Format("Unable to apply the configuration on output #{0} due to the following error: {1}" &
                                        " The signal type has been changed to Unassigned.",
                                        GetIndexToDisplay(), "signal type is not supported.")
            End If
            Throw New InvalidConfigurationException(message)
        End Sub

        ''' <summary>
        ''' Tests the other resource's platform type and hardware features against this resource's
        ''' signal type; copy and index-change validation both use this to check a target.
        ''' </summary>
        Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean
            If Not TypeOf resource.DevicePlatform Is ShortStackPlatform Then
                Return False
            End If
            Return DirectCast(resource, ShortStackHardwareOutputResource).SupportsSignalType(SignalType.Value)
        End Function

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            ' Bindings are rebuilt from scratch because LmoName and the variable names depend on
            ' the current index.
            ConfigurationPropertyBindings.Clear()
            ' The paths address configuration properties under this output's LonMark object:
            ' maximum send, minimum send and send delta under the output variable, and maximum
            ' receive under the input variable.
            Dim prefix1 = String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}", LmoName, OutputVariableName)
            Dim prefix2 = String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}", LmoName, InputVariableName)
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, prefix1 & "/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, prefix1 & "/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovIncrement, prefix1 & "/ConfigurationProperties:ProgrammaticName=SCPTsndDelta"))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriodNetworkControl, prefix2 & "/ConfigurationProperties:ProgrammaticName=SCPTmaxRcvTime"))


            ' The timing properties get fixed SCPT formats, while CovIncrement follows the
            ' variable type below.
            CovMinSendTime.Format = New Braretix.Network.Data.Lon.TypeFormatInfo("SCPTminSendTime")
            CovPeriod.Format = New Braretix.Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime")
            CovPeriodNetworkControl.Format = New Braretix.Network.Data.Lon.TypeFormatInfo("SCPTmaxRcvTime")

            ' Only indexed resources get a default type, refreshed users and a common-resource
            ' association; a negative index leaves them untouched.
            If Index >= 0 Then
                If m_Type Is Nothing Then
                    m_Type = New Braretix.Network.Data.Lon.TypeFormatInfo("SNVT_switch")
                End If
                ' CovIncrement is formatted from the variable type, matching what the Format
                ' setter applies on later type changes.
                CovIncrement.Format = Type.Clone
                UpdateResourceDrivenUsers()
            End If

            ' Defaults are written only for new resources and committed with Save; existing
            ' resources keep their stored values.
            If IsNew Then
                CovPeriod.Value = 600
                CovMinSendTime.Value = 10
                CovIncrement.Value = 0
                CovPeriodNetworkControl.Value = 0
                Save()
            End If

            If Index >= 0 Then
                ' Associates this output with the common resource of its group in the resource
                ' manager.
                ResourceManager.AddRelation(Me, GetCommonResource(), ResourceRelationshipType.Association)
            End If
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            ' The output variable's type is refreshed from the device and pushed back with SetType
            ' only when it differs from Type; the common resource is configured before this
            ' resource's base configuration.
            Dim nv As Braretix.Network.Data.Lon.INetworkVariable = GetNetworkVariableOutput()
            nv.RefreshType()
            If Not Type = nv.Type Then
                SetType()
            End If

            GetCommonResource().ConfigureDevice(platform)
            MyBase.InternalConfigureDevice(platform)
        End Sub

        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            Dim r = TryCast(resource, ShortStackHardwareOutputResource)
            If Not r Is Nothing Then
                If Not Type Is Nothing AndAlso r.Index >= 0 Then
                    ' Avoid NetworkVariableException when copying an unused resource.
                    r.Type = Type
                End If
            End If
            MyBase.CopyTo(resource)
        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Edits made during a bulk update are ignored here; otherwise the handler dispatches
            ' on which property changed.
            If InUpdate Then
                Return
            End If

            Select Case True
                Case e.Property Is SignalType
                    WhileSignalTypeChanged(e)

                Case TypeOf e.Property Is DrfConfigurationProperty
                    ' DRF configuration edits are mirrored into their value node when one exists.
                    If Not TryCast(e.Property, DrfConfigurationProperty).ValueNode Is Nothing Then
                        TryCast(e.Property, DrfConfigurationProperty).ValueNode.Value = e.NewValue
                    End If

                Case e.Property Is ManualNetworkName
                    SetNetworkNames()

                Case e.Property Is StatusNetworkName, e.Property Is ControlNetworkName
                    ' m_Manual is raised while NeedToWriteNetworkNames fills in missing names,
                    ' which keeps those assignments from re-entering the rename; any other name
                    ' edit queues an asynchronous rename.
                    If Not m_Manual Then
                        WriteNetworkVariableNames(False)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Applies per-type defaults: analog and PWM get a range, a percent format and a
        ''' CovIncrement of 5; digital, pulse and floating get a boolean format and zero increment;
        ''' Unassigned clears the format. Floating also forces automatic naming.
        ''' </summary>
        Private Sub WhileSignalTypeChanged(e As ResourcePropertyChangedEventArgs)
            ' Signal type changes.
            Select Case SignalType.Value
                Case OutputSignalType.Analog0To20Milliamps
                    Minimum.Value = 0
                    Maximum.Value = 20
                    ResourceFormat = New EngineeringUnitsFormat(EngineeringUnits.PERCENT)
                    CovIncrement.Value = DefaultCovIncrement
                Case OutputSignalType.Analog0To10Volts
                    Minimum.Value = 0
                    Maximum.Value = 10
                    ResourceFormat = New EngineeringUnitsFormat(EngineeringUnits.PERCENT)
                    CovIncrement.Value = DefaultCovIncrement
                Case OutputSignalType.PulseWidthModulation
                    Minimum.Value = 0
                    Maximum.Value = 100
                    PwmPeriod.Value = 10
                    ResourceFormat = New EngineeringUnitsFormat(EngineeringUnits.PERCENT)
                    CovIncrement.Value = DefaultCovIncrement
                Case OutputSignalType.Digital
                    Minimum.Value = 0
                    Maximum.Value = 10
                    ResourceFormat = New BooleanFormat
                    CovIncrement.Value = 0
                Case OutputSignalType.Unassigned
                    ResourceFormat = Nothing
                Case OutputSignalType.Pulse
                    CovIncrement.Value = 0
                    ResourceFormat = New BooleanFormat
                Case OutputSignalType.Floating
                    CovIncrement.Value = 0
                    ResourceFormat = New BooleanFormat
                    ManualNetworkName.Value = False
            End Select

            UpdateNames(e)
        End Sub

        Private Sub UpdateNames(e As ResourcePropertyChangedEventArgs)
            ' Names are recomputed only on a real change that enters or leaves Unassigned or
            ' Floating; Digital to Floating recomputes them, Digital to PWM does not. Leaving
            ' Floating also restores the default display name, because floating naming overwrote
            ' Name with the pair's name.
            If e.NewValue <> e.OldValue AndAlso (e.NewValue = OutputSignalType.Unassigned OrElse e.OldValue = OutputSignalType.Unassigned OrElse e.OldValue = OutputSignalType.Floating OrElse e.NewValue = OutputSignalType.Floating) Then
                SetNetworkNames()
                If e.OldValue = OutputSignalType.Floating Then
                    Name = GetDefaultNameToDisplay()
                End If
            End If
        End Sub

        Protected Overrides Sub OnFirstUserAdded(user As ResourceUserInfo)
            MyBase.OnFirstUserAdded(user)
            ' A new resource gets its network names when its first user is attached; existing
            ' resources get them in InternalSave.
            If IsNew Then
                SetNetworkNames()
            End If
        End Sub

        Protected Overrides Sub InternalSave()
            ' Names of existing resources are refreshed before the base save, so the saved name
            ' properties match the current name and settings.
            If Not IsNew Then
                SetNetworkNames()
            End If
            MyBase.InternalSave()
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If e.PropertyName = "ResourceFormat" Then
                ' The new format is cloned onto the effective output of the first
                ' ShortStackHardwareOutput user only; the loop stops at that user.
                For Each user In ResourceUsers
                    If TypeOf user.User Is ShortStackHardwareOutput AndAlso Not ResourceFormat Is Nothing Then
                        CType(user.User, ShortStackHardwareOutput).EffectiveOutput.Format = ResourceFormat.Clone
                        Exit For
                    End If
                Next
            ElseIf e.PropertyName = "Name" Then
                ' A rename of the resource can change the derived network variable names.
                SetNetworkNames()
            ElseIf e.PropertyName.Equals("Index") Then
                ' Asynchronous device reconfiguration starts only when the new index is below the
                ' platform's resource count.
                If Index < Project.DevicePlatform.GetMaximumNumberOfResource(Me.GetType) Then
                    'Update the device object when the index of the resource changes
                    ConfigureDeviceAsync(DevicePlatform)
                End If
            End If
        End Sub

        Public Function GetFloatingResource() As ShortStackFloatingOutputResource
            Return GetFloatingResource(False)
        End Function

        ''' <summary>
        ''' Finds the floating pair that uses this output. A pair is matched when it reports this
        ''' output at this index; with includeNotSaved, a pair whose open or close output property
        ''' already holds this index also matches. Returns Nothing when no pair qualifies.
        ''' </summary>
        Private Function GetFloatingResource(includeNotSaved As Boolean) As ShortStackFloatingOutputResource
            Dim floating = Me.ResourceManager.GetResources(GetType(ShortStackFloatingOutputResource), True)
            For Each res As ShortStackFloatingOutputResource In floating
                If res.GetHardwareOutputResource(Index) Is Me Then
                    Return res
                ElseIf includeNotSaved AndAlso (res.OpenOutput.Value = Index OrElse res.CloseOutput.Value = Index) Then
                    Return res
                End If
            Next
            Return Nothing
        End Function

        Public Function GetSourceNameToDisplay() As String
            Dim sourceName = String.Empty
            ' Returns the main-device name or the owning module's name for this index, using the
            ' same partition as GetSourceDeviceObjectSuffix, or an empty string without extended
            ' I/O.
            If Not DevicePlatform Is Nothing AndAlso CType(DevicePlatform, ShortStackPlatform).SupportsExtendedIO Then
                Dim extendIO = CType(CType(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                Dim maxOutputsForMainDevice = DevicePlatform.GetMaximumNumberOfResource(Me.GetType())
                If Index < maxOutputsForMainDevice - extendIO.MaximumQuantity * extendIO.NumberOfOutputs Then
                    sourceName = extendIO.MainDeviceName
                Else
                    For moduleIndex = 1 To extendIO.MaximumQuantity
                        If Index < maxOutputsForMainDevice - (extendIO.MaximumQuantity - moduleIndex) * extendIO.NumberOfOutputs Then
                            sourceName = extendIO.GetExtendedIOModule(moduleIndex - 1).Name
                            Exit For
                        End If
                    Next
                End If
            End If
            Return sourceName
        End Function

        Public Overrides Function GetDefaultNameToDisplay() As String
            If TypeOf DevicePlatform Is ShortStackPlatform AndAlso CType(DevicePlatform, ShortStackPlatform).SupportsExtendedIO Then
                ' Index is zero based.
                Return String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType), GetRelativeResourceIndex(True, True))
            End If
            Return MyBase.GetDefaultNameToDisplay()
        End Function

        Public Overrides Function GetIndexToDisplay() As Integer
            Return GetRelativeResourceIndex(True, True)
        End Function

        Public Function GetSourceDeviceObjectSuffix(appendDelimiter As Boolean) As String
            ' Returned name is the module suffix, optionally followed by "_".
            Dim ssplatform = CType(DevicePlatform, ShortStackPlatform)
            Dim sourceNameSuffix = String.Empty
            ' Example with 40 outputs and 2 modules of 12: indexes 0 to 15 belong to the main
            ' device, 16 to 27 to module 1 and 28 to 39 to module 2. For index 30 the loop fails
            ' 30 < 28 and passes 30 < 40, giving the suffix of module index 1.
            If Not ssplatform Is Nothing AndAlso ssplatform.SupportsExtendedIO() Then
                Dim extendIO = CType(ssplatform.DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                Dim maxOutputsForMainDevice = ssplatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource))
                If Index < maxOutputsForMainDevice - extendIO.MaximumQuantity * extendIO.NumberOfOutputs Then
                    ' Index belongs to main device
                    Return String.Empty
                End If
                For moduleIndex = 1 To extendIO.MaximumQuantity
                    If Index < maxOutputsForMainDevice - (extendIO.MaximumQuantity - moduleIndex) * extendIO.NumberOfOutputs Then
                        ' Index belongs to module n.
                        sourceNameSuffix = extendIO.GetExtendedIOModule(moduleIndex - 1).Suffix
                        If appendDelimiter Then
                            sourceNameSuffix &= "_"
                        End If
                        Return sourceNameSuffix
                    End If
                Next
            End If
            Return sourceNameSuffix
        End Function

        ''' <summary>
        ''' Uses this resource's own platform and index.
        ''' </summary>
        Public Function GetRelativeResourceIndex(oneBased As Boolean, addOffset As Boolean) As Integer
            Return GetRelativeResourceIndex(DevicePlatform, Index, oneBased, addOffset)
        End Function

        Public Shared Function GetRelativeResourceIndex(platform As ShortStackPlatform, index As Integer, oneBased As Boolean, addOffset As Boolean) As Integer
            ' Cut out Hardware Output number from the name.
            Dim hwIndex = index

            ' No extended IO: the platform index is returned.
            ' Extended IO:
            '   Main device outputs keep their platform index.
            '   Module outputs are numbered relative to their module, plus the module offset when requested.

            If Not platform Is Nothing AndAlso platform.SupportsExtendedIO Then
                Dim extendIO = CType(platform.DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                ' maxOutputsForMainDevice is the maximum number of outputs available for the main device.
                Dim maxOutputsForMainDevice = platform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource)) - extendIO.MaximumQuantity * extendIO.NumberOfOutputs
                ' Example with 40 outputs and 2 modules of 12, so main outputs are 0 to 15. Index
                ' 30 gives (30 - 16) Mod 12 = 2 and module floor(14 / 12) = 1, so the result is 2,
                ' plus module 1's offset when addOffset is set, plus 1 when oneBased. Main-device
                ' indexes pass through unchanged.
                If index >= maxOutputsForMainDevice Then
                    Dim maxOutputsPerExtendIo = extendIO.NumberOfOutputs
                    ' Index of the output inside its module (zero-based).
                    hwIndex = (index - maxOutputsForMainDevice) Mod maxOutputsPerExtendIo
                    If addOffset Then
                        Dim moduleIndex = index - maxOutputsForMainDevice
                        Dim nthModule = CInt(Math.Floor(moduleIndex / CDbl(extendIO.NumberOfOutputs)))
                        ' Guards the module lookup, so an index past the last module gets no
                        ' offset.
                        If nthModule >= 0 AndAlso nthModule < extendIO.MaximumQuantity Then
                            hwIndex += extendIO.GetExtendedIOModule(nthModule).Offset
                        End If
                    End If
                End If
            End If
            Return hwIndex + If(oneBased, 1, 0)
        End Function

        Public Shared Function GetModuleNumber(platform As ShortStackPlatform, index As Integer) As Integer
            ' The main device returns zero. Any other module returns a one-based delta offset.
            If Not platform Is Nothing AndAlso platform.SupportsExtendedIO Then
                Dim extendIO = CType(platform.DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                Dim maxOutputsForMainDevice = platform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource)) - extendIO.MaximumQuantity * extendIO.NumberOfOutputs
                If index < maxOutputsForMainDevice Then
                    Return 0
                End If
                Dim moduleIndex = index - maxOutputsForMainDevice
                Return CInt(Math.Floor(moduleIndex / CDbl(extendIO.NumberOfOutputs))) + 1
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Get maximum index of hardware output in the controller based on resourceIndex.
        ''' </summary>
        ''' <param name="resourceIndex"></param>
        ''' <returns></returns>
        Public Function GetNumberOfOutputsInController(resourceIndex As Integer) As Integer
            ' Gives the size of the block holding resourceIndex: with 40 outputs and 2 modules of
            ' 12, index 5 gives 16 and index 20 gives 12. Without extended I/O the whole platform
            ' count is returned, and with no platform the result is 0.
            Dim ssplatform = CType(DevicePlatform, ShortStackPlatform)
            Dim numberOfItems = 0
            If Not ssplatform Is Nothing Then
                numberOfItems = ssplatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource))
                Dim maxModules As Integer = 0
                Dim maxOutputPerModule = 0
                If ssplatform.SupportsExtendedIO Then
                    'Determine number of module per controller (main device + ext IO)
                    Dim extendIO = CType(ssplatform.DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                    maxModules = extendIO.MaximumQuantity
                    maxOutputPerModule = extendIO.NumberOfOutputs
                End If
                Dim maxOutputsForMainDevice = numberOfItems - maxModules * maxOutputPerModule
                If resourceIndex < maxOutputsForMainDevice Then
                    ' Main device.
                    numberOfItems = maxOutputsForMainDevice
                Else
                    numberOfItems = maxOutputPerModule
                End If
            End If
            Return numberOfItems
        End Function

        Public Overloads Sub Write(value As Double, modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
            ' Delegates writing the value and the manual flag to
            ' ShortStackObjectResourceModifyHelper.
            ShortStackObjectResourceModifyHelper.Write(DevicePlatform, Me, value, modeIsManual)
        End Sub

        Public Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
            ' The common variable holds one value node per output in its group, followed by the
            ' manual flags.
            Dim commonNv = GetCommonNetworkVariable()
            If forceRefresh Then
                commonNv.Refresh()
            End If

            ' The group size is the smaller of the platform's output count and the common
            ' resource's values per variable. With 12, a relative index of 14 reads value node 2.
            Dim maxResourcesPerNV = Math.Min(DevicePlatform.GetMaximumNumberOfResource(Me.GetType), GetCommonResource().NumberOfValuesPerNV)
            ' Zero-based index into the list of outputs
            Dim position = GetRelativeResourceIndex(False, False) Mod maxResourcesPerNV
            Return CType(commonNv.RootFieldNode.Nodes(position), ObjectProperty).Value
        End Function

        Public Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
            Dim commonNv = GetCommonNetworkVariable()
            If forceRefresh Then
                commonNv.Refresh()
            End If

            Dim maxResourcesPerNV = Math.Min(DevicePlatform.GetMaximumNumberOfResource(Me.GetType), GetCommonResource().NumberOfValuesPerNV)
            ' Zero-based index into the list of outputs
            Dim position = GetRelativeResourceIndex(False, False) Mod maxResourcesPerNV
            ' Manual flags follow the value nodes, so with a group size of 12 a relative index of
            ' 14 reads node 2 + 12 = 14.
            Dim manualIndex = position + maxResourcesPerNV
            Return CBool(CType(commonNv.RootFieldNode.Nodes(manualIndex), ObjectProperty).Value)
        End Function

        Private Function GetNetworkVariableOutput() As Braretix.Network.Data.Lon.INetworkVariable
            ' Returns Nothing when there is no platform or no LonMark object named LmoName;
            ' otherwise it queries the output variable by its programmatic name.
            If DevicePlatform Is Nothing Then
                Return Nothing
            End If
            Dim lmObject = DevicePlatform.Device.GetService(Of Braretix.Network.Data.Lon.ILonService)().LonMarkObjects(LmoName)
            If lmObject Is Nothing Then
                Return Nothing
            End If
            Return DirectCast(lmObject.GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & OutputVariableName, False), Braretix.Network.Data.Lon.INetworkVariable)
        End Function

        Private Function GetNetworkVariables() As Braretix.Network.Data.Lon.INetworkVariable() Implements INetworkVariableChangeableType.GetNetworkVariables
            Return New Braretix.Network.Data.Lon.INetworkVariable() {GetNetworkVariableOutput(), GetNetworkVariableInput()}
        End Function

        Private Function GetNetworkVariablesWithNames() As Dictionary(Of Braretix.Network.Data.Lon.INetworkVariable, String) Implements INetworkVariableChangeableName.GetNetworkVariablesWithNames
            ' Pairs the output variable with the status name and the input variable with the
            ' control name.
            Return New Dictionary(Of Braretix.Network.Data.Lon.INetworkVariable, String) From {
                {GetNetworkVariableOutput(), StatusNetworkName.Value},
                {GetNetworkVariableInput(), ControlNetworkName.Value}
            }
        End Function

        Private Function GetNetworkVariableInput() As Braretix.Network.Data.Lon.INetworkVariable
            ' Same lookup as the output variable, keyed on the input's programmatic name.
            If DevicePlatform Is Nothing Then
                Return Nothing
            End If
            Dim lmObject = DevicePlatform.Device.GetService(Of Braretix.Network.Data.Lon.ILonService)().LonMarkObjects(LmoName)
            If lmObject Is Nothing Then
                Return Nothing
            End If
            Return DirectCast(lmObject.GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & InputVariableName, False), Braretix.Network.Data.Lon.INetworkVariable)
        End Function

        ''' <summary>
        '''       Gets the common output network variable of this output.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCommonNetworkVariable() As Braretix.Network.Data.Lon.INetworkVariable
            ' The common variable lives in the Program object; each call reapplies its format from
            ' the common resource's format, scoped to the device's program id.
            Dim lonService = DevicePlatform.Device.GetService(Of Braretix.Network.Data.Lon.ILonService)()
            Dim commonNv As Braretix.Network.Data.Lon.INetworkVariable = DirectCast(CType(lonService.LonMarkObjects("Program"), ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & CommonOutputVariableName, False), Braretix.Network.Data.Lon.INetworkVariable)
            commonNv.ChangeFormat(New Braretix.Network.Data.Lon.TypeFormatInfo(CommonOutputVariableFormat, Braretix.Network.Data.Lon.Drf.FileScope.First, lonService.ProgramId))
            Return commonNv
        End Function

        Public Function GetCommonNetworkVariableName() As String
            ' Builds the name from the first and last one-based outputs in this output's group,
            ' clipped to the block size. Example: 16 main outputs, 12 values per variable,
            ' relative index 13: 13 \ 12 = 1, so the first is 13 and the last is 24, clipped to
            ' 16, giving nvoHwOut13_16.
            Dim nbrOutput = GetNumberOfOutputsInController(Index)
            ' Zero-based relative resource index of physical main device.
            Dim idx = GetRelativeResourceIndex(False, False)
            Dim maxResourcesPerNV = Math.Min(DevicePlatform.GetMaximumNumberOfResource(Me.GetType), GetCommonResource().NumberOfValuesPerNV)
            Dim outputIdx1 = (idx \ maxResourcesPerNV) * maxResourcesPerNV + 1
            Dim outputIdx2 = (idx \ maxResourcesPerNV) * maxResourcesPerNV + maxResourcesPerNV
            If outputIdx2 > nbrOutput Then
                outputIdx2 = nbrOutput
            End If
            Return String.Format("nvoHwOut{0}{1:00}_{2:00}", GetSourceDeviceObjectSuffix(True), outputIdx1, outputIdx2)
        End Function

        ''' <summary>
        '''       Get CommonOutputs resource index based on index resource and number of outputs/module
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCommonResourceIndex() As Integer

            ' Each physical device has its own set of common NVs.
            Dim ssplatform = TryCast(DevicePlatform, ShortStackPlatform)
            ' Common resources are numbered across blocks in order, and each earlier block
            ' contributes ceil(outputs / 12). Example with 16 main outputs and two 12-output
            ' modules, index 30: the main device adds 2, module 1 adds 1, and module 2 holds index
            ' 30 and adds 2 \ 12 = 0, giving 3. Without extended I/O the result is 0.
            Dim commonIndex = 0
            Dim outputCounter = 0

            If Not ssplatform Is Nothing AndAlso ssplatform.SupportsExtendedIO Then
                Dim extendIO = CType(ssplatform.DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                ' Loop into all the module to find the first common resources mapped with index
                For i = 0 To extendIO.MaximumQuantity
                    ' The loop runs MaximumQuantity + 1 times, once for the main device and once
                    ' per module, and outputCounter marks each block's first index.
                    Dim nbrOutput = GetNumberOfOutputsInController(outputCounter)

                    ' Common resource is common for every twelve HardWare Output
                    If outputCounter + nbrOutput > Index Then
                        'we found the common resource groupment
                        commonIndex += Me.GetRelativeResourceIndex(False, False) \ (12)
                        Exit For

                    Else
                        'we add the Total number of common resource per group of output
                        commonIndex += CInt(Math.Ceiling(CDbl(nbrOutput) / 12))
                        'add the current counter number of output
                        outputCounter += nbrOutput
                    End If
                Next

            End If
            Return commonIndex
        End Function

        Friend Function GetCommonResource() As ShortStackHardwareOutputCommonResource
            ' Each call asks the resource manager for an inactive common resource at the index
            ' computed for this output's group.
            Return CType(ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputCommonResource), GetCommonResourceIndex), ShortStackHardwareOutputCommonResource)
        End Function

        Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
            Return GetCommonResource().GetCommonVariableName()
        End Function

        Private Function GetValidNvName(fromName As String, defaultName As String) As String
            If fromName Is Nothing OrElse String.IsNullOrEmpty(fromName.Trim()) Then
                fromName = defaultName
            Else
                Dim invalidChars() As Char = Platform.GetInvalidFilenameChars()
                For Each invalidChar As Char In invalidChars
                    fromName = fromName.Replace(invalidChar, "")
                Next
            End If
            Return fromName.Trim()
        End Function

        Private Function FilterInvalidChars(name As String) As String
            ' Removes every character the platform marks invalid for file names; null or empty
            ' input is returned as it is.
            Dim result As String = name
            If Not String.IsNullOrEmpty(result) Then
                For Each invalidChar As Char In Platform.GetInvalidFilenameChars()
                    result = result.Replace(invalidChar, "")
                Next
            End If

            Return result
        End Function

        Private Sub SetNetworkName(name As String, prop As StringProperty)
            ' Unindexed resources keep their names untouched; otherwise the filtered name is saved
            ' and a change notification is raised.
            If Index < 0 Then
                Return
            End If
            prop.Value = FilterInvalidChars(name)
            prop.Save()
            prop.NotifyValueChanged(prop, Nothing)
        End Sub

        Private Sub SetNetworkNames()
            SetControllingNetworkName()
            SetStatusNetworkName()
        End Sub

        Private Function GetConditionalName(prefix As String, programmaticName As String) As String
            ' Only rename nv if 'RenameNetworkVariable' option is True in user preferences [Rename Network Variable]

            Dim newName = String.Empty
            ' Returns an empty string when names are manual, which tells callers to keep the
            ' current value. Otherwise floating outputs use the pair's name. With renaming
            ' enabled, unassigned outputs and outputs still carrying their default display name
            ' use the programmatic name, and renamed outputs use Name with the optional prefix, so
            ' a Name of Fan gives nviFan and nvoFan.
            If Not ManualNetworkName.Value Then
                If SignalType.Value = OutputSignalType.Floating Then
                    newName = GetFloatingOutputNetworkName(prefix, programmaticName)
                ElseIf GeneralSettings.RenameNetworkVariable Then
                    Select Case SignalType.Value
                        Case OutputSignalType.Unassigned
                            newName = programmaticName
                        Case Else
                            If String.Equals(Name, GetDefaultNameToDisplay(), StringComparison.InvariantCultureIgnoreCase) Then
                                newName = programmaticName
                            Else
                                Dim prefixUsed = If(GeneralSettings.AddPrefixToNetWorkVariable, prefix, String.Empty)
                                newName = String.Concat(prefixUsed, Name)
                            End If
                    End Select
                Else
                    newName = programmaticName
                End If
            End If
            Return newName
        End Function


        Private Function GetFloatingOutputNetworkName(prefix As String, programmaticName As String) As String
            ' When a pair is found, this output's Name becomes the pair's name plus Open Output or
            ' Close Output, and the returned text is always prefixed. Without a pair, naming falls
            ' back to the renaming settings.
            Dim host = GetFloatingResource(True)
            If Not host Is Nothing Then
                Dim nvName = String.Format("{0} - {1}", host.Name, If(host.OpenOutput.Value = Index, "Open Output", "Close Output"))
                Name = nvName
                Return String.Format("{0}{1}", prefix, nvName)
            End If
            Return If(GeneralSettings.RenameNetworkVariable,
                String.Concat(If(GeneralSettings.AddPrefixToNetWorkVariable, prefix, String.Empty), Name),
                programmaticName)
        End Function

        Private Sub SetControllingNetworkName()
            Dim tempName = GetConditionalName("nvi", InputVariableName)
            ' An empty result, meaning manual naming, keeps the existing control name, or uses the
            ' programmatic name when none is set.
            tempName = If(String.IsNullOrEmpty(tempName), If(Not String.IsNullOrEmpty(ControlNetworkName.Value), ControlNetworkName.Value, InputVariableName), tempName)
            ' The force flag is true only when the name equals the programmatic one, such as
            ' nviHwOutput_1.
            m_ForceSendNetworkVariableName = InputVariableName.Equals(tempName)
            SetNetworkName(tempName, ControlNetworkName)
        End Sub

        Private Sub SetStatusNetworkName()
            Dim tempName = GetConditionalName("nvo", OutputVariableName)
            tempName = If(String.IsNullOrEmpty(tempName), If(Not String.IsNullOrEmpty(StatusNetworkName.Value), StatusNetworkName.Value, OutputVariableName), tempName)
            m_ForceSendNetworkVariableName = OutputVariableName.Equals(tempName)
            SetNetworkName(tempName, StatusNetworkName)
        End Sub

        ''' <summary>
        '''     Use Project configuration to set NetworkVariableName.
        ''' </summary>
        ''' <param name="name">Suffix name</param>
        Public Sub SetControllingNvName(name As String)
            Dim tempName = GetConditionalName("nvi", InputVariableName)
            ' Unlike SetControllingNetworkName, a manual result falls back to the caller's name
            ' rather than the stored one.
            name = If(Not String.IsNullOrEmpty(tempName), tempName, name)
            m_ForceSendNetworkVariableName = InputVariableName.Equals(name)
            SetNetworkName(name, ControlNetworkName)

        End Sub

        ''' <summary>
        '''     Use Project configuration to set NetworkVariableName.
        ''' </summary>
        ''' <param name="name">Suffix name</param>
        Public Sub SetStatusNvName(name As String)
            Dim tempName = GetConditionalName("nvo", OutputVariableName)
            ' Same fallback as SetControllingNvName, applied to the status name and the output
            ' variable.
            name = If(Not String.IsNullOrEmpty(tempName), tempName, name)
            m_ForceSendNetworkVariableName = OutputVariableName.Equals(name)
            SetNetworkName(name, StatusNetworkName)
        End Sub

        Private Sub WriteNetworkVariableNames(sync As Boolean) Implements INetworkVariableChangeableName.WriteNetworkVariableNames
            ' Skipped without a project or while the device platform changes. An asynchronous call
            ' queues a RenameNetworkVariableTask and returns; a synchronous call renames both
            ' variables directly, control first.
            If Project Is Nothing OrElse Project.ChangingDevicePlatform Then
                Return
            End If

            ' Static local, kept per instance, that blocks re-entry while a rename is evaluated;
            ' the Finally block clears it on every exit, including the early return after queuing.
            Static inRename As Boolean = False

            If Not inRename AndAlso Index >= 0 Then
                inRename = True
                Try
                    If NeedToWriteNetworkNames() Then
                        If Not sync Then
                            Dim task As New RenameNetworkVariableTask(Me, DevicePlatform)
                            Project.TaskManager.AddTask(task)
                            Return
                        End If

                        WriteControllingNvName()
                        WriteStatusNvName()
                    End If
                Finally
                    inRename = False
                End Try
            End If
        End Sub

        Private Sub WriteControllingNvName()
            Dim nv As Braretix.Network.Data.Lon.INetworkVariable = GetNetworkVariableInput()
            If nv IsNot Nothing Then
                Try
                    ' Rename failures are logged rather than thrown, so the status variable is
                    ' still renamed after a failed control rename.
                    nv.Rename(ControlNetworkName.Value, m_ForceSendNetworkVariableName)
                    CType(nv, Braretix.Network.Data.INetworkObject).Name = ControlNetworkName.Value
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try
            End If
        End Sub

        Private Function NeedToWriteNetworkNames()
            ' Fills any empty name property with m_Manual raised, so those assignments do not
            ' queue another rename. It then reports whether either device variable's name differs
            ' from its property, and returns False when either variable is missing.
            Dim nvi = GetNetworkVariableInput()
            Dim nvo = GetNetworkVariableOutput()
            If nvi Is Nothing OrElse nvo Is Nothing Then
                Return False
            End If

            ' Setting default nv name values.
            m_Manual = True
            If String.IsNullOrEmpty(ControlNetworkName.Value) Then
                SetControllingNetworkName()
            End If
            If String.IsNullOrEmpty(StatusNetworkName.Value) Then
                SetStatusNetworkName()
            End If

            m_Manual = False

            Return (CType(nvi, Braretix.Network.Data.INetworkObject).Name <> ControlNetworkName.Value) OrElse (CType(nvo, Braretix.Network.Data.INetworkObject).Name <> StatusNetworkName.Value)
        End Function

        Private Sub WriteStatusNvName()
            Dim nv As Braretix.Network.Data.Lon.INetworkVariable = GetNetworkVariableOutput()
            If nv IsNot Nothing Then
                Try
                    nv.Rename(StatusNetworkName.Value, m_ForceSendNetworkVariableName)
                    CType(nv, Braretix.Network.Data.INetworkObject).Name = StatusNetworkName.Value
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' True only while NeedToWriteNetworkNames assigns missing names; OnResourcePropertyChanged
        ''' checks it before writing names.
        ''' </summary>
        <NonSerialized()> Private m_Manual As Boolean

        Public Overridable Sub SetType() Implements INetworkVariableChangeableType.SetType
            'Don't change the type of the network variable if there is no device. (DG 579)
            If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then
                Return
            End If

            ' Type changes reach the device only when the service supports offline type changes or
            ' the device is online, and bound variables are left as they are. Afterwards the NV
            ' definition resource at index 0 is reconfigured asynchronously.
            Dim nvs = GetNetworkVariables()
            Dim lonService = DevicePlatform.Device.GetService(Of Braretix.Network.Data.Lon.ILonService)()
            If lonService.IsFeatureSupported(Braretix.Network.Data.Lon.ServerFeature.NetworkVariableChangeTypeOffline) OrElse DevicePlatform.DeviceIsOnline Then
                For Each nv In nvs
                    If Not nv.IsBound Then
                        nv.ChangeType(Type.Clone, False)
                        nv.ChangeFormat(Format, True)
                    End If
                Next

                Dim definition As ShortStackNvDefinitionResource = CType(ResourceManager.CreateInactiveResource(GetType(ShortStackNvDefinitionResource), 0), ShortStackNvDefinitionResource)
                definition.ConfigureDeviceAsync(DevicePlatform)
            End If
        End Sub

        Private Function GetIncludedTypes() As System.Collections.Generic.List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetIncludedTypes
            ' Restricts the selectable types to these three, matched on their Name member.
            Dim list As New List(Of IObjectMemberEvaluator)
            list.Add(New GenericObjectMemberEvaluator(Of String)("SNVT_switch", "Name"))
            list.Add(New GenericObjectMemberEvaluator(Of String)("SNVT_lev_percent", "Name"))
            list.Add(New GenericObjectMemberEvaluator(Of String)("SNVT_count_inc", "Name"))
            Return list
        End Function

        Private Function GetExcludedTypes() As System.Collections.Generic.List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetExcludedTypes
            Dim list As New List(Of IObjectMemberEvaluator)
            list.Add(New StaticObjectMemberEvaluator(True))
            Return list
        End Function

        Private Function IPresentValueHolder_GetValue() As Object Implements Configuration.Common.IPresentValueHolder.GetValue
            Return Read(True)
        End Function

        Private Function IPresentValueHolder_GetFormattedValue() As String Implements Configuration.Common.IPresentValueHolder.GetFormattedValue
            ' Reads a refreshed value and formats it as a Single through ResourceFormat; without a
            ' format the raw value is converted to text.
            Dim rho As Object = CType(Me, Configuration.Common.IPresentValueHolder).GetValue()
            If Not ResourceFormat Is Nothing Then
                rho = ResourceFormat.GetFormattedText(CSng(rho))
            End If
            Return CStr(rho)
        End Function

        Private Function IPresentValueHolder_GetFormat() As PortFormat Implements Configuration.Common.IPresentValueHolder.GetFormat
            Return ResourceFormat
        End Function

        ''' <summary>
        ''' Verify whether the given type is supported by the hardware.
        ''' </summary>
        ''' <param name="type"></param>
        Public Function SupportsSignalType(type As OutputSignalType) As Boolean
            ' Each type is supported when its bit is set in the cached feature mask for this
            ' index; Unassigned is always allowed and unknown values never are.
            Select Case type
                Case OutputSignalType.Unassigned
                    Return True
                Case OutputSignalType.Analog0To10Volts
                    Return (SupportSignalTypeFeatures And HardwareOutputFeatures.Analog_0_10_V) > 0
                Case OutputSignalType.Analog0To20Milliamps
                    Return (SupportSignalTypeFeatures And HardwareOutputFeatures.Analog_0_20_mA) > 0
                Case OutputSignalType.Digital
                    Return (SupportSignalTypeFeatures And HardwareOutputFeatures.Digital) > 0
                Case OutputSignalType.PulseWidthModulation
                    Return (SupportSignalTypeFeatures And HardwareOutputFeatures.PulseWidthModulation) > 0
                Case OutputSignalType.Pulse
                    Return (SupportSignalTypeFeatures And HardwareOutputFeatures.Pulse) > 0
                Case OutputSignalType.Floating
                    Return (SupportSignalTypeFeatures And HardwareOutputFeatures.Floating) > 0
                Case Else
                    Return False
            End Select
        End Function

        Private Function InitializeFeatures() As HardwareOutputFeatures
            ' Asks the device template's hardware-output component for this index's features, and
            ' returns None when the template has no such component.
            Dim outputTemplateComponent = CType(CType(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(HardwareOutputComponent)), HardwareOutputComponent)
            If Not outputTemplateComponent Is Nothing Then
                Return outputTemplateComponent.GetHardwareOutputFeatures(Index)
            End If
            Return HardwareOutputFeatures.None
        End Function

        Protected Overrides Sub InternalCancel()
            ' notify floating resources in case SignalType has been canceled
            If SignalType.Value = OutputSignalType.Floating AndAlso SignalType.HasChanged() Then
                SignalType.Cancel()
                SetNetworkNames()
            End If
            MyBase.InternalCancel()
        End Sub

        Public Overrides Sub ChangeResourceIndexValidation(resource As ResourceUsageInfo)
            ' Moving this configuration to another index requires the target output to support the
            ' current signal type; otherwise the exception names both outputs and the type's
            ' description.
            MyBase.ChangeResourceIndexValidation(resource)

            Dim output = DirectCast(resource, ShortStackHardwareOutputResource)
            If IsConfigurationSupported(output) Then
                Return
            End If

            Dim typeDescription = EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), SignalType.Value)
            Throw New Exception(String.Format("The Resource '{0}' is configured for '{1}', '{2}' does not support this configuration.",
                GetDefaultNameToDisplay(), typeDescription, resource.GetDefaultNameToDisplay()))
        End Sub

        Public Overrides Function CanBeSwapped() As Boolean
            ' Outputs can and must be swapped when indexes change, and are never renumbered.
            Return True
        End Function

        Public Overrides Function CanBeRenumbered() As Boolean
            Return False
        End Function

        Public Overrides Function MustBeSwapped() As Boolean
            Return True
        End Function
    End Class
End Namespace
