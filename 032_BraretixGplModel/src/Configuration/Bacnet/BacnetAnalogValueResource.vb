' Defines BACnet value-object resources for analog, binary and multi-state values, plus a PID loop
' resource. Each keeps typed properties in a shared Properties collection built in
' InitializeProperties. The display format (ResourceFormat) and the stored unit code or
' enumeration id are kept in step in both directions: InternalSave rebuilds the format from the
' stored property, and OnPropertyChanged for "ResourceFormat" writes the matching value back.
' HasPriorityTable checks the BACnet device template's matching "...WithPriority" component. The
' binary and multi-state classes resolve EnumID through the StateTextResource that the resource
' manager creates as an inactive resource at index 0.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Configuration.Bacnet

    ''' <summary>
    ''' Analog value object. Its default value is a 32-bit real, and the unit code in ObjectUnit
    ''' decides its EngineeringUnitsFormat.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("Analog Value")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <Braretix.Gpl.Model.Configuration.Common.ResourceConfigurationInfo("BacnetAnalogValue")> _
    Public Class BacnetAnalogValueResource
        Inherits BacnetObjectValueResource

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ' Deserialization constructor.
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' Call the "ResourceVariable" constructor.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The base initialization runs first so that DefaultValue already exists before its type
        ''' is narrowed to Real32Bits.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            DefaultValue.Type = ScalarPropertyType.Real32Bits

        End Sub

        Public Overrides Function GetObjectType() As BacnetObjectType

            GetObjectType = BacnetObjectType.Analog

        End Function

        ''' <summary>
        ''' A priority table exists only on a BACnet platform, and only when Index lies from 0 to
        ''' MaximumQuantity - 1 of the template's analog-with-priority component. For example, with
        ''' MaximumQuantity 10, index 9 gets a table and index 10 does not. Any other platform, or
        ''' no platform, yields False.
        ''' </summary>
        Public Overrides Function HasPriorityTable() As Boolean
            Dim bacnetPlatform As BacnetPlatform = TryCast(DevicePlatform, BacnetPlatform)
            If bacnetPlatform IsNot Nothing Then
                Dim component As DeviceTemplateComponent = bacnetPlatform.DeviceTemplate.GetComponent("BacnetAnalogValueWithPriority")
                If Index >= component.MaximumQuantity Then Return False
                If Index < 0 Then Return False
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' The base handler runs before the unit is copied, so base listeners see the format change
        ''' first.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            If e.PropertyName = "ResourceFormat" AndAlso TypeOf e.NewValue Is EngineeringUnitsFormat Then
                Dim engUnits As EngineeringUnitsFormat = CType(e.NewValue, EngineeringUnitsFormat)

                ' Unit ids above 255 leave ObjectUnit unchanged. Saving ObjectUnit here commits
                ' that property on its own.
                If engUnits.Units.Id <= 255 Then ' Make sure that we avoid degrees F/C.
                    ObjectUnit.Value = engUnits.Units.Id
                    ObjectUnit.Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' After the base save, the format is rebuilt from the stored unit code: code 95 clears the
        ''' format, and any other code is looked up through UnitsManager. Together with
        ''' OnPropertyChanged this gives a round trip: assigning a unit format sets ObjectUnit, and
        ''' the next save rebuilds an equivalent format from it.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()

            If ObjectUnit.Value = 95 Then
                ResourceFormat = Nothing
            Else
                ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Binary value object. An optional state-text enumeration, selected by EnumID, supplies the
    ''' two labels of its BooleanFormat.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("Binary Value")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <Braretix.Gpl.Model.Configuration.Common.ResourceConfigurationInfo("BacnetBinaryValue")> _
    Public Class BacnetBinaryValueResource
        Inherits BacnetObjectValueResource
        Implements IEnumerationResource

#Region "Properties"

        ''' <summary>
        ''' The property is looked up by name on every access; InitializeProperties adds it under
        ''' "EnumID".
        ''' </summary>
        Public ReadOnly Property EnumID As ScalarProperty
            Get
                Return CType([Properties]("EnumID"), ScalarProperty)
            End Get
        End Property

        Public Property Enumeration As Enumeration Implements IEnumerationResource.Enumeration
            Get
                Dim enumm As Enumeration = Nothing
                ' The value 65535 means no enumeration and returns Nothing. Any other id is turned
                ' into a string key and resolved by the state-text manager; for example, 12
                ' becomes "12".
                If EnumID IsNot Nothing AndAlso EnumID.Value <> 65535 Then
                    Dim enumKey As String = CStr(EnumID.Value)
                    Dim manager As StateTextResource = CType(Me.Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
                    enumm = manager.GetEnumerationFromKey(enumKey)
                End If

                Return enumm
            End Get
            Set(value As Enumeration)
                ' Nothing is ignored, so this setter cannot clear the enumeration. Clearing
                ' happens only by writing 65535 to EnumID, as OnPropertyChanged does.
                If value Is Nothing = False Then
                    EnumID.Value = CDbl(value.Key)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The enumeration is resolved again through the manager on every call.
        ''' </summary>
        Public ReadOnly Property IsEnumActive() As Boolean Implements IEnumerationResource.IsEnumActive
            Get
                Return (Enumeration Is Nothing = False)
            End Get
        End Property

        ''' <summary>
        ''' The interface members are implemented privately, so EnumID and DefaultValue reach
        ''' callers through IEnumerationResource only.
        ''' </summary>
        Private ReadOnly Property EnumerationProperty As ResourceProperty Implements IEnumerationResource.EnumerationProperty
            Get
                Return EnumID
            End Get
        End Property

        Private ReadOnly Property DefaultValueProperty As ResourceProperty Implements IEnumerationResource.DefaultValueProperty
            Get
                Return DefaultValue
            End Get
        End Property

