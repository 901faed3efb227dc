' Models one input point of an EnOcean device as a property-bag component whose editable
' configuration (offset, range, options, default value and min/max range) is driven by the
' device's profile. The profile input is found by matching the point's name against the input
' names of the owning EnOceanDeviceResource's device type. Its entries switch individual
' properties to operational and set their units, allowed ranges and choice lists. The point also
' carries a BACnet/IP resource reference whose predicates limit which resources it may bind to,
' and whose resource manager comes from the nearest owning device resource. Because the owner is
' unknown at construction and during deserialization, SetupPoint must run once the point sits
' under a device resource to apply the profile and the manager.
Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Model.Configuration.IP.EnOcean
    ''' <summary>
    ''' Written to XML as a "Point" element through EnOceanPointXmlWriter, and given
    ''' DefaultPointName as its name when created without one.
    ''' </summary>
    <Serializable> _
    <ObjectXmlWriter(GetType(EnOceanPointXmlWriter))> _
    <XmlElementName("Point")> _
    <DefaultName(EnOceanPoint.DefaultPointName)> _
    Public Class EnOceanPoint : Inherits [Shared].Properties.Component

#Region "PROPERTIES"

        ''' <summary>
        ''' Besides being the declared default name, this text is restored when the name is cleared,
        ''' and IsDefaultName tests it as a prefix, so "EnOcean Point 3" still counts as a default
        ''' name.
        ''' </summary>
        Public Const DefaultPointName As String = "EnOcean Point"
        ''' <summary>
        ''' Excluded from binary serialization and assigned in InitializeProperties, so it stays
        ''' Nothing until that method has run.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceReferenceProp As GenericProperty(Of BacnetIPResourceReference)

#Region "Name"

        ''' <summary>
        ''' Overridden only to attach attributes: the name is shown under General, is never
        ''' operational, and is stored as an XML attribute.
        ''' </summary>
        <DisplayName("Name")> _
        <Category("General")> _
        <[Shared].Properties.Operational(False, PropertyOperationState.None)> _
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

#End Region

#Region "Id"

        ''' <summary>
        ''' Hidden from the property grid and from reports, but still stored as an XML attribute;
        ''' nothing in this class assigns it.
        ''' </summary>
        <Browsable(False)> _
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        <Reportable(False)> _
        Public ReadOnly Property Id() As GenericProperty(Of Integer)
            Get
                ' Every property getter looks up its property by the key string registered in
                ' InitializeProperties, so the two must be renamed together.
                Return CType(Properties("Id"), GenericProperty(Of Integer))
            End Get
        End Property

#End Region

#Region "Offset"

        ''' <summary>
        ''' Declared non-operational; SetDisplayableProperties makes it operational only when the
        ''' device profile lists an Offset entry for this input.
        ''' </summary>
        <Category("Configuration")> _
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        <[Shared].Properties.ValueRepresentation([Shared].Properties.ValueRepresentation.Direct)> _
        <[Shared].Properties.Operational(False)> _
        Public Overridable ReadOnly Property Offset() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("Offset"), PropertyWithUnits(Of Single))
            End Get
        End Property

#End Region

#Region "Range"
        'I'm not going to give the range a set value. It is going to be changed
        'using the unit profile property.

        <Category("Configuration")> _
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        <[Shared].Properties.ValueRepresentation([Shared].Properties.ValueRepresentation.Direct)> _
        <[Shared].Properties.Operational(False)> _
        Public Overridable ReadOnly Property Range() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("Range"), GenericProperty(Of Integer))
            End Get
        End Property

#End Region

#Region "Options"

        ''' <summary>
        ''' Becomes operational only when the profile describes it as UInt8, and its value also
        ''' decides whether Default is operational for "Button" points (see OnOptionsChanged).
        ''' </summary>
        <Category("Configuration")> _
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        <[Shared].Properties.ValueRepresentation([Shared].Properties.ValueRepresentation.Direct)> _
        <[Shared].Properties.Operational(False)> _
        Public Overridable ReadOnly Property Options() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("Options"), GenericProperty(Of Integer))
            End Get
        End Property

