' Models one configured Modbus point: its settings live as named properties on the component, and
' the class keeps their editor metadata in step with each other. That metadata covers address
' ranges, hex display, read-only and operational flags, the allowed-value lists and the
' resource-reference visibility. InitializeProperties registers every property and attaches the
' resource reference. OnPropertyChanged then sends edits of the type and unit properties to small
' handlers, which call the Update helpers under the m_ManualChange guard. UpdateConfigurationState
' reapplies all the metadata at once, and it runs at initialization, from SetupPoint and after
' deserialization. Scale and offset are derived from the unit pair when both units are convertible
' within one group.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports System.ComponentModel


Namespace Configuration.IP

  <Serializable, [Shared].Properties.XmlElementName("Point"), DefaultName("Modbus Point"), ObjectXmlWriter(GetType(IPModbusPointXmlWriter))> Public Class IPModbusPoint
    Inherits [Shared].Properties.Component
    Implements IIPPointComponent

#Region "Properties"

    ''' <summary>
    ''' Re-exposes the base name property so it can satisfy the interface member as well.
    ''' </summary>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String) Implements IIPPointComponent.Name
      Get
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' The point's unique Id
    ''' </summary>
    <Browsable(False), XmlRepresentation, Reportable(False)> Public ReadOnly Property Id As GenericProperty(Of Integer) Implements IIPPointComponent.Id
      Get
        Return Properties("Id")
      End Get
    End Property

    <DisplayName("Address type"), Category("Address"), DefaultValue(ModbusPointAddressType.Decimal), XmlRepresentation, ValueRepresentation> Public ReadOnly Property AddressType As GenericProperty(Of ModbusPointAddressType)
      Get
        Return Properties("AddressType")
      End Get
    End Property

    ''' <summary>
    ''' The range given here is only the starting one; UpdateAddressRange reassigns it whenever the
    ''' address type or register type changes.
    ''' </summary>
    <DisplayName("Address"), Category("Address"), DefaultValue(1), XmlRepresentation, Range(0, 65535)> Public ReadOnly Property Address As GenericProperty(Of Integer)
      Get
        Return Properties("Address")
      End Get
    End Property

    <DisplayName("Register type"), Category("Type Definition"), DefaultValue(ModbusRegisterType.HoldingRegister), XmlRepresentation, ValueRepresentation> Public Overridable ReadOnly Property RegisterType As GenericProperty(Of ModbusRegisterType)
      Get
        Return Properties("RegisterType")
      End Get
    End Property

    ''' <summary>
    ''' The allowed values come from OnGetDataTypeList, so the choices depend on the current
    ''' RegisterType.
    ''' </summary>
    <DisplayName("Data type"), Category("Type Definition"), DefaultValue(ModbusPointDataType.Float), XmlRepresentation, CustomEnumProvider("OnGetDataTypeList", False, True), ValueRepresentation> Public Overridable ReadOnly Property DataType As GenericProperty(Of ModbusPointDataType)
      Get
        Return Properties("DataType")
      End Get
    End Property

    ''' <summary>
    ''' The allowed values come from OnGetAccessTypeList, so writable choices appear only for coil
    ''' and holding-register points.
    ''' </summary>
    <DisplayName("Access type"), Category("Type Definition"), DefaultValue(ModbusPointAccessType.ReadOnly), XmlRepresentation, CustomEnumProvider("OnGetAccessTypeList", False, True), ValueRepresentation> Public Overridable ReadOnly Property AccessType As GenericProperty(Of ModbusPointAccessType)
      Get
        Return Properties("AccessType")
      End Get
    End Property

    <DisplayName("Default value"), Category("Type Definition"), DefaultValue(0), XmlRepresentation> Public Overridable ReadOnly Property DefaultValue As GenericProperty(Of Single)
      Get
        Return Properties("DefaultValue")
      End Get
    End Property

    ''' <summary>
    ''' Units in the Device Microcontroller
    ''' </summary>
    <DisplayName("Data Units"), Category("Type Definition"), DefaultValue(EngineeringUnits.NoUnits), XmlRepresentation, ValueRepresentation, Operational(True)> Public Overridable ReadOnly Property DataUnits As GenericProperty(Of EngineeringUnits)
      Get
        Return Properties("DataUnits")
      End Get
    End Property

    ''' <summary>
    ''' Written to XML as pollingInterval; InitializeProperties fixes its unit to seconds and
    ''' freezes it.
    ''' </summary>
    <DisplayName("Update interval"), Category("Timing"), DefaultValue(10), XmlRepresentation, [Shared].Properties.XmlElementName("pollingInterval")> Public ReadOnly Property UpdateInterval As PropertyWithUnits(Of Single)
      Get
        Return Properties("UpdateInterval")
      End Get
    End Property

    ''' <summary>
    ''' Edits are checked by OnValidateScale, which rejects zero. When the unit pair allows
    ''' automatic scaling, this value is overwritten and made read-only.
    ''' </summary>
    <DisplayName("Scale"), Category("Programming Value"), DefaultValue(1), NumericPrecision(7), XmlRepresentation, Operational(True), CustomValidator("OnValidateScale"), [Shared].Properties.XmlElementName("ValueScale")> Public Overridable ReadOnly Property Scale As GenericProperty(Of Single)
      Get
        Return Properties("Scale")
      End Get
    End Property

    <DisplayName("Offset"), Category("Programming Value"), DefaultValue(0), NumericPrecision(7), XmlRepresentation, Operational(True), [Shared].Properties.XmlElementName("ValueOffset")> Public Overridable ReadOnly Property Offset As GenericProperty(Of Single)
      Get
        Return Properties("Offset")
      End Get
    End Property

    ''' <summary>
    ''' Units in the Programming Tool
    ''' </summary>
    <DisplayName("Units"), Category("Programming Value"), DefaultValue(EngineeringUnits.NoUnits), XmlRepresentation, ValueRepresentation, Operational(True)> Public Overridable ReadOnly Property ValueUnits As GenericProperty(Of EngineeringUnits)
      Get
        Return Properties("ValueUnits")
      End Get
    End Property

    ''' <summary>
    ''' Returns the cached field rather than looking the property up by name, and the field is set
    ''' once in InitializeProperties.
    ''' </summary>
    <Category("Resource Binding"), MergeInParent(True), BindableProperty(False), XmlRepresentation>
    Public ReadOnly Property ResourceReference As GenericProperty(Of BacnetIPResourceReference)
      Get
        Return m_ResourceReferenceProp
      End Get
    End Property

    ''' <summary>
    ''' Scaling applies only to read-only holding or input registers. For example, a read-write
    ''' holding register or any coil returns False.
    ''' </summary>
    Public Overridable ReadOnly Property IsScalingAvailable As Boolean
      Get
        Return (RegisterType.Value = ModbusRegisterType.HoldingRegister OrElse RegisterType.Value = ModbusRegisterType.InputRegister) AndAlso
               AccessType.Value = ModbusPointAccessType.ReadOnly
      End Get
    End Property

    ''' <summary>
    ''' Tells whether the scaling attributes are automatically computed based on the selected scalable units.
    ''' </summary>
    Private ReadOnly Property IsScalingAutomaticallyComputed As Boolean
      Get
        If Not IsScalingAvailable Then Return False
        Return IsScalingAutomaticallyComputable(DataUnits.Value, ValueUnits.Value)
      End Get
    End Property

    Public ReadOnly Property IsResourceReferenceAvailable As Boolean
      Get
        ' Walks up the owners to the nearest resource referrer; with no such owner the reference
        ' is unavailable.
        Dim p As IResourcesReferrer = Me.NearestOwner(Of IResourcesReferrer)
        Return p IsNot Nothing AndAlso p.SupportsResourcesReference AndAlso Me.AccessType.Value = ModbusPointAccessType.ReadOnly
      End Get
    End Property

    ReadOnly Property AreUnitsApplicable As Boolean
      Get
        Return Me.RegisterType.Value = ModbusRegisterType.HoldingRegister OrElse Me.RegisterType.Value = ModbusRegisterType.InputRegister
      End Get
    End Property

    ''' <summary>
    ''' Resolves through the nearest IPModbusDeviceResource owner and yields Nothing while the point
    ''' has no such owner.
    ''' </summary>
    Private ReadOnly Property ResourceManager As ResourceManager
      Get
        Dim parentDevice As ResourceUsageInfo = Me.NearestOwner(Of IPModbusDeviceResource)
        Return If(parentDevice IsNot Nothing, parentDevice.ResourceManager, Nothing)
      End Get
    End Property


#End Region

#Region "fields"

    ''' <summary>
    ''' Set while the handlers or the post-deserialization pass change properties, so the changes
    ''' they cause do not trigger the handlers again.
    ''' </summary>
    <NonSerialized()> Private m_ManualChange As Boolean
    <NonSerialized()> Private m_ResourceReferenceProp As GenericProperty(Of BacnetIPResourceReference)
    ''' <summary>
    ''' Unit groups whose members are never converted into each other automatically, even when both
    ''' units share the group.
    ''' </summary>
    Private Shared NonScalableUnitGroupNames As String() = {"Other", "Currency"}

#End Region

#Region "events"

#End Region

#Region "ctors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Serialization constructor, which defers entirely to the base component.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "overrides"

    ''' <summary>
    ''' Metadata updates are skipped during deserialization in InitializeProperties, so they are
    ''' applied here once the loaded values are present. The guard flag keeps the resulting changes
    ''' from running the handlers, and Finally always clears it and lets the base class finish.
    ''' </summary>
    Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
      Try
        m_ManualChange = True
        UpdateConfigurationState()
        Me.Save()
      Finally
        m_ManualChange = False
        MyBase.OnDeserializationProcessCompleted(context)
      End Try
    End Sub