#End Region

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ' Deserialization constructor.
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' Call the "ResourceVariable" constructor.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' EnumID starts at 65535 (no enumeration) and is left out of the binary stream;
        ''' WriteDataPropertyToStream carries its value inside ObjectUnit instead. DefaultValue
        ''' becomes 8-bit unsigned, and the final Save commits these initial values.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            [Properties].Add(New ScalarProperty(Me, "EnumID", ScalarPropertyType.UnsignedInteger16Bits))
            EnumID.IncludeInBinaryStream = False
            EnumID.Value = 65535

            DefaultValue.Type = ScalarPropertyType.UnsignedInteger8Bits

            Save()
        End Sub

        Public Overrides Function GetObjectType() As BacnetObjectType

            GetObjectType = BacnetObjectType.Binary

        End Function

        ''' <summary>
        ''' Same rule as the analog class, checked against the binary-with-priority template
        ''' component.
        ''' </summary>
        Public Overrides Function HasPriorityTable() As Boolean
            Dim bacnetPlatform As BacnetPlatform = TryCast(DevicePlatform, BacnetPlatform)
            If bacnetPlatform IsNot Nothing Then
                Dim component As DeviceTemplateComponent = bacnetPlatform.DeviceTemplate.GetComponent("BacnetBinaryValueWithPriority")
                If Index >= component.MaximumQuantity Then Return False
                If Index < 0 Then Return False
                Return True
            End If
            Return False
        End Function

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Only a newly created resource gets a plain BooleanFormat, and Save commits it
            ' straight away.
            If IsNew Then
                ResetResourceFormat(New BooleanFormat())
                Save()
            End If
        End Sub

        ''' <summary>
        ''' When ObjectUnit is written, its value is replaced by EnumID capped at 255. For example,
        ''' EnumID 7 writes 7, while 300 or the 65535 no-enumeration marker both write 255. Every
        ''' other property passes through unchanged.
        ''' </summary>
        Protected Overrides Sub WriteDataPropertyToStream(stream As IO.MemoryStream, prop As ResourceProperty)
            If prop Is ObjectUnit Then
                If EnumID.Value < 255 Then
                    prop.Value = EnumID.Value
                Else
                    prop.Value = 255
                End If
            End If
            MyBase.WriteDataPropertyToStream(stream, prop)
        End Sub

        ''' <summary>
        ''' When an enumeration has at least two members, member 1's text is the first BooleanFormat
        ''' argument and member 0's text the second. An enumeration with fewer members leaves the
        ''' format as it is. With no enumeration, a BooleanFormat is removed, while any other format
        ''' is kept.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()

            Dim enumm As Enumeration = Enumeration
            If enumm Is Nothing = False Then
                If enumm.Members.Count >= 2 Then
                    ResourceFormat = New BooleanFormat(Enumeration.Members(1).TextValue, Enumeration.Members(0).TextValue)
                End If
            Else
                If TypeOf ResourceFormat Is BooleanFormat Then
                    ResourceFormat = Nothing
                End If
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            ' HasChanged is sampled before EnumID is touched, so the later test knows whether the
            ' resource already had unsaved changes before this format change.
            Dim changed As Boolean = HasChanged()

            ' Nothing happens during deserialization. A non-boolean format resets EnumID to 65535.
            ' A boolean format makes the state-text manager create its binary-object enumerations.
            If Not Deserializing AndAlso e.PropertyName = "ResourceFormat" Then
                If Not TypeOf ResourceFormat Is BooleanFormat Then
                    EnumID.Value = 65535
                Else
                    Dim stateMgr = DirectCast(ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
                    stateMgr.CreateEnumsForBinaryObjects()
                End If

                ' The device is reconfigured and EnumID saved only when the resource had no
                ' earlier pending changes and EnumID really changed.
                If Not changed AndAlso EnumID.HasChanged AndAlso DevicePlatform IsNot Nothing Then
                    Me.ConfigureDeviceAsync(DevicePlatform)
                    EnumID.Save()
                End If
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Multi-state value object. EnumID names a state-text enumeration, which is shown through an
    ''' EnumFormat with manager key "ST". The same enumeration labels the fault state list (from
    ''' LowLimit) and the alarm state list (from HighLimit).
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("Multi State Value")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <Braretix.Gpl.Model.Configuration.Common.ResourceConfigurationInfo("BacnetMultiStateValue")> _
    Public Class BacnetMultiStateValueResource
        Inherits BacnetObjectValueResource
        Implements IEnumerationResource