#End Region

#Region "Default"

        ''' <summary>
        ''' Units, operational state and the list of choices all come from the profile in
        ''' SetDisplayableProperties, and OnOptionsChanged can later override the operational state.
        ''' </summary>
        <Category("Configuration")> _
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        <[Shared].Properties.Operational(False)> _
        Public ReadOnly Property [Default]() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("Default"), PropertyWithUnits(Of Single))
            End Get
        End Property

#End Region

#Region "MinValue"

        ''' <summary>
        ''' Profile entries are matched against this property's DisplayName, both here and for
        ''' MaxValue, so the displayed text and the profile's property names have to agree.
        ''' </summary>
        <DisplayName("Min range")> _
        <Category("Configuration")> _
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        <[Shared].Properties.Operational(False)> _
        Public ReadOnly Property MinValue() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("MinValue"), PropertyWithUnits(Of Single))
            End Get
        End Property

#End Region

#Region "MaxValue"

        <DisplayName("Max range")> _
        <Category("Configuration")> _
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        <[Shared].Properties.Operational(False)> _
        Public ReadOnly Property MaxValue() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("MaxValue"), PropertyWithUnits(Of Single))
            End Get
        End Property

#End Region

#Region "Resource Reference"

        ''' <summary>
        ''' Returns the cached field rather than looking the property up; the reference cannot
        ''' itself be bound and is shown merged into its parent under Resource Binding.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)> _
        <[Shared].Properties.BindableProperty(False)> _
        <[Shared].Properties.MergeInParent(True)> _
        <Category("Resource Binding")> _
        Public Overridable ReadOnly Property ResourceReference() As GenericProperty(Of BacnetIPResourceReference)
            Get
                Return m_ResourceReferenceProp
            End Get
        End Property

#End Region

#Region "ResourceManager"

        ''' <summary>
        ''' Walks up the owner chain to the nearest EnOceanDeviceResource and returns its manager,
        ''' or Nothing while the point has no such owner.
        ''' </summary>
        Private ReadOnly Property ResourceManager() As ResourceManager
            Get
                Dim resource As EnOceanDeviceResource = Me.NearestOwner(Of EnOceanDeviceResource)()
                Return If(resource Is Nothing, Nothing, resource.ResourceManager)
            End Get
        End Property

#End Region

#End Region

#Region "CONSTRUCTORS"

        ''' <summary>
        ''' Creates a point without any profile-based setup; SetupPoint applies it once the point
        ''' has been placed under a device resource.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' deviceInputInfo must not be Nothing, because its Name is read straight away.
        ''' </summary>
        Public Sub New(ByVal deviceInputInfo As EnOceanDeviceInputInfo)
            ' AdjustName passes the current name as the old name, so its prefix test always holds
            ' and, outside deserialization, the point always takes the input's name.
            AdjustName(deviceInputInfo.Name)
            ' The input info is applied directly, since no owner exists yet to look the profile up
            ' through.
            SetDisplayableProperties(deviceInputInfo)

            ' Only construction seeds MinValue and MaxValue values from the profile defaults;
            ' SetupPoint later applies attributes and units but never resets these values.
            ' DefaultValue is converted with VB rules, so non-numeric text throws.
            Dim minRangeInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.Name = MinValue.DisplayName).FirstOrDefault
            If minRangeInfo IsNot Nothing Then
                MinValue.Value = CType(minRangeInfo.DefaultValue, Single)
            End If
            Dim maxRangeInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.Name = MaxValue.DisplayName).FirstOrDefault
            If maxRangeInfo IsNot Nothing Then
                MaxValue.Value = CType(maxRangeInfo.DefaultValue, Single)
            End If
        End Sub

        ''' <summary>
        ''' Restores the stored property values through the base class; profile attributes and the
        ''' resource manager are not applied here and need SetupPoint.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "OVERRIDES"

        ''' <summary>
        ''' Needs an owning EnOceanDeviceResource; without one the manager becomes Nothing and the
        ''' profile step does nothing. The reference's Value must already exist.
        ''' </summary>
        Public Sub SetupPoint()
            Me.ResourceReference.Value.ResourceManager = ResourceManager
            SetDisplayableProperties()
        End Sub

        ''' <summary>
        ''' The base properties, such as Name, are registered first; each key added here must match
        ''' the string used by the corresponding getter.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of Integer)(Me, "Id"))
            AddProperty(New PropertyWithUnits(Of Single)(Me, "Offset"))
            AddProperty(New GenericProperty(Of Integer)(Me, "Options"))
            AddProperty(New PropertyWithUnits(Of Single)(Me, "Default"))
            AddProperty(New GenericProperty(Of Integer)(Me, "Range"))
            AddProperty(New PropertyWithUnits(Of Single)(Me, "MinValue"))
            AddProperty(New PropertyWithUnits(Of Single)(Me, "MaxValue"))

            ' The field is filled before AddProperty so that ResourceReference returns the live
            ' property from here on. Attaching wires this point's predicates into the new
            ' reference straight away.
            m_ResourceReferenceProp = New GenericProperty(Of BacnetIPResourceReference)(Me, "ResourceReference", New BacnetIPResourceReference(True))
            AddProperty(m_ResourceReferenceProp)
            AttachResourceReference(m_ResourceReferenceProp.Value)
        End Sub

#End Region

#Region " Props "

        ''' <summary>
        ''' When the point is detached, the reference's manager is cleared so it stops resolving
        ''' against the former device. Re-attaching does not restore the manager; SetupPoint does.
        ''' </summary>
        Protected Overrides Sub OnOwnerChanged(ByVal oldOwner As Object, ByVal newOwner As Object)
            MyBase.OnOwnerChanged(oldOwner, newOwner)

            If newOwner Is Nothing Then
                Me.ResourceReference.Value.ResourceManager = Nothing
            End If
        End Sub

        ''' <summary>
        ''' RootEvent is checked so that replacing the whole reference object also moves the
        ''' predicates and the manager from the old reference to the new one. The name and options
        ''' reactions run before the base handling.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
            If e.RootEvent.Property Is ResourceReference AndAlso e.RootEvent.ValueChanged Then
                DetachResourceReference(CType(e.RootEvent.OldValue, ResourceReference))
                AttachResourceReference(CType(e.RootEvent.NewValue, ResourceReference))
            End If

            If e.Property Is Name Then
                OnNameChanged(e)
            ElseIf e.Property Is Options Then
                OnOptionsChanged(e)
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Clearing the name restores DefaultPointName. The old name is empty, so AdjustName's
        ''' first test holds and the name is set.
        ''' </summary>
        Private Sub OnNameChanged(ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
            If String.IsNullOrEmpty(CType(e.Property.Value, String)) Then
                AdjustName(DefaultPointName)
            End If
        End Sub

        ''' <summary>
        ''' Example: for "Button 1", Options = 1 makes Default operational, while any other value
        ''' makes it non-operational in every state except Configuration. For points not starting
        ''' with "Button", any Options change gives Default a non-operational attribute, whatever
        ''' the profile set.
        ''' </summary>
        Private Sub OnOptionsChanged(ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
            If Name.Value.StartsWith("Button") AndAlso Options.Value = 1 Then
                [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(True))
            Else
                [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.All Xor PropertyOperationState.Configuration))
            End If
        End Sub

        Private Sub AdjustName(ByVal newName As String)
            AdjustName(Name.Value, newName)
        End Sub

        ''' <summary>
        ''' Skipped while deserializing so that loaded names survive. Otherwise the name is replaced
        ''' when it is empty, still a default name, or starts with oldName; for example, old
        ''' "Button" with current "Button 2" is replaced by newName.
        ''' </summary>
        Private Sub AdjustName(ByVal oldName As String, ByVal newName As String)
            If InDeserializationProcess Then Return

            If String.IsNullOrEmpty(oldName) OrElse IsDefaultName() OrElse Name.Value.StartsWith(oldName) Then
                Name.FastSetValue(newName)
            End If
        End Sub

        ''' <summary>
        ''' A prefix test, so numbered variants of the default name also count; Name.Value must not
        ''' be Nothing here.
        ''' </summary>
        Private Function IsDefaultName() As Boolean
            Return Name.Value.StartsWith(DefaultPointName)
        End Function

        Private Function GetDefaultPointName() As String
            Return DefaultPointName
        End Function


        ''' <summary>
        ''' Properties whose OperationalAttribute marks them non-operational skip base validation
        ''' entirely, so, for example, MinValue's range is only enforced once the profile has made
        ''' it operational. Properties without the attribute are always validated.
        ''' </summary>
        Public Overrides Sub ValidateProperty(ByVal prop As [Shared].Properties.ObjectProperty)
            Dim attr As [Shared].Properties.OperationalAttribute = prop.GetAttribute(Of [Shared].Properties.OperationalAttribute)()

            If attr Is Nothing OrElse attr.Operational Then
                MyBase.ValidateProperty(prop)
            End If
        End Sub

#Region " Find the device's resource to see if I can implement specifics"
        ''' <summary>
        ''' Returns Nothing when the point is not owned by a device resource.
        ''' </summary>
        Public Function GetDeviceResource() As EnOceanDeviceResource
            Return Me.NearestOwner(Of EnOceanDeviceResource)()
        End Function

        ''' <summary>
        ''' Reads the profile of the owning device's type and picks the first input whose name is a
        ''' prefix of the point's name, so "Button 2" matches an input named "Button". When several
        ''' inputs match, their order in the profile decides. The units are then converted to the
        ''' project's measurement system, with preserveValue False, even when no input matched.
        ''' </summary>
        Private Sub SetDisplayableProperties()
            Dim deviceResource As EnOceanDeviceResource = GetDeviceResource()
            If deviceResource IsNot Nothing Then
                Dim deviceInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(deviceResource.DeviceType.Value)
                If deviceInfo IsNot Nothing Then
                    Dim deviceInputInfo As EnOceanDeviceInputInfo = deviceInfo.DeviceInputs.Where(Function(input As EnOceanDeviceInputInfo) Name.Value.StartsWith(input.Name)).FirstOrDefault
                    SetDisplayableProperties(deviceInputInfo)
                    ChangeMeasurementSystem(deviceResource.Project.MeasurementSystem, False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each section below is independent: a profile entry matched by the property's
        ''' DisplayName, or by BoundProperty, configures that property, and a missing entry leaves
        ''' it unchanged. A Nothing input does nothing.
        ''' </summary>
        Private Sub SetDisplayableProperties(ByVal deviceInputInfo As EnOceanDeviceInputInfo)
            If deviceInputInfo IsNot Nothing Then
                Dim unitInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.Name = [Default].DisplayName).FirstOrDefault

                ' A Default entry makes Default operational. Its unit comes from that entry unless
                ' that is NoUnits, in which case the unit of the first entry whose BoundProperty
                ' matches "LookupTable.*YValue" is used. Units are unfrozen only around
                ' SetBaseUnits, the same pattern used for every unit change in this class.
                If unitInfo IsNot Nothing Then
                    [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(True))

                    If Not unitInfo.UnitId = CInt(Units.EngineeringUnits.NoUnits) Then
                        [Default].FreezeUnits = False
                        [Default].SetBaseUnits(Units.UnitsManager.GetUnit(CType(unitInfo.UnitId, Units.EngineeringUnits)))
                        [Default].FreezeUnits = True
                    Else
                        'Verify what unit the YValue uses
                        Dim inputUnitInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) Regex.IsMatch(prop.BoundProperty, "LookupTable.*YValue")).FirstOrDefault
                        If inputUnitInfo IsNot Nothing Then
                            Dim defaultUnit As Unit = Units.UnitsManager.GetUnit(CType(inputUnitInfo.UnitId, Units.EngineeringUnits))
                            ' A missing or NoUnits fallback unit leaves Default's units as they
                            ' were.
                            If defaultUnit IsNot Nothing AndAlso Not defaultUnit.Id = Units.EngineeringUnits.NoUnits Then
                                [Default].FreezeUnits = False
                                [Default].SetBaseUnits(defaultUnit)
                                [Default].FreezeUnits = True
                            End If
                        End If
                    End If
                End If

                ' Range is operational whenever the profile lists it. For UInt8 it gets a choice
                ' list of the entry's enumeration pairs (key as value, text as label). The lambda
                ' captures rangeInfo, so the list is rebuilt from that entry each time the
                ' provider is asked.
                Dim rangeInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.Name = Range.DisplayName).FirstOrDefault
                If rangeInfo IsNot Nothing Then
                    Range.AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                    'The range will be operational in all cases
                    If rangeInfo.Type = EnOceanDeviceInputPropertyType.UInt8 Then
                        Range.AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) rangeInfo.EnumerationValues.Select(Function(kvp) New [Shared].Properties.PropertyEnumMember(kvp.Key, kvp.Value)).ToList, True))
                    End If
                End If

                ' Offset is operational whenever listed. UInt8 gives it a choice list like Range,
                ' while String type sets its units from the entry's UnitId instead.
                Dim offsetInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.Name = Offset.DisplayName).FirstOrDefault
                If offsetInfo IsNot Nothing Then
                    Offset.AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                    'The offset will be operational in all cases
                    If offsetInfo.Type = EnOceanDeviceInputPropertyType.UInt8 Then
                        Offset.AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) offsetInfo.EnumerationValues.Select(Function(kvp) New [Shared].Properties.PropertyEnumMember(kvp.Key, kvp.Value)).ToList, True))
                    ElseIf offsetInfo.Type = EnOceanDeviceInputPropertyType.String Then
                        Offset.FreezeUnits = False
                        Offset.SetBaseUnits(Units.UnitsManager.GetUnit(CType(offsetInfo.UnitId, Units.EngineeringUnits)))
                        Offset.FreezeUnits = True
                    End If
                End If

                ' Unlike Range and Offset, Options becomes operational only for UInt8 entries; an
                ' entry of any other type leaves it non-operational.
                Dim optionsInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.Name = Options.DisplayName).FirstOrDefault
                If optionsInfo IsNot Nothing Then
                    If optionsInfo.Type = EnOceanDeviceInputPropertyType.UInt8 Then
                        Options.AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                        Options.AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) optionsInfo.EnumerationValues.Select(Function(kvp) New [Shared].Properties.PropertyEnumMember(kvp.Key, kvp.Value)).ToList, True))
                    End If
                End If

                ' MinValue, and MaxValue below, take their allowed range from the entry's
                ' MinimumValue and MaximumValue and their units from its UnitId.
                Dim minRangeInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.Name = MinValue.DisplayName).FirstOrDefault
                If minRangeInfo IsNot Nothing Then
                    MinValue.AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                    MinValue.AddAttribute(New [Shared].Properties.RangeAttribute(minRangeInfo.MinimumValue, minRangeInfo.MaximumValue))
                    MinValue.FreezeUnits = False
                    MinValue.SetBaseUnits(Units.UnitsManager.GetUnit(CType(minRangeInfo.UnitId, Units.EngineeringUnits)))
                    MinValue.FreezeUnits = True
                End If

                Dim maxRangeInfo As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.Name = MaxValue.DisplayName).FirstOrDefault
                If maxRangeInfo IsNot Nothing Then
                    MaxValue.AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                    MaxValue.AddAttribute(New [Shared].Properties.RangeAttribute(maxRangeInfo.MinimumValue, maxRangeInfo.MaximumValue))
                    MaxValue.FreezeUnits = False
                    MaxValue.SetBaseUnits(Units.UnitsManager.GetUnit(CType(maxRangeInfo.UnitId, Units.EngineeringUnits)))
                    MaxValue.FreezeUnits = True
                End If

                ' The first entry whose BoundProperty ends with "ConversionType" selects how
                ' Default is offered. Its DefaultValue text is parsed by member name (numeric text
                ' is accepted too), and text that is neither throws from Enum.Parse.
                Dim conversionType As EnOceanDeviceInputPropertyInfo = deviceInputInfo.DeviceProperties.Where(Function(prop As EnOceanDeviceInputPropertyInfo) prop.BoundProperty.EndsWith("ConversionType")).FirstOrDefault
                If conversionType IsNot Nothing Then
                    Select Case CType([Enum].Parse(GetType(EnOceanDeviceInputConversionType), CType(conversionType.DefaultValue, String)), EnOceanDeviceInputConversionType)
                        ' "Button" points follow the same Options = 1 rule as OnOptionsChanged and
                        ' offer the "RockerSwitchMomentary" enumeration. All other points offer a
                        ' two-value list: 0 is Inactive and 1 is Active.
                        Case EnOceanDeviceInputConversionType.DeviceProfile
                            'Setup the Default property for Rocker Switch Momentary
                            If Name.Value.StartsWith("Button") Then
                                [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(Options.Value = 1))
                                [Default].AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) EnOceanDeviceProfileManager.GetDeviceEnumeration("RockerSwitchMomentary").Members.Select(Function(member As FixedValueEnumerationMember) New [Shared].Properties.PropertyEnumMember(member.NumericValue, member.TextValue)).ToList, True))
                            Else
                                'Setup the Default property for all the other kinds of outputs
                                [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                                [Default].AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) New [Shared].Properties.PropertyEnumMember() {New [Shared].Properties.PropertyEnumMember(0.0, "Inactive"), _
                                                                                                                                  New [Shared].Properties.PropertyEnumMember(1.0, "Active")}.ToList, True))
                            End If
                        ' Names are compared for exact equality here, unlike the prefix matching
                        ' elsewhere, so "FanSpeed 2" gets no choice list. Other names, and other
                        ' conversion types, leave Default as configured above. "PIR" uses the
                        ' "PIRStatus" enumeration.
                        Case EnOceanDeviceInputConversionType.LookupTable
                            'Setup for the LookupTable
                            'Add the different types depending on the name of the input.
                            If Me.Name.Value = "FanSpeed" Then
                                'Setup Default for Lookup table - FanSpeed
                                [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                                [Default].AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) EnOceanDeviceProfileManager.GetDeviceEnumeration("FanSpeed").Members.Select(Function(member As FixedValueEnumerationMember) New [Shared].Properties.PropertyEnumMember(member.NumericValue, member.TextValue)).ToList, True))
                            ElseIf Me.Name.Value = "SupplyVoltage" Then
                                'Setup Default for Lookup table - SupplyVoltage
                                [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                                [Default].AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) EnOceanDeviceProfileManager.GetDeviceEnumeration("SupplyVoltage").Members.Select(Function(member As FixedValueEnumerationMember) New [Shared].Properties.PropertyEnumMember(member.NumericValue, member.TextValue)).ToList, True))
                            ElseIf Me.Name.Value = "InputStatus" Then
                                'Setup Default for Lookup table - InputStatus
                                [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                                [Default].AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) EnOceanDeviceProfileManager.GetDeviceEnumeration("InputStatus").Members.Select(Function(member As FixedValueEnumerationMember) New [Shared].Properties.PropertyEnumMember(member.NumericValue, member.TextValue)).ToList, True))
                            ElseIf Me.Name.Value = "PIR" Then
                                'Setup Default for Lookup table - PIR
                                [Default].AddAttribute(New [Shared].Properties.OperationalAttribute(True))
                                [Default].AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function(op) EnOceanDeviceProfileManager.GetDeviceEnumeration("PIRStatus").Members.Select(Function(member As FixedValueEnumerationMember) New [Shared].Properties.PropertyEnumMember(member.NumericValue, member.TextValue)).ToList, True))
                            End If
                    End Select
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only properties with units that are not Nothing are converted, each unfrozen just for
        ''' the switch. With preserveValue True, the value read before the switch is assigned back
        ''' afterwards; SetDisplayableProperties passes False, so the value stays as the unit change
        ''' left it.
        ''' </summary>
        Public Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem, ByVal preserveValue As Boolean)
            For Each objProp As [Shared].Properties.ObjectProperty In Me.Properties
                Dim propWithUnits As IPropertyWithUnits = TryCast(objProp, IPropertyWithUnits)
                If propWithUnits IsNot Nothing AndAlso propWithUnits.Units IsNot Nothing Then
                    'Save the current value
                    Dim actualValue As Object = objProp.Value
                    propWithUnits.FreezeUnits = False
                    propWithUnits.ChangeMeasurementSystem(newSystem)
                    propWithUnits.FreezeUnits = True

                    If preserveValue Then
                        objProp.Value = actualValue
                    End If
                End If
            Next
        End Sub
#End Region

#End Region

#Region "Manage Resource References"
        ''' <summary>
        ''' Routes the reference's three resource checks to this point's methods. During
        ''' deserialization the manager is not assigned here and is left for SetupPoint.
        ''' </summary>
        Private Sub AttachResourceReference(ByVal reference As ResourceReference)
            If reference IsNot Nothing Then
                reference.ResourceTypePredicate = AddressOf CanReferenceResourceType
                reference.ResourcePredicate = AddressOf CanReferenceResource
                reference.ResourceFilterPredicate = AddressOf FilterResource

                If Not InDeserializationProcess Then reference.ResourceManager = ResourceManager
            End If
        End Sub

        ''' <summary>
        ''' Mirrors AttachResourceReference, so that a replaced reference no longer calls back into
        ''' this point.
        ''' </summary>
        Private Sub DetachResourceReference(ByVal reference As ResourceReference)
            If reference IsNot Nothing Then
                If Not InDeserializationProcess Then reference.ResourceManager = Nothing

                reference.ResourceTypePredicate = Nothing
                reference.ResourcePredicate = Nothing
                reference.ResourceFilterPredicate = Nothing
            End If
        End Sub

        Private Function CanReferenceResourceType(ByVal resource As ResourceUsageInfo) As Boolean
            Return IsResourceReferenceCompatible(resource)
        End Function

        ''' <summary>
        ''' Besides being an allowed kind, the resource's concrete type full name must equal the
        ''' type name already stored in the reference.
        ''' </summary>
        Private Function CanReferenceResource(ByVal resource As ResourceUsageInfo) As Boolean
            Return CanReferenceResourceType(resource) AndAlso ResourceReference.Value.ResourceTypeName.Value = resource.GetType.FullName
        End Function

        ''' <summary>
        ''' Returns True for resources whose configuration the reference reports as incompatible.
        ''' </summary>
        Private Function FilterResource(ByVal resource As ResourceUsageInfo) As Boolean
            Return Not IsResourceReferenceConfigurationCompatible(resource)
        End Function

        ''' <summary>
        ''' Each of the five allowed types and the resource's own type is resolved through the
        ''' resource's platform, and then exact equality is checked. A type that resolves to
        ''' anything other than one of the five does not match. The array is rebuilt on every call.
        ''' </summary>
        Private Function IsResourceReferenceCompatible(ByVal resource As ResourceUsageInfo) As Boolean
            Return New Type() {
                Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(BacnetIPAnalogValueResource)),
                Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(BacnetIPBinaryValueResource)),
                Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(BacnetIPMultiStateValueResource)),
                Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(InternalVariableResource)),
                Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(BacnetIPHardwareOutputResource))
                   }.Contains(Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, resource.GetType))
        End Function

        ''' <summary>
        ''' Delegates the configuration check to the current reference value, which must not be
        ''' Nothing.
        ''' </summary>
        Private Function IsResourceReferenceConfigurationCompatible(ByVal resource As ResourceUsageInfo) As Boolean
            Return ResourceReference.Value.IsResourceReferenceConfigurationCompatible(resource)
        End Function
#End Region

    End Class

End Namespace