#End Region

#Region "methods"
    ''' <summary>
    ''' Should be called to complete the object initialization
    ''' </summary>
    Public Sub SetupPoint()
      Me.ResourceReference.Value.ResourceManager = Me.ResourceManager
      Me.UpdateConfigurationState()
    End Sub

    ''' <summary>
    ''' On detachment the reference loses its resource manager; a new owner's manager is supplied
    ''' later through SetupPoint.
    ''' </summary>
    Protected Overrides Sub OnOwnerChanged(oldOwner As Object, newOwner As Object)
      MyBase.OnOwnerChanged(oldOwner, newOwner)
      If newOwner Is Nothing Then
        Me.ResourceReference.Value.ResourceManager = Nothing
      End If
    End Sub

    ''' <summary>
    ''' Each property is registered under the name its getter looks up, so a rename here must match
    ''' the getter's string.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      Me.AddProperty(New GenericProperty(Of Integer)(Me, "Id"))
      Me.AddProperty(New GenericProperty(Of ModbusPointAddressType)(Me, "AddressType"))
      Me.AddProperty(New GenericProperty(Of Integer)(Me, "Address"))
      Me.AddProperty(New GenericProperty(Of ModbusRegisterType)(Me, "RegisterType"))
      Me.AddProperty(New GenericProperty(Of ModbusPointDataType)(Me, "DataType"))
      Me.AddProperty(New GenericProperty(Of EngineeringUnits)(Me, "DataUnits"))
      Me.AddProperty(New GenericProperty(Of ModbusPointAccessType)(Me, "AccessType"))
      Me.AddProperty(New GenericProperty(Of Single)(Me, "DefaultValue"))
      Me.AddProperty(New PropertyWithUnits(Of Single)(Me, "UpdateInterval", EngineeringUnits.Seconds))
      Me.AddProperty(New GenericProperty(Of EngineeringUnits)(Me, "ValueUnits"))
      Me.AddProperty(New GenericProperty(Of Single)(Me, "Scale"))
      Me.AddProperty(New GenericProperty(Of Single)(Me, "Offset"))
      ' Resources binding
      m_ResourceReferenceProp = New GenericProperty(Of BacnetIPResourceReference)(Me, "ResourceReference", New BacnetIPResourceReference(True))
      Me.AddProperty(m_ResourceReferenceProp)


      Me.AttachResourceReference(m_ResourceReferenceProp.Value)

      Me.UpdateInterval.Units = UnitsManager.GetUnit(EngineeringUnits.Seconds)
      Me.UpdateInterval.FreezeUnits = True

      ' During deserialization the values are not yet loaded, so the metadata pass is left to
      ' OnDeserializationProcessCompleted.
      If Me.InDeserializationProcess = False Then
        UpdateConfigurationState()
      End If
      Me.Save()
    End Sub

    ''' <summary>
    ''' Bound by name through CustomEnumProvider on DataType. Coil and DiscreteInput offer only Bit,
    ''' and every register type offers the seven numeric types.
    ''' </summary>
    Protected Function OnGetDataTypeList() As List(Of PropertyEnumMember)
      Dim result As New List(Of PropertyEnumMember)
      Select Case Me.RegisterType.Value
        Case ModbusRegisterType.Coil, ModbusRegisterType.DiscreteInput
          result.Add(New PropertyEnumMember(ModbusPointDataType.Bit))
        Case Else
          result.Add(New PropertyEnumMember(ModbusPointDataType.Int16))
          result.Add(New PropertyEnumMember(ModbusPointDataType.Int32))
          result.Add(New PropertyEnumMember(ModbusPointDataType.Int64))
          result.Add(New PropertyEnumMember(ModbusPointDataType.UInt16))
          result.Add(New PropertyEnumMember(ModbusPointDataType.UInt32))
          result.Add(New PropertyEnumMember(ModbusPointDataType.Float))
          result.Add(New PropertyEnumMember(ModbusPointDataType.Double))
      End Select
      Return result
    End Function

    ''' <summary>
    ''' Bound by name through CustomEnumProvider on AccessType. ReadOnly is always offered, and
    ''' ReadWrite and WriteOnly are added only for Coil and HoldingRegister.
    ''' </summary>
    Protected Function OnGetAccessTypeList() As List(Of PropertyEnumMember)
      Dim result As New List(Of PropertyEnumMember)
      result.Add(New PropertyEnumMember(ModbusPointAccessType.ReadOnly))
      Select Case Me.RegisterType.Value
        Case ModbusRegisterType.Coil, ModbusRegisterType.HoldingRegister
          result.Add(New PropertyEnumMember(ModbusPointAccessType.ReadWrite))
          result.Add(New PropertyEnumMember(ModbusPointAccessType.WriteOnly))
      End Select
      Return result
    End Function

    ''' <summary>
    ''' Indicates whether the specified property value changed should be handled.
    ''' </summary>
    Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
      ' Refuses changes made by the handlers themselves, notifications that carry no actual value
      ' change, and changes made while loading.
      If Me.m_ManualChange Then Return False
      If Not e.RootEvent.ValueChanged Then Return False
      If Me.InDeserializationProcess Then Return False
      Return True
    End Function

    ''' <summary>
    ''' The resource reference is swapped before the guard, so old predicates are removed and new
    ''' ones installed even while m_ManualChange is set or loading is in progress.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      If ReferenceEquals(e.RootEvent.Property, Me.ResourceReference) AndAlso e.RootEvent.ValueChanged Then
        Me.DetachResourceReference(CType(e.RootEvent.OldValue, ResourceReference))
        Me.AttachResourceReference(CType(e.RootEvent.NewValue, ResourceReference))
      End If
      If Me.ShouldHandleChange(e) Then
        ' While the flag is set, properties changed inside a handler do not dispatch again.
        ' OnRegisterTypeChanged therefore calls UpdateDefaultValueRange itself after
        ' UpdateDataType may change DataType.
        m_ManualChange = True
        Try
          Select Case True
            ' Matches by reference on the changed property, because Select Case True runs the
            ' first case whose comparison holds.
            Case ReferenceEquals(e.Property, Me.RegisterType)
              OnRegisterTypeChanged(e)
            Case ReferenceEquals(e.Property, Me.AddressType)
              OnAddressTypeChanged(e)
            Case ReferenceEquals(e.Property, Me.DataType)
              OnDataTypeChanged(e)
            Case ReferenceEquals(e.Property, Me.AccessType)
              OnAccessTypeChanged(e)
            Case ReferenceEquals(e.Property, Me.DataUnits)
              OnDataUnitsChanged(e)
            Case ReferenceEquals(e.Property, Me.ValueUnits)
              OnValueUnitsChanged(e)
          End Select
        Finally
          m_ManualChange = False
        End Try
      End If

      ' The base notification runs in every case, including changes the guard ignored.
      MyBase.OnPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Scale and offset are recomputed when the new pair is computable. They are also recomputed
    ''' when computability is lost, and UpdateScalingValues then resets them to 1 and 0. They keep
    ''' any manual values only when neither the old nor the new pair was computable.
    ''' </summary>
    Private Sub OnValueUnitsChanged(e As PropertyValueChangedEventArgs)
      Dim wasScalingComputable As Boolean = IsScalingAutomaticallyComputable(DataUnits.Value, CType(e.OldValue, EngineeringUnits))
      Dim scaleOffsetCompatible As Boolean = IsScalingAutomaticallyComputable(DataUnits.Value, CType(e.NewValue, EngineeringUnits))
      If scaleOffsetCompatible OrElse wasScalingComputable <> scaleOffsetCompatible Then UpdateScalingValues()
      UpdateScalingVisibility()
      UpdateScalingReadOnly()
    End Sub

    Private Sub OnDataUnitsChanged(e As PropertyValueChangedEventArgs)
      ' If ValueUnits was tracking DataUnits, it follows the new data unit. For example, when both
      ' are NoUnits and DataUnits becomes some unit U, ValueUnits also becomes U. The pair then
      ' has equal ids, so it is not computable and no rescaling happens.
      If e.OldValue = ValueUnits.Value Then
        ValueUnits.Value = DataUnits.Value
      End If

      ' Evaluated after ValueUnits may have been updated above, so both checks use the current
      ' ValueUnits and the old or new DataUnits.
      Dim wasScalingComputable As Boolean = IsScalingAutomaticallyComputable(CType(e.OldValue, EngineeringUnits), ValueUnits.Value)
      Dim scaleOffsetCompatible As Boolean = IsScalingAutomaticallyComputable(CType(e.NewValue, EngineeringUnits), ValueUnits.Value)
      If scaleOffsetCompatible OrElse wasScalingComputable <> scaleOffsetCompatible Then UpdateScalingValues()
      UpdateScalingVisibility()
      UpdateScalingReadOnly()
    End Sub
    Private Sub OnDataTypeChanged(e As PropertyValueChangedEventArgs)
      UpdateDefaultValueRange()
    End Sub

    Private Sub OnAccessTypeChanged(e As PropertyValueChangedEventArgs)
      UpdateScalingVisibility()
      UpdateResourceReferenceVisibility()
    End Sub

    ''' <summary>
    ''' The address range and the hexadecimal display both depend on the address type.
    ''' </summary>
    Private Sub OnAddressTypeChanged(e As PropertyValueChangedEventArgs)
      UpdateAddressRange()
      UpdateAddressFormat()
    End Sub

    ''' <summary>
    ''' Order matters: UpdateDataType may change DataType, and UpdateDefaultValueRange then reads
    ''' the new DataType.
    ''' </summary>
    Private Sub OnRegisterTypeChanged(e As PropertyValueChangedEventArgs)
      UpdateAddressRange()
      UpdateDataType()
      UpdateDefaultValueRange()
      UpdateScalingVisibility()
    End Sub