#Region "Properties"

        ''' <summary>
        ''' Added as 8-bit unsigned and set to 0 at initialization; no code in this class changes it
        ''' afterwards.
        ''' </summary>
        Public ReadOnly Property NumberOfStates As ScalarProperty
            Get
                Return CType([Properties]("NumberOfStates"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property EnumID As ScalarProperty
            Get
                Return CType([Properties]("EnumID"), ScalarProperty)
            End Get
        End Property

        Public Property Enumeration As Enumeration Implements IEnumerationResource.Enumeration
            Get
                Dim enumm As Enumeration = Nothing
                ' This follows the same resolution as the binary class, with the no-enumeration
                ' value taken from InvalidEnumID.
                If EnumID IsNot Nothing AndAlso EnumID.Value <> InvalidEnumID Then
                    Dim enumKey As String = CStr(EnumID.Value)
                    Dim manager As StateTextResource = CType(Me.Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
                    enumm = manager.GetEnumerationFromKey(enumKey)
                End If

                Return enumm
            End Get
            Set(value As Enumeration)
                ' Nothing is ignored here as well, so only a direct write of InvalidEnumID to
                ' EnumID clears the selection.
                If value Is Nothing = False Then
                    EnumID.Value = CDbl(value.Key)
                End If
            End Set
        End Property

        Public ReadOnly Property IsEnumActive() As Boolean Implements IEnumerationResource.IsEnumActive
            Get
                Return (Enumeration Is Nothing) = False
            End Get
        End Property

        ''' <summary>
        ''' The fault values uses the enum labels to format the property entries. 
        ''' The format is:
        ''' Fault:[labels separated by commas]
        ''' </summary>
        Public ReadOnly Property FaultValueNames As StringProperty
            Get
                Return CType([Properties]("FaultValueNames"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' The alarm values uses the enum labels to format the property entries. 
        ''' The format is:
        ''' Alarm:[labels separated by commas]
        ''' </summary>
        Public ReadOnly Property AlarmValueNames As StringProperty
            Get
                Return CType([Properties]("AlarmValueNames"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property EnumerationProperty As ResourceProperty Implements IEnumerationResource.EnumerationProperty
            Get
                Return EnumID
            End Get
        End Property

        Public ReadOnly Property DefaultValueProperty As ResourceProperty Implements IEnumerationResource.DefaultValueProperty
            Get
                Return DefaultValue
            End Get
        End Property

#End Region

        ''' <summary>
        ''' This flag guards OnResourcePropertyChanged against re-entry. While it is set, the name
        ''' updates that the handler causes are not reprocessed. Because it is NonSerialized, it
        ''' starts as False after deserialization.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' EnumID value that means no state-text enumeration is set.
        ''' </summary>
        Public Const InvalidEnumID As Integer = 65535

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ' Deserialization constructor.
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' Call the "ResourceVariable" constructor.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Both alarm limits become 32-bit unsigned, which matches the Convert.ToUInt32 calls that
        ''' turn them into state selections. The two name lists start as "No values" and stay out of
        ''' the binary stream. DefaultValue starts at 1, and Save commits all the initial values.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            [Properties].Add(New ScalarProperty(Me, "NumberOfStates", ScalarPropertyType.UnsignedInteger8Bits))
            [Properties].Add(New ScalarProperty(Me, "EnumID", ScalarPropertyType.UnsignedInteger16Bits))

            DefaultValue.Type = ScalarPropertyType.UnsignedInteger8Bits

            AlarmParameters.LowLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
            AlarmParameters.HighLimit.Type = ScalarPropertyType.UnsignedInteger32Bits

            [Properties].Add(New StringProperty(Me, "FaultValueNames"))
            [Properties].Add(New StringProperty(Me, "AlarmValueNames"))

            NumberOfStates.Value = 0
            EnumID.Value = InvalidEnumID
            DefaultValue.Value = 1
            AlarmValueNames.Value = "No values"
            AlarmValueNames.IncludeInBinaryStream = False
            FaultValueNames.Value = "No values"
            FaultValueNames.IncludeInBinaryStream = False
            Save()

        End Sub

        Public Overrides Function GetObjectType() As BacnetObjectType

            GetObjectType = BacnetObjectType.MultiState

        End Function

        ''' <summary>
        ''' Same rule as the analog class, checked against the multi-state-with-priority template
        ''' component.
        ''' </summary>
        Public Overrides Function HasPriorityTable() As Boolean
            Dim bacnetPlatform As BacnetPlatform = TryCast(DevicePlatform, BacnetPlatform)
            If bacnetPlatform IsNot Nothing Then
                Dim component As DeviceTemplateComponent = bacnetPlatform.DeviceTemplate.GetComponent("BacnetMultiStateValueWithPriority")
                If Index >= component.MaximumQuantity Then Return False
                If Index < 0 Then Return False
                Return True
            End If
            Return False
        End Function

        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()

            ' At InvalidEnumID the existing format is left untouched rather than cleared.
            If EnumID IsNot Nothing AndAlso EnumID.Value <> InvalidEnumID Then
                ' For example, EnumID 12 gives EnumFormat("ST", "12"), which OnPropertyChanged
                ' maps back to EnumID 12.
                ResourceFormat = New EnumFormat("ST", CStr(EnumID.Value))
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            If e.PropertyName = "ResourceFormat" Then
                ' HasChanged is sampled before EnumID can be updated from the new format.
                Dim changed As Boolean = HasChanged()
                If TypeOf ResourceFormat Is EnumFormat Then
                    Dim enumFormat As EnumFormat = DirectCast(ResourceFormat, EnumFormat)
                    ' A format from any other manager leaves EnumID as it is. The "ST" key is
                    ' parsed with CDbl, so a non-numeric key throws InvalidCastException.
                    If enumFormat.ManagerKey = "ST" Then
                        EnumID.Value = CDbl(enumFormat.EnumerationKey)
                    End If
                End If
                ' As in the binary class, the device is reconfigured and EnumID saved only when
                ' nothing else was pending and EnumID actually changed.
                If Not changed AndAlso EnumID.HasChanged AndAlso DevicePlatform IsNot Nothing Then
                    Me.ConfigureDeviceAsync(DevicePlatform)
                    EnumID.Save()
                End If
            End If

        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)

            ' Writing FaultValueNames or AlarmValueNames raises this handler again; m_ManualChange
            ' makes those nested calls skip the updates. Nothing is updated while InUpdate is set.
            ' The base handler runs in every case, after any updates.
            If Not m_ManualChange AndAlso Not InUpdate Then
                m_ManualChange = True
                Try

                    ' Select Case True runs the first case that matches. An EnumID change
                    ' refreshes both lists, a LowLimit change refreshes only the fault list, and a
                    ' HighLimit change refreshes only the alarm list. EnumID is matched on
                    ' e.Property, while the limits are matched on e.RootEvent.Property.
                    Select Case True
                        Case e.Property Is EnumID
                            FaultValueNames.Value = BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(Enumeration, Convert.ToUInt32(AlarmParameters.LowLimit.Value))
                            AlarmValueNames.Value = BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(Enumeration, Convert.ToUInt32(AlarmParameters.HighLimit.Value))

                        Case AlarmParameters IsNot Nothing AndAlso e.RootEvent.Property Is AlarmParameters.LowLimit
                            FaultValueNames.Value = BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(Enumeration, Convert.ToUInt32(AlarmParameters.LowLimit.Value))

                        Case AlarmParameters IsNot Nothing AndAlso e.RootEvent.Property Is AlarmParameters.HighLimit
                            AlarmValueNames.Value = BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(Enumeration, Convert.ToUInt32(AlarmParameters.HighLimit.Value))

                    End Select

                Finally
                    ' The Finally block clears the guard even when formatting throws, so later
                    ' property changes are not skipped.
                    m_ManualChange = False
                End Try
            End If

            MyBase.OnResourcePropertyChanged(e)

        End Sub

        ''' <summary>
        ''' Base validation runs first. An active resource whose enumeration cannot be resolved
        ''' throws InvalidConfigurationException; an inactive one passes.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            If Active AndAlso IsEnumActive = False Then
                Throw New InvalidConfigurationException("A valid enumeration must be configured for the Multi State Value to work properly.")
            End If
        End Sub

    End Class

    ''' <summary>
    ''' PID loop object, exposed as a BACnet Loop object. It holds tuning, saturation, COV and
    ''' legacy hidden properties, and its ObjectUnit code decides both ResourceFormat and the unit
    ''' of CovIncrement.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("Pid Loop")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <Braretix.Gpl.Model.Configuration.Common.ResourceConfigurationInfo("Pid")> _
    Public Class BacnetPidResource
        Inherits BacnetObjectResource

        Public ReadOnly Property ProportionalBand() As ScalarProperty
            Get
                Return CType([Properties]("ProportionalBand"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property IntegralTime() As Common.ScalarWithUnitsProperty
            Get
                Return CType([Properties]("IntegralTime"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property DerivativeTime() As Common.ScalarWithUnitsProperty
            Get
                Return CType([Properties]("DerivativeTime"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property Deadband() As ScalarProperty
            Get
                Return CType([Properties]("DeadBand"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property Bias() As Common.ScalarWithUnitsProperty
            Get
                Return CType([Properties]("Bias"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property RampTime() As Common.ScalarWithUnitsProperty
            Get
                Return CType([Properties]("RampTime"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property SaturationTime() As Common.ScalarWithUnitsProperty
            Get
                Return CType([Properties]("SaturationTime"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property Options() As BitFieldProperty
            Get
                Return CType([Properties]("Options"), BitFieldProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return CType(Properties.Item("ObjectName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ObjectUnit As ScalarProperty
            Get
                Return CType(Properties.Item("ObjectUnit"), ScalarProperty)
            End Get
        End Property


#Region "Cov"

        Public ReadOnly Property CovPeriod() As Common.ScalarWithUnitsProperty
            Get
                Return CType([Properties]("CovPeriod"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime() As Common.ScalarWithUnitsProperty
            Get
                Return CType([Properties]("CovMinSendTime"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovIncrement() As Common.ScalarWithUnitsProperty
            Get
                Return CType([Properties]("CovIncrement"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

#End Region

#Region "Hidden Properties"

        Public Overrides ReadOnly Property ObjectType() As ScalarProperty
            Get
                Return CType(Properties("ObjectType"), ScalarProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return CType([Properties]("Visible"), BooleanProperty)
            End Get
        End Property

#End Region

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ' Deserialization constructor.
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' Call the "ResourceVariable" constructor.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Unlike the value classes, this class adds its own properties before
        ''' MyBase.InitializeProperties, so they already exist while the base initialization runs.
        ''' The defaults are assigned afterwards, and the final Save commits them.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            [Properties].Add(New ScalarProperty(Me, "ProportionalBand", ScalarPropertyType.Real32Bits))
            [Properties].Add(New Common.ScalarWithUnitsProperty(Me, "IntegralTime", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.Seconds)))
            [Properties].Add(New Common.ScalarWithUnitsProperty(Me, "DerivativeTime", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.Seconds)))
            [Properties].Add(New ScalarProperty(Me, "DeadBand", ScalarPropertyType.Real32Bits))
            [Properties].Add(New Common.ScalarWithUnitsProperty(Me, "Bias", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.PercentageUnits)))
            [Properties].Add(New Common.ScalarWithUnitsProperty(Me, "RampTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.Seconds)))
            [Properties].Add(New Common.ScalarWithUnitsProperty(Me, "SaturationTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.Seconds)))
            ' Options has three bits, which are named in order just below.
            [Properties].Add(New BitFieldProperty(Me, "Options", 3))
            [Properties].Add(New Braretix.Gpl.Model.Configuration.StringProperty(Me, "ObjectName", 32))
            [Properties].Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            [Properties].Add(New Common.ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.Seconds)))
            [Properties].Add(New Common.ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.Seconds)))
            [Properties].Add(New Common.ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(Braretix.Network.Data.Units.EngineeringUnits.PercentageUnits)))
            [Properties].Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits)) 'Hidden legacy property
            [Properties].Add(New BooleanProperty(Me, "Visible")) 'Hidden legacy property
            MyBase.InitializeProperties()

            Me.Options.Bits(0).ChangeName("ReverseAction")
            Me.Options.Bits(1).ChangeName("SaturationLowLimitEnabled")
            Me.Options.Bits(2).ChangeName("SaturationHighLimitEnabled")

            Me.ProportionalBand.Value = 4
            Me.IntegralTime.Value = 300
            Me.DerivativeTime.Value = 0
            Me.Deadband.Value = 0
            Me.Bias.Value = 0
            ' The time-based properties have their seconds unit frozen; the three COV properties
            ' have their units frozen further down.
            Me.IntegralTime.FreezeUnits = True
            Me.DerivativeTime.FreezeUnits = True
            Me.RampTime.FreezeUnits = True
            Me.SaturationTime.FreezeUnits = True
            Me.ObjectType.Value = 0
            Me.ChangeIndex(Me.Index)
            ' The default name is the display name followed by Index + 1; for example, index 0
            ' gets "<display name> 1".
            Me.ObjectName.Value = $"{ResourceManager.GetResourceDisplayName(Me.GetType)} {Me.Index + 1}"
            ' The legacy Visible flag is kept out of the binary stream and set to False.
            Me.Visible.IncludeInBinaryStream = False
            Me.Visible.Value = False


            CovMinSendTime.Value = 5
            CovPeriod.Value = 600
            CovIncrement.Value = 5
            ' The initial unit code is 98, which InternalSave turns into an
            ' EngineeringUnitsFormat.
            ObjectUnit.Value = 98

            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            CovIncrement.FreezeUnits = True

            Save()

        End Sub

        ''' <summary>
        ''' The old value is captured before the base read, so listeners receive both the old value
        ''' and the newly read one. The notification is raised after every read, even when the value
        ''' is unchanged.
        ''' </summary>
        Protected Overrides Sub ReadDataPropertyFromStream(stream As System.IO.MemoryStream, prop As ResourceProperty, saveAfter As Boolean)
            Dim oldValue = prop.Value
            MyBase.ReadDataPropertyFromStream(stream, prop, saveAfter)
            prop.NotifyValueChanged(prop, New PropertyValueChangedEventArgs(prop, oldValue, prop.Value))
        End Sub

        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Analog
        End Function

        Public Overrides Function GetObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier
            ' The Loop instance number is Index + 1, so index 0 becomes Loop instance 1, which
            ' matches the numbering in the default ObjectName.
            Return New Network.Data.Bacnet.ObjectIdentifier(Network.Data.Bacnet.ObjectType.[Loop], Index + 1)
        End Function

        ''' <summary>
        ''' PID loops never have a priority table, whatever the platform.
        ''' </summary>
        Public Overrides Function HasPriorityTable() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' This is the same unit-code-to-format rule as the analog class: code 95 clears the
        ''' format.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()

            If ObjectUnit.Value <> 95 Then
                ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
            Else
                ResourceFormat = Nothing
            End If

        End Sub

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            If (e.PropertyName = "ResourceFormat") AndAlso (TypeOf e.NewValue Is EngineeringUnitsFormat) Then
                Dim engUnits As EngineeringUnitsFormat = DirectCast(e.NewValue, EngineeringUnitsFormat)

                ' As in the analog class, unit ids above 255 leave ObjectUnit unchanged.
                If (engUnits.Units.Id <= 255) Then ' Make sure that we avoid degrees F/C.

                    ObjectUnit.Value = engUnits.Units.Id
                    ObjectUnit.Save()
                End If
            End If

        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Any ObjectUnit change sets a new base unit for CovIncrement, so the COV threshold
            ' follows the object's unit.
            If e.Property Is ObjectUnit Then
                Me.UpdateCovIncrementUnit()
            End If

        End Sub

        Protected Overrides Sub OnAfterDeserialization(info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            ' This applies the same unit update after loading, so CovIncrement matches the
            ' restored ObjectUnit.
            Me.UpdateCovIncrementUnit()
        End Sub

        ''' <summary>
        ''' Unit code 95 removes the base unit, and any other code is looked up through
        ''' UnitsManager. The closing notification, sent with no event args, tells listeners that
        ''' CovIncrement's unit has switched.
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            If ObjectUnit.Value = 95 Then
                ' Apply no unit to the CovIncrement.
                CovIncrement.SetBaseUnits(Nothing)
            Else
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(ObjectUnit.Value))
            End If

            CovIncrement.NotifyValueChanged(CovIncrement, Nothing)
        End Sub

    End Class

End Namespace