#Region "Helpers"

    ''' <summary>
    ''' Gets whether the scale and offset attributes can be computed from unit Ids.
    ''' </summary>
    ''' <remarks>This absolutely requires the units to be valid BACnet units.</remarks>
    Private Shared Function IsScalingAutomaticallyComputable(dataUnitId As EngineeringUnits, valueUnitId As EngineeringUnits) As Boolean
      Dim dataUnit = UnitsManager.GetUnit(dataUnitId)
      Dim valueUnit = UnitsManager.GetUnit(valueUnitId)
      If dataUnit.Id = EngineeringUnits.NoUnits OrElse valueUnit.Id = EngineeringUnits.NoUnits Then Return False
      Return dataUnit.Id <> valueUnit.Id AndAlso
             dataUnit.Group.Name = valueUnit.Group.Name AndAlso
            Not NonScalableUnitGroupNames.Contains(dataUnit.Group.Name)
    End Function

    ''' <summary>
    ''' Leaves the ByRef arguments untouched and returns False when the pair is not computable.
    ''' Otherwise it converts via the unit factors; for example, data Scale 0.5 and Offset 10 with
    ''' value Scale 2 and Offset 4 give scale 0.25 and offset (10 - 4) / 2 = 3.
    ''' </summary>
    Private Shared Function TryComputeScaleAndOffset(dataUnitId As EngineeringUnits, valueUnitId As EngineeringUnits, ByRef scale As Single, ByRef offset As Single) As Boolean
      If Not IsScalingAutomaticallyComputable(dataUnitId, valueUnitId) Then Return False
      Dim dataUnit = UnitsManager.GetUnit(dataUnitId)
      Dim valueUnit = UnitsManager.GetUnit(valueUnitId)
      scale = CSng(dataUnit.Scale / valueUnit.Scale)
      offset = CSng((dataUnit.Offset - valueUnit.Offset) / valueUnit.Scale)
      Return True
    End Function

    ''' <summary>
    ''' Reapplies every piece of derived metadata from the current values; UpdateDataType is left
    ''' out, so no property value is changed here.
    ''' </summary>
    Protected Sub UpdateConfigurationState()
      UpdateAddressRange()
      UpdateAddressFormat()
      UpdateDefaultValueRange()
      UpdateScalingVisibility()
      UpdateScalingReadOnly()
      UpdateResourceReferenceVisibility()
    End Sub

    ''' <summary>
    ''' Only Hex adds a hexadecimal representation; Decimal and Modbus both show the plain number.
    ''' </summary>
    Private Sub UpdateAddressFormat()
      Select Case Me.AddressType.Value
        Case ModbusPointAddressType.Decimal
          Me.Address.RemoveAttribute(Of NumericRepresentationAttribute)()
        Case ModbusPointAddressType.Hex
          Me.Address.AddAttribute(New NumericRepresentationAttribute(NumericRepresentation.Hexadecimal))
        Case ModbusPointAddressType.Modbus
          Me.Address.RemoveAttribute(Of NumericRepresentationAttribute)()
      End Select
    End Sub

    ''' <summary>
    ''' Modbus addressing uses the register-type block, e.g. 40001 to 49999 for holding registers.
    ''' An unmatched register type under Modbus adds no range, and any other address type gets 0 to
    ''' 65535.
    ''' </summary>
    Private Sub UpdateAddressRange()
      If Me.AddressType.Value = ModbusPointAddressType.Modbus Then
        Select Case Me.RegisterType.Value
          Case ModbusRegisterType.Coil
            Me.Address.AddAttribute(New RangeAttribute(1, 9999))
          Case ModbusRegisterType.DiscreteInput
            Me.Address.AddAttribute(New RangeAttribute(10001, 19999))
          Case ModbusRegisterType.InputRegister
            Me.Address.AddAttribute(New RangeAttribute(30001, 39999))
          Case ModbusRegisterType.HoldingRegister
            Me.Address.AddAttribute(New RangeAttribute(40001, 49999))
        End Select
      Else
        Me.Address.AddAttribute(New RangeAttribute(0, 65535))
      End If
    End Sub

    ''' <summary>
    ''' Starts from 1 and 0 so that a non-computable pair resets scaling to identity, since
    ''' TryComputeScaleAndOffset leaves these untouched on failure.
    ''' </summary>
    Private Sub UpdateScalingValues()
      Dim scale As Single = 1.0F
      Dim offset As Single = 0.0F
      TryComputeScaleAndOffset(DataUnits.Value, ValueUnits.Value, scale, offset)
      Me.Scale.FastSetValue(scale)
      Me.Offset.FastSetValue(offset)
    End Sub

    ''' <summary>
    ''' The four scaling-related properties share one flag taken from IsScalingAvailable, so they
    ''' are shown or hidden together.
    ''' </summary>
    Private Sub UpdateScalingVisibility()
      Dim visible As Boolean = Me.IsScalingAvailable
      Me.Scale.AddAttribute(New OperationalAttribute(visible))
      Me.Offset.AddAttribute(New OperationalAttribute(visible))
      Me.DataUnits.AddAttribute(New OperationalAttribute(visible))
      Me.ValueUnits.AddAttribute(New OperationalAttribute(visible))
    End Sub

    ''' <summary>
    ''' Scale and offset become read-only only while they are derived from the units, and they
    ''' become editable again otherwise.
    ''' </summary>
    Private Sub UpdateScalingReadOnly()
      If IsScalingAutomaticallyComputed Then
        Me.Scale.AddAttribute(New ReadOnlyAttribute(True))
        Me.Offset.AddAttribute(New ReadOnlyAttribute(True))
      Else
        Me.Scale.RemoveAttribute(Of ReadOnlyAttribute)()
        Me.Offset.RemoveAttribute(Of ReadOnlyAttribute)()
      End If
    End Sub

    ''' <summary>
    ''' Both DataType and AccessType have allowed lists that depend on RegisterType, so change
    ''' notifications are raised for them after the register type changes.
    ''' </summary>
    Private Sub UpdateDataType()
      Select Case Me.RegisterType.Value
        Case ModbusRegisterType.Coil, ModbusRegisterType.DiscreteInput
          ' Coil and DiscreteInput offer only Bit. For register types the current DataType is kept
          ' unless it is Bit, which register types do not offer.
          Me.DataType.Value = ModbusPointDataType.Bit
        Case Else
          ' A register type cannot hold Bit, so a point coming from Coil or DiscreteInput switches
          ' to Float; any other data type is kept.
          If Me.DataType.Value = ModbusPointDataType.Bit Then Me.DataType.Value = ModbusPointDataType.Float
      End Select
      Me.AccessType.NotifyValueChanged(Me.AccessType, Nothing)
      Me.DataType.NotifyValueChanged(Me.DataType, Nothing)
    End Sub

    ''' <summary>
    ''' Integer types get zero decimal places and a range taken from that type's limits. Bit, Float
    ''' and Double drop the precision setting and use the Single range.
    ''' </summary>
    Protected Overridable Sub UpdateDefaultValueRange()
      Select Case Me.DataType.Value
        Case ModbusPointDataType.Bit
          Me.DefaultValue.RemoveAttribute(Of NumericPrecisionAttribute)()
          Me.DefaultValue.AddAttribute(New RangeAttribute(Single.MinValue, Single.MaxValue))
        Case ModbusPointDataType.Int16
          Me.DefaultValue.AddAttribute(New NumericPrecisionAttribute(0))
          Me.DefaultValue.AddAttribute(New RangeAttribute(Int16.MinValue, Int16.MaxValue, False))
        Case ModbusPointDataType.Int32
          Me.DefaultValue.AddAttribute(New NumericPrecisionAttribute(0))
          Me.DefaultValue.AddAttribute(New RangeAttribute(Int32.MinValue, Int32.MaxValue, False))
        Case ModbusPointDataType.Int64
          Me.DefaultValue.AddAttribute(New NumericPrecisionAttribute(0))
          Me.DefaultValue.AddAttribute(New RangeAttribute(Single.MinValue, Single.MaxValue, False))
        Case ModbusPointDataType.UInt16
          Me.DefaultValue.AddAttribute(New NumericPrecisionAttribute(0))
          Me.DefaultValue.AddAttribute(New RangeAttribute(UInt16.MinValue, UInt16.MaxValue, False))
        Case ModbusPointDataType.UInt32
          Me.DefaultValue.AddAttribute(New NumericPrecisionAttribute(0))
          Me.DefaultValue.AddAttribute(New RangeAttribute(UInt32.MinValue, UInt32.MaxValue, False))
        Case ModbusPointDataType.Float
          Me.DefaultValue.RemoveAttribute(Of NumericPrecisionAttribute)()
          Me.DefaultValue.AddAttribute(New RangeAttribute(Single.MinValue, Single.MaxValue))
        Case ModbusPointDataType.Double
          Me.DefaultValue.RemoveAttribute(Of NumericPrecisionAttribute)()
          Me.DefaultValue.AddAttribute(New RangeAttribute(Single.MinValue, Single.MaxValue))
      End Select
    End Sub

    ''' <summary>
    ''' Shown only when an owner supports resource references and the point is read-only, matching
    ''' IsResourceReferenceAvailable.
    ''' </summary>
    Private Sub UpdateResourceReferenceVisibility()
      Dim visible As Boolean = Me.IsResourceReferenceAvailable
      Me.ResourceReference.AddAttribute(New BrowsableAttribute(visible))
    End Sub

#End Region

#Region "API"

    ''' <summary>
    ''' With Modbus addressing the stored value is already the full address. Otherwise the
    ''' register-type block base is added, e.g. a HoldingRegister at address 5 gives 40005. Coils
    ''' and unmatched types return the address as stored.
    ''' </summary>
    Public Function GetModbusAddress() As Integer
      If Me.AddressType.Value = ModbusPointAddressType.Modbus Then
        Return Me.Address.Value
      Else
        Select Case Me.RegisterType.Value
          Case ModbusRegisterType.Coil
            Return Me.Address.Value
          Case ModbusRegisterType.DiscreteInput
            Return 10000 + Me.Address.Value
          Case ModbusRegisterType.InputRegister
            Return 30000 + Me.Address.Value
          Case ModbusRegisterType.HoldingRegister
            Return 40000 + Me.Address.Value
          Case Else
            Return Me.Address.Value
        End Select
      End If
    End Function


    ''' <summary>
    ''' Validation of the resource reference is skipped while the reference is not available, so an
    ''' unused binding raises no validation errors.
    ''' </summary>
    Public Overrides Sub ValidateProperty(prop As ObjectProperty)
      If ReferenceEquals(prop, Me.ResourceReference) Then
        If Me.IsResourceReferenceAvailable Then
          MyBase.ValidateProperty(prop)
        End If
      Else
        MyBase.ValidateProperty(prop)
      End If
    End Sub

    ''' <summary>
    ''' Bound by name through CustomValidator on Scale; it rejects zero by throwing.
    ''' </summary>
    Protected Sub OnValidateScale(prop As ObjectProperty, value As Single)
      If value = 0 Then
        Throw New Exception("Invalid value")
      End If

    End Sub

#End Region

#Region "Bindable Property"

    ''' <summary>
    ''' Installs the three callbacks the reference uses for choosing resources. The manager is
    ''' assigned only outside deserialization, and SetupPoint supplies it afterwards.
    ''' </summary>
    Private Sub AttachResourceReference(reference As ResourceReference)
      If reference Is Nothing Then Exit Sub
      reference.ResourceTypePredicate = AddressOf CanReferenceResourceType
      reference.ResourcePredicate = AddressOf CanReferenceResource
      reference.ResourceFilterPredicate = AddressOf FilterResource
      If Not Me.InDeserializationProcess Then
        reference.ResourceManager = Me.ResourceManager
      End If
    End Sub

    ''' <summary>
    ''' Mirrors AttachResourceReference: the manager is cleared only outside deserialization, while
    ''' the callbacks are always removed.
    ''' </summary>
    Private Sub DetachResourceReference(reference As ResourceReference)
      If reference Is Nothing Then Exit Sub
      If Not Me.InDeserializationProcess Then
        reference.ResourceManager = Nothing
      End If
      reference.ResourceTypePredicate = Nothing
      reference.ResourcePredicate = Nothing
      reference.ResourceFilterPredicate = Nothing
    End Sub

    Private Function CanReferenceResourceType(resource As ResourceUsageInfo) As Boolean
      Return IsResourceReferenceCompatible(resource)
    End Function

    ''' <summary>
    ''' Besides a compatible type, the resource's full type name must equal the type name already
    ''' stored in the reference.
    ''' </summary>
    Private Function CanReferenceResource(resource As ResourceUsageInfo) As Boolean
      Return CanReferenceResourceType(resource) AndAlso Me.ResourceReference.Value.ResourceTypeName.Value = resource.GetType.FullName
    End Function

    ''' <summary>
    ''' Returns True for resources whose configuration the current reference reports as
    ''' incompatible.
    ''' </summary>
    Private Function FilterResource(resource As ResourceUsageInfo) As Boolean
      Return Not IsResourceReferenceConfigurationCompatible(resource)
    End Function

    ''' <summary>
    ''' Both the resource's own type and the five accepted types are resolved through the resource's
    ''' platform before comparing. The match is an exact equality of resolved types, not an
    ''' inheritance check.
    ''' </summary>
    Private Function IsResourceReferenceCompatible(resource As ResourceUsageInfo) As Boolean
      Return New Type() {
        Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(BacnetIPAnalogValueResource)),
        Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(BacnetIPBinaryValueResource)),
        Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(BacnetIPMultiStateValueResource)),
        Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(InternalVariableResource)),
        Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, GetType(BacnetIPHardwareOutputResource))
      }.Contains(Platform.ResolveInheritedTypeSurrogate(resource.DevicePlatform, resource.GetType))
    End Function

    Private Function IsResourceReferenceConfigurationCompatible(resource As ResourceUsageInfo) As Boolean
      Return Me.ResourceReference.Value.IsResourceReferenceConfigurationCompatible(resource)
    End Function

#End Region


#End Region

  End Class

End Namespace
