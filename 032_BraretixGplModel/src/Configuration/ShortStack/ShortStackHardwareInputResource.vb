' Models one hardware input of a ShortStack device as a configurable resource. It holds the
' input's signal type, interpretation, options, lookup table, limits, COV settings, and the type
' and format of its output network variable. OnResourcePropertyChanged is guarded by
' m_ManualChange and re-derives the lookup table, signal type, minimum/maximum and signal limits
' for the chosen interpretation; GetConfigurationData repeats that derivation in a fixed order
' before the base class builds the device data. Setting Type or Format updates the output NV's
' format, the COV increment format and the conversion properties, and can reconfigure the device.
' Index arithmetic places the controller's own inputs before those of the extended-IO modules, and
' from this derives display names, NV names and the common NV that packs seven inputs.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.NV
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Units
Imports NLog
Imports System.Runtime.Serialization
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack


    ''' <since>Braretix.GplModel-1.0.0.0b</since>
    <Serializable()>
    <Description("Hardware Input")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
    <ResourceConfigurationInfo("HardwareInput")>
    <PointTypeId(3)>
    Public Class ShortStackHardwareInputResource
        Inherits ShortStackObjectResource

        Implements INetworkVariableModifiableValue, INetworkVariableChangeableType, INetworkVariableChangeableName, IPresentValueHolder, ICommonResourceAssociation

#Region "Constants"

        ''' <since>Braretix.GplModel-1.4.0.10</since>
        Public Const YMaxInit As Integer = 100
        ''' <since>Braretix.GplModel-1.4.0.10</since>
        Public Const SetpointTemperatureRangeInit As Integer = 4
        ''' <since>Braretix.GplModel-1.4.2.33</since>
        Public Const SetpointNegativeMaximumFactorInit As Double = 0.45
        ''' <since>Braretix.GplModel-1.4.2.33</since>
        Public Const SetpointPositiveMinimumFactorInit As Double = 0.55
        ''' <since>Braretix.GplModel-1.4.0.10</since>
        Public Const SetpointResistanceMaxInit As Integer = 10000
        ''' <since>Braretix.GplModel-1.4.2.33</since>
        Public Const MaximumTranstableEntries As Integer = 32
        ''' <since>Braretix.GplModel-1.4.0.10</since>
        Public Const InitialNumberOfMultiLevel As Integer = 5
        ''' <since>Braretix.GplModel-1.4.0.10</since>
        Private Const DefaultCovIncrement As Integer = 1

#End Region

#Region "Fields"

        ''' <summary>
        ''' Raised while this class rewrites its own properties (in OnResourcePropertyChanged and
        ''' GetConfigurationData), so the change notifications these writes cause are not handled
        ''' again as user edits.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Type of the output network variable. The field is not serialized itself: GetObjectData
        ''' writes it by full name and SetObjectData rebuilds it. When no stored type exists,
        ''' InternalSetupResource supplies a default.
        ''' </summary>
        <NonSerialized>
        Private m_Type As TypeFormatInfo

        ''' <summary>
        ''' Format of the output network variable, persisted by name like m_Type. It also drives the
        ''' COV increment format, the conversion properties and the resource display format through
        ''' the Format setter.
        ''' </summary>
        <NonSerialized>
        Private m_Format As TypeFormatInfo

        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        ''' <remarks>This boolean is used to force the renaming of the network variable when the user just put the programmatic name</remarks>
        <NonSerialized>
        Private m_ForceSendNetworkVariableName As Boolean

        ''' <summary>
        ''' Used only for the debug traces in AssignDrfResourceFormat.
        ''' </summary>
        <NonSerialized>
        Protected m_logger As Logger = LogManager.GetLogger(LoggerNameProvider.Configuration)

        ''' <summary>
        ''' Raised only around the SetNvName call in NeedToWriteNetworkName, when the stored network
        ''' name is empty.
        ''' </summary>
        <NonSerialized>
        Private m_Manual As Boolean

#End Region

#Region "Properties"
        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public Property [Type] As TypeFormatInfo Implements INetworkVariableChangeableType.Type
            Get
                Return m_Type
            End Get
            Set(value As TypeFormatInfo)

                ' The incoming info is replaced by its Type member, so both the comparison and the
                ' stored value concern the type alone.
                value = value.Type

                If m_Type <> value Then

                    ' The event args are built before the field changes, so they carry the old
                    ' type as well as the new one.
                    Dim propertyChangedEventArgs As New PropertyChangedEventArgs(Me, "Type", m_Type, value)

                    m_Type = value
                    OnPropertyChanged(propertyChangedEventArgs)
                    Project.NotifyProjectChanged()
                End If

                ' When there is no format, or the format belongs to another type, a new format is
                ' derived from the new type and switched to the project's default US or SI
                ' variant. It is assigned through the Format property so that all of that setter's
                ' device and conversion updates run.
                If Format Is Nothing OrElse m_Type <> Format.Type Then
                    Dim formatInfo As TypeFormatInfo = m_Type.Clone()

                    If Project.MeasurementSystem = MeasurementSystem.US Then
                        formatInfo.ChangeToDefaultUS()
                    Else
                        formatInfo.ChangeToDefaultSI()
                    End If

                    Me.Format = formatInfo
                End If
            End Set
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public Property Format As TypeFormatInfo Implements INetworkVariableChangeableType.Format
            Get
                Return m_Format
            End Get
            Set(value As TypeFormatInfo)

                ' An equal format makes the setter a no-op, so none of the NV, COV, conversion or
                ' device updates below run again.
                If Not Object.Equals(value, m_Format) Then

                    Dim propertyChangedEventArgs As New PropertyChangedEventArgs(Me, "Format", m_Format, value)

                    m_Format = value.Clone()

                    ' When the output NV can be found, it receives the new format. The resource
                    ' display format and the resource-driven users are then refreshed from it.
                    Dim nvOutput As INetworkVariable = GetNetworkVariableOutput()
                    If nvOutput IsNot Nothing Then
                        DirectCast(nvOutput, ILonDataObject).ChangeFormat(m_Format.Clone(), True)
                    End If
                    AssignResourceFormat()

                    UpdateResourceDrivenUsers()

                    If m_Format IsNot Nothing Then

                        Dim oldOffset As Double
                        ' For scalar types, the COV increment takes a matching format from
                        ' AssignCovIncrementFormat and its old value is written back in that new
                        ' format; an exception while restoring it is caught so the format change
                        ' still completes. For structure types the COV increment simply takes a
                        ' clone of the format.
                        If Not m_Format.TypeRootNode.IsStructure Then

                            Dim oldCovIncrementValue = CovIncrement.Value
                            AssignCovIncrementFormat()

                            Try
                                CovIncrement.Value = oldCovIncrementValue
                                CovIncrement.Save()
                            Catch ex As Exception
                            End Try
                        Else
                            CovIncrement.Format = m_Format.Clone()
                        End If

                        Dim oldMultiplier As Double = ConversionMultiplier.Value
                        oldOffset = ConversionOffset.Value

                        '' LonWorks input/output resources do not support conversion of values,
                        '' setting the conversion parameters as per the DRF information allows to keep the value equal on the network and internal
                        ConversionMultiplier.Value = 1 / DirectCast(m_Format.ConversionInfo, FormatConversionInfo).Multiplier
                        ConversionMultiplier.Save()

                        ConversionOffset.Value = -DirectCast(m_Format.ConversionInfo, FormatConversionInfo).Offset / DirectCast(m_Format.ConversionInfo, FormatConversionInfo).Multiplier
                        ConversionOffset.Save()

                        ' The device is reconfigured only when either conversion value actually
                        ' changed and the resource has at least one user.
                        If oldMultiplier <> ConversionMultiplier.Value OrElse oldOffset <> ConversionOffset.Value Then

                            If Me.ResourceUsers.Count > 0 Then
                                ConfigureDeviceAsync(Me.DevicePlatform)
                            End If
                        End If
                    End If

                    ' The change is announced only after the NV, COV, conversion and device
                    ' updates above have been made.
                    OnPropertyChanged(propertyChangedEventArgs)
                End If

            End Set
        End Property
        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property SignalType As EnumerationProperty(Of InputSignalType)
            Get
                ' Each accessor in this region fetches a property created in InitializeProperties
                ' by its string key and casts it to the type used there; the keys and types in
                ' both places must stay in step.
                Return DirectCast(Properties("SignalType"), EnumerationProperty(Of InputSignalType))
            End Get
        End Property
        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property SignalInterpretation As EnumerationProperty(Of InputSignalInterpretation)
            Get
                Return DirectCast(Properties("SignalInterpretation"), EnumerationProperty(Of InputSignalInterpretation))
            End Get
        End Property
        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property Options As BitFieldProperty
            Get
                Return DirectCast(Properties("Options"), BitFieldProperty)
            End Get
        End Property
        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property SignalOffset As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("SignalOffset"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property Offset As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("Offset"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property SignalLowLimit As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("SignalLowLimit"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property SignalHighLimit As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("SignalHighLimit"), ScalarWithUnitsProperty)
            End Get
        End Property
        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property Minimum As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("Minimum"), ScalarWithUnitsProperty)
            End Get
        End Property
        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property Maximum As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("Maximum"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property [Default] As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("Default"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property LookupTable As LookupTableProperty
            Get
                Return DirectCast(Properties("LookupTable"), LookupTableProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        ''' <remarks>This property replaces conversion information found in NC in older versions</remarks>
        Public ReadOnly Property ConversionMultiplier As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("ConversionMultiplier"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        ''' <remarks>This property replaces conversion information found in NC in older versions</remarks>
        Public ReadOnly Property ConversionOffset As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties("ConversionOffset"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return DirectCast(Properties("CovPeriod"), DrfConfigurationProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return DirectCast(Properties("CovMinSendTime"), DrfConfigurationProperty)
            End Get
        End Property
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public ReadOnly Property CovPeriodCommon As DrfConfigurationProperty
            Get
                ' COV timing for the whole group is read from the common resource returned by
                ' GetCommonResource, not from this input's own properties.
                Return GetCommonResource().CovPeriod
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public ReadOnly Property CovMinSendTimeCommon As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovMinSendTime
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property CovIncrement As DrfConfigurationProperty
            Get
                Return DirectCast(Properties("CovIncrement"), DrfConfigurationProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public ReadOnly Property ThermistorType As ScalarProperty
            Get
                Return DirectCast(Properties("ThermistorType"), ScalarProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Public ReadOnly Property MaximumValueForSignalType As Double
            Get
                ' Upper bound of the raw signal: 350000 for resistance, 10 and 5 for the voltage
                ' types, 20 for current, and 0 for any other type. Digital, pulse, linear and
                ' multilevel tables, as well as the signal high limit, scale from this value.
                Dim max As Double = 0
                Select Case Me.SignalType.Value
                    Case InputSignalType.Resistance : max = 350000
                    Case InputSignalType.Voltage0To10Volts
                        max = 10
                    Case InputSignalType.Current0To20Milliamps
                        max = 20
                    Case InputSignalType.Voltage0To5Volts
                        max = 5
                End Select
                Return max
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.4.2.1</since>
        Public ReadOnly Property UnitForSignalType As Units.Unit
            Get
                ' Unit of the raw signal for the current signal type; any type not listed gets
                ' NO_UNITS.
                Dim unit As Units.Unit
                Select Case Me.SignalType.Value
                    Case InputSignalType.Current0To20Milliamps : unit = Units.UnitsManager.GetUnit(EngineeringUnits.Milliamperes)
                    Case InputSignalType.Resistance : unit = Units.UnitsManager.GetUnit(EngineeringUnits.Ohms)
                    Case InputSignalType.Voltage0To10Volts, InputSignalType.Voltage0To5Volts : unit = Units.UnitsManager.GetUnit(EngineeringUnits.Volts)
                    Case Else
                        unit = Units.UnitsManager.GetUnit(EngineeringUnits.NO_UNITS)
                End Select
                Return unit
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Public ReadOnly Property FastPulseActive As BooleanProperty
            Get
                Return DirectCast(Properties("FastPulseActive"), BooleanProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public ReadOnly Property ValueType As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
            Get
                ' Only digital inputs are treated as boolean by INetworkVariableModifiableValue
                ' callers; every other interpretation, including Disconnected, reports numeric.
                If Me.SignalInterpretation.Value = InputSignalInterpretation.Digital Then
                    Return ModifiableValueType.Boolean
                Else
                    Return ModifiableValueType.Numeric
                End If
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Public ReadOnly Property ManualNetworkName As BooleanProperty
            Get
                Return DirectCast(Properties("ManualNetworkName"), BooleanProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Public ReadOnly Property NetworkName As StringProperty
            Get
                Return CType(Properties("NetworkName"), StringProperty)
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.0.0.0e</since>
        Private Property ManualNetworkNameFlag As Boolean Implements INetworkVariableChangeableName.ManualNetworkName
            Get
                ' Explicit implementation of INetworkVariableChangeableName.ManualNetworkName,
                ' backed directly by the ManualNetworkName property.
                Return ManualNetworkName.Value
            End Get
            Set(value As Boolean)
                ManualNetworkName.Value = value
            End Set
        End Property

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public ReadOnly Property LmoName As String
            Get
                ' The suffix ends with '_' for module inputs and is empty for controller inputs.
                ' Example: on a platform without extended IO, index 4 gives relative index 5,
                ' padded to two digits, so the result is 'HwIn05'.
                Return $"HwIn{GetSourceDeviceObjectSuffix(True)}{GetRelativeResourceIndex(True, False):00}"
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public ReadOnly Property OutputVariableName As String
            Get
                ' Uses the suffix without delimiter and an unpadded one-based relative index.
                ' Example: index 4 on a platform without extended IO gives 'nvoHwInput_5'.
                Return $"nvoHwInput{GetSourceDeviceObjectSuffix(False)}_{GetRelativeResourceIndex(True, False)}"
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public ReadOnly Property CommonOutputVariableName As String
            Get
                Dim numberOfInputsInModule As Integer = GetNumberOfInputsInController(Me.Index)
                Dim relativeIndex As Integer = GetRelativeResourceIndex(False, False)
                ' Inputs are grouped seven to a common variable. Example: zero-based relative
                ' index 9 gives start 8 and stop 14; with 12 inputs on the controller the stop is
                ' capped to 12, so the name is 'nvoHwIn08_12'.
                Dim startIndex As Integer = (relativeIndex \ 7) * 7 + 1
                Dim stopIndex As Integer = (relativeIndex \ 7) * 7 + 7

                If stopIndex > numberOfInputsInModule Then
                    stopIndex = numberOfInputsInModule
                End If

                Return $"nvoHwIn{GetSourceDeviceObjectSuffix(True)}{startIndex:00}_{stopIndex:00}"
            End Get
        End Property

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public ReadOnly Property CommonOutputVariableFormat As String
            Get
                Dim relativeIndex As Integer = GetRelativeResourceIndex(False, False)
                ' Computes the same group range as CommonOutputVariableName; the example there
                ' gives 'UNVT_hardware_inputf_8to12'. GetCommonNetworkVariable finds the NV by the
                ' first name and formats it with this one, so the two range calculations must
                ' match.
                Dim startIndex As Integer = (relativeIndex \ 7) * 7 + 1
                Dim stopIndex As Integer = (relativeIndex \ 7) * 7 + 7
                Dim numberOfInputsInModule As Integer = GetNumberOfInputsInController(Me.Index)

                If stopIndex > numberOfInputsInModule Then
                    stopIndex = numberOfInputsInModule
                End If

                Return $"UNVT_hardware_inputf_{startIndex}to{stopIndex}"
            End Get
        End Property
#End Region

#Region " Constructors "

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

        End Sub

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Stores the content of the current instance in the specified serialization information object.
        ''' </summary>
        ''' <param name="info">The serialization information object to hold the serialized object data.</param>
        ''' <param name="context">The structure that defines the source and destination of the serialized data.</param>
        ''' <exception cref="ArgumentNullException">Thrown when <paramref name="info" /> is <c>null</c>.</exception>
        ''' <since>Braretix.GplModel-1.0.0.0g</since>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.GetObjectData(info, context)

            ' Both fields are NonSerialized, so they are stored by their full names here. m_Type
            ' and m_Format must therefore be set before serialization.
            info.AddValue("Type", Me.m_Type.FullTypeName)
            info.AddValue("Format", Me.m_Format.FullFormatName)

        End Sub

        ''' <summary>
        ''' Initializes the value of the additional fields of this class currently serializing.
        ''' </summary>
        ''' <param name="info">The serialization information object to hold the serialized object data.</param>
        ''' <since>Braretix.GplModel-1.0.0.0g</since>
        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)

            MyBase.SetObjectData(info)

            Dim fullTypeName As String = String.Empty
            ' Format is read only when a Type entry exists. A stream without it leaves both fields
            ' Nothing, and InternalSetupResource then falls back to SNVT_count_inc_f.
            If Braretix.Shared.Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "Type", fullTypeName) Then
                Me.m_Type = New TypeFormatInfo(fullTypeName)
                Me.m_Format = New TypeFormatInfo(info.GetString("Format"))
            End If

        End Sub

#End Region

#Region "Methods"

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Protected Overrides Sub InitializeProperties()

            Properties.Add(New EnumerationProperty(Of InputSignalType)(Me, "SignalType", 1))
            Properties.Add(New EnumerationProperty(Of InputSignalInterpretation)(Me, "SignalInterpretation", 1))
            Properties.Add(New BitFieldProperty(Me, "Options", 6))
            Properties.Add(New ScalarWithUnitsProperty(Me, "SignalOffset", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "SignalLowLimit", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "SignalHighLimit", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Offset", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Minimum", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Maximum", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Default", ScalarPropertyType.Real32Bits))
            ' The lookup table holds MaximumTranstableEntries pairs of 32-bit reals;
            ' AssignMultiLevelTable caps its levels at the same count.
            Properties.Add(New LookupTableProperty(Me, "LookupTable", MaximumTranstableEntries, ScalarPropertyType.Real32Bits, ScalarPropertyType.Real32Bits))
            Properties.Add(New BooleanProperty(Me, "FastPulseActive"))

            Properties.Add(New ScalarWithUnitsProperty(Me, "ConversionMultiplier", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "ConversionOffset", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Reserved", ScalarPropertyType.UnsignedInteger8Bits))

            Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
            Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
            Properties.Add(New DrfConfigurationProperty(Me, "CovIncrement"))

            Properties.Add(New ScalarProperty(Me, "ThermistorType", ScalarPropertyType.UnsignedInteger8Bits))

            ' These names label the Options bits, but the code in this class addresses the bits by
            ' position (1 Filter, 3 CheckOutOfRange, 4 CheckSignalFault, 5 Reserved), so the
            ' positions must not move.
            Options.Bits(0).ChangeName("ReverseAction")
            Options.Bits(1).ChangeName("Filter")
            Options.Bits(2).ChangeName("UseOverride")
            Options.Bits(3).ChangeName("CheckOutOfRange")
            Options.Bits(4).ChangeName("CheckSignalFault")
            Options.Bits(5).ChangeName("Reserved")

            ' ThermistorType, FastPulseActive and the two network-name properties remain part of
            ' the model but are excluded from the binary stream.
            ThermistorType.IncludeInBinaryStream = False
            FastPulseActive.IncludeInBinaryStream = False

            ' since Braretix.GplModel-1.0.0.0c
            Properties.Add(New BooleanProperty(Me, "ManualNetworkName"))
            Properties.Add(New StringProperty(Me, "NetworkName"))
            ManualNetworkName.IncludeInBinaryStream = False
            NetworkName.IncludeInBinaryStream = False

            ' Starting values: the network name is automatic, the thermistor type is
            ' SetpointTemperatureRangeInit, and ConversionMultiplier is 1 rather than 0. Options
            ' and SignalInterpretation are flagged as resource-driven user triggers, and
            ' everything is saved at once.
            ManualNetworkName.Value = False
            ThermistorType.Value = SetpointTemperatureRangeInit
            Options.ResourceDrivenUserTrigger = True
            SignalInterpretation.ResourceDrivenUserTrigger = True
            ConversionMultiplier.Value = 1
            Save()

        End Sub

        ''' <summary>
        ''' Verifies that this configuration can be copied to another compatible resource
        ''' </summary>
        ''' <param name="resource">The destination resource</param>
        ''' <returns>A boolean stating if this configuration can be copied to the given resource. In the case of a ShortStack resource, the signal interpretation must be supported.</returns>
        ''' <remarks>This method is called before unbinding and muting the network variables so any exception should be checked here. Otherwise, a formatting exception should be thrown in order to keep the integrity of the binding information.</remarks>
        ''' <since>Braretix.GplModel-1.3</since>
        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
            ' A copy is allowed only when the base class accepts it and the destination's hardware
            ' supports this resource's signal interpretation.
            If Not MyBase.CanCopyTo(resource) Then
                Return False
            Else
                Return IsConfigurationSupported(resource)
            End If
        End Function

        ''' <summary>
        ''' Copy properties from this resource to another destination of same type
        ''' </summary>
        ''' <param name="resource">The destination resource. In the case of a ShortStack resource, the signal interpretation must be supported</param>
        ''' <since>Braretix.GplModel-1.3</since>
        Public Overrides Sub CopyTo(resource As ConfigurableResource)

            Dim destinationHardwareInput As ShortStackHardwareInputResource = TryCast(resource, ShortStackHardwareInputResource)
            ' Type is copied before Format because the Type setter can replace Format with a
            ' default; assigning Format afterwards keeps the source's exact format. Nothing is
            ' copied here when the source has no Type.
            If destinationHardwareInput IsNot Nothing AndAlso Me.Type IsNot Nothing Then
                destinationHardwareInput.Type = Me.Type
                destinationHardwareInput.Format = Me.Format
            End If

            MyBase.CopyTo(resource)
        End Sub

        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            ' The interpretation is set to Disconnected before the exception is thrown, so the
            ' change remains on the resource even though the caller sees the error.
            Dim supportedConfiguration As Boolean = IsConfigurationSupported(Me)

            If Not supportedConfiguration Then
                Me.SignalInterpretation.Value = InputSignalInterpretation.Disconnected
                Throw New InvalidConfigurationException($"Unable to apply the configuration on input #{Me.GetIndexToDisplay()} due to the following error: {"signal interpretation is not supported."} The signal interpretation has been changed to Disconnected.")
            End If
        End Sub

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean

            Dim hardwareInputFeatures As HardwareInputFeatures = HardwareInputFeatures.None
            ' The hardware features come from the target resource, or from this one when the
            ' target is not a hardware input, while the interpretation comes from this resource.
            ' The check therefore asks whether the target can host this configuration.
            Dim targetInput As ShortStackHardwareInputResource = If(TryCast(resource, ShortStackHardwareInputResource), Me)
            ' Without a hardware input component on the platform nothing is supported, not even
            ' Disconnected.
            If Not targetInput.TryGetHardwareInputFeatures(hardwareInputFeatures) Then
                Return False
            End If

            Dim currentSignalInterpretation = Me.SignalInterpretation.Value
            ' Disconnected needs no feature. Every other interpretation is checked against the
            ' feature flag of the same name, and an interpretation not listed here falls through
            ' to False.
            Select Case currentSignalInterpretation
                Case InputSignalInterpretation.Disconnected : Return True
                Case InputSignalInterpretation.Digital : Return (hardwareInputFeatures And HardwareInputFeatures.Digital) <> CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.MultiLevel : Return (hardwareInputFeatures And HardwareInputFeatures.MultiLevel) <> CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.Pulse : Return (hardwareInputFeatures And HardwareInputFeatures.Pulse) <> CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.TransTable : Return (hardwareInputFeatures And HardwareInputFeatures.TransTable) <> CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.SetpointOffset : Return (hardwareInputFeatures And HardwareInputFeatures.SetpointOffset) <> CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.Thermistor : Return (hardwareInputFeatures And HardwareInputFeatures.Thermistor) <> CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.Linear : Return (hardwareInputFeatures And HardwareInputFeatures.Linear) <> CType(0, HardwareInputFeatures)
            End Select
            Return False

        End Function

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Function TryGetHardwareInputFeatures(ByRef result As HardwareInputFeatures) As Boolean
            ' DevicePlatform is cast directly to ShortStackPlatform, so this requires a ShortStack
            ' platform. Features are looked up by this resource's own Index.
            Dim ssPlatform As ShortStackPlatform = DirectCast(MyBase.DevicePlatform, ShortStackPlatform)

            Dim comp = ssPlatform.DeviceTemplate.GetComponent(GetType(HardwareInputComponent))
            If comp Is Nothing Then
                Return False
            End If
            Dim component = DirectCast(comp, HardwareInputComponent)

            result = component.GetHardwareInputFeatures(Index)

            Return True
        End Function

        ''' <since>Braretix.GplModel-1.4.0.14</since>
        Private Function IsFastPulseSupported() As Boolean
            Dim hardwareInputFeatures As HardwareInputFeatures = HardwareInputFeatures.None
            If Not TryGetHardwareInputFeatures(hardwareInputFeatures) Then
                Return False
            Else
                ' Tests the bit with value 128 in the feature flags.
                Return (CInt(hardwareInputFeatures) And 128) > 0
            End If
        End Function

        ''' <summary>
        ''' Prepare the ResourceConfigurationData for serialisation required by the platform.
        ''' </summary>
        ''' <returns>The resource configuration data.</returns>
        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Public Overrides Function GetConfigurationData() As IResourceConfigurationData

            ' m_ManualChange keeps the writes below from being handled again by
            ' OnResourcePropertyChanged. The Finally block clears it even when an assignment
            ' throws, for example for an unknown thermistor type.
            Me.m_ManualChange = True
            Try

                ' The order matters: the table is rebuilt first because Minimum and Maximum read
                ' its Y range, and SignalType is settled before the limits because they depend on
                ' MaximumValueForSignalType.
                AssignLookupTableValue()
                AssignMinimumValue()
                AssignMaximumValue()
                AssignSignalTypeValue()
                AssignSignalLowLimitValue()
                AssignSignalHighLimitValue()

            Finally
                Me.m_ManualChange = False
            End Try

            Return MyBase.GetConfigurationData()
        End Function

        Private Sub AssignMinimumValue()
            ' Minimum takes the smallest Y value of the lookup table. Because pulse inputs are
            ' skipped, they keep the Minimum that AssignPulseTable reads.
            If Not Me.Options.Value(3).Value AndAlso Me.SignalInterpretation.Value <> InputSignalInterpretation.Pulse Then
                ' Skipped if the configuration is pulse or the out of range check option is set
                Me.Minimum.Value = Me.LookupTable.Value.GetMinimumYValue()
            End If
        End Sub

        Private Sub AssignMaximumValue()
            ' Maximum takes the largest Y value of the lookup table, under the same skip rule as
            ' AssignMinimumValue.
            If Not Me.Options.Value(3).Value AndAlso Me.SignalInterpretation.Value <> InputSignalInterpretation.Pulse Then
                ' Skipped if the configuration is pulse or the out of range check option is set
                Me.Maximum.Value = Me.LookupTable.Value.GetMaximumYValue()
            End If
        End Sub

        Private Sub AssignSignalLowLimitValue()
            ' With signal-fault checking off, digital and pulse inputs get a low limit of 0, and
            ' table-based inputs take the first X value, halved for resistance (a first X of 1000
            ' ohms gives 500). With checking on, only thermistors are updated, to half the first
            ' X. Disconnected inputs are left unchanged.
            If Not Me.Options.Value(4).Value Then
                Select Case Me.SignalInterpretation.Value
                    Case InputSignalInterpretation.Digital, InputSignalInterpretation.Pulse
                        Me.SignalLowLimit.Value = 0
                    Case InputSignalInterpretation.Linear, InputSignalInterpretation.MultiLevel, InputSignalInterpretation.SetpointOffset, InputSignalInterpretation.Thermistor, InputSignalInterpretation.TransTable
                        Me.SignalLowLimit.Value = Me.LookupTable.Value.Entries(0).XValue.Value / IIf(Me.SignalType.Value = InputSignalType.Resistance, 2, 1)
                End Select
            Else
                If Me.SignalInterpretation.Value = InputSignalInterpretation.Thermistor Then
                    Me.SignalLowLimit.Value = Me.LookupTable.Value.Entries(0).XValue.Value / 2
                End If
            End If
        End Sub

        Private Sub AssignSignalHighLimitValue()
            ' With signal-fault checking off, the high limit is the signal maximum for digital and
            ' pulse inputs, or the largest table X otherwise. For resistance it is then raised by
            ' half and capped at 350000: a largest X of 10000 gives min(350000, 15000) = 15000.
            ' With checking on, only thermistors are updated, to the plain largest X.
            If Not Me.Options.Value(4).Value Then
                Select Case Me.SignalInterpretation.Value
                    Case InputSignalInterpretation.Digital : Me.SignalHighLimit.Value = Me.MaximumValueForSignalType
                    Case InputSignalInterpretation.Pulse : Me.SignalHighLimit.Value = Me.MaximumValueForSignalType
                    Case InputSignalInterpretation.Thermistor : Me.SignalHighLimit.Value = Me.LookupTable.Value.GetMaximumXValue()
                    Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.MultiLevel, InputSignalInterpretation.SetpointOffset : Me.SignalHighLimit.Value = Me.LookupTable.Value.GetMaximumXValue()
                End Select

                If Me.SignalType.Value = InputSignalType.Resistance Then
                    Me.SignalHighLimit.Value = Math.Min(Me.MaximumValueForSignalType, Me.SignalHighLimit.Value * 1.5)
                End If
            ElseIf Me.SignalInterpretation.Value = InputSignalInterpretation.Thermistor Then
                Me.SignalHighLimit.Value = Me.LookupTable.Value.GetMaximumXValue()
            End If
        End Sub

        Private Sub AssignSignalTypeValue()
            ' Digital, setpoint-offset and thermistor inputs are forced to resistance. Pulse
            ' inputs use 0-10 V only when fast pulse is both requested and supported by the
            ' hardware. All other interpretations keep the signal type the user chose.
            Select Case Me.SignalInterpretation.Value
                Case InputSignalInterpretation.Digital, InputSignalInterpretation.SetpointOffset, InputSignalInterpretation.Thermistor
                    Me.SignalType.Value = InputSignalType.Resistance

                Case InputSignalInterpretation.Pulse
                    If Me.FastPulseActive.Value AndAlso IsFastPulseSupported() Then
                        Me.SignalType.Value = InputSignalType.Voltage0To10Volts
                    Else
                        Me.SignalType.Value = InputSignalType.Resistance
                    End If

            End Select
        End Sub

        Private Sub AssignLookupTableValue()
            ' Linear tables keep their first two points and have the rest zeroed. Multilevel and
            ' trans-table tables are not touched here.
            Select Case Me.SignalInterpretation.Value
                Case InputSignalInterpretation.SetpointOffset
                    AssignSetpointOffsetTable()
                Case InputSignalInterpretation.Thermistor
                    AssignThermistorTable()
                Case InputSignalInterpretation.Digital
                    AssignDigitalTable()
                Case InputSignalInterpretation.Pulse
                    AssignPulseTable()
                Case InputSignalInterpretation.Linear
                    ClearLookupTableFromIndex(2)
            End Select
        End Sub

        Private Sub ClearLookupTableFromIndex(startIndex As Integer)
            ' Sets every entry from startIndex onward to (0, 0); a start at or past the entry
            ' count does nothing.
            For i = startIndex To Me.LookupTable.Value.Entries.Count - 1
                Me.LookupTable.Value.Entries(i).SetValues(0, 0)
            Next
        End Sub

        ''' <summary>
        ''' Assign the lookup table value of this HardwareInput for signal interpretation Thermistor
        ''' </summary>
        Private Sub AssignThermistorTable()
            ' Throws when the thermistor type is not in the definition or when its degrees are
            ' neither C nor F (compared without regard to case).
            Dim thermistorInfo = ThermistorManager.GeThermistor(ThermistorType.Value)
            If thermistorInfo Is Nothing Then
                Throw New Exception($"Thermistor type id {ThermistorType.Value} was not found in definition file.")
            End If

            Dim originalUnit As Unit
            If String.Equals(thermistorInfo.Degrees, "C", StringComparison.InvariantCultureIgnoreCase) Then
                originalUnit = Units.UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
            ElseIf String.Equals(thermistorInfo.Degrees, "F", StringComparison.InvariantCultureIgnoreCase) Then
                originalUnit = Units.UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)
            Else
                Throw New NotSupportedException($"{thermistorInfo.Degrees} is not a supported degrees value for thermistor type id {ThermistorType.Value} in definition file.")
            End If

            Dim targetUnit As Unit

            ' The target unit follows the format's own measurement system when the format has a
            ' specification, otherwise the project's, and is metric when neither is available.
            Dim measurementSystem As MeasurementSystem = MeasurementSystem.Metric
            If Me.Format IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.Format.FormatSpecification) Then
                measurementSystem = Me.Format.ConversionInfo.MeasurementSystem
            ElseIf Me.Project IsNot Nothing Then
                measurementSystem = Me.Project.MeasurementSystem
            End If

            If measurementSystem = MeasurementSystem.US Then
                targetUnit = Units.UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)
            Else
                targetUnit = Units.UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
            End If

            ' X values are copied unchanged and Y values are converted from the definition's
            ' degrees to the target unit; for example, a definition point of 25 in C with a US
            ' target becomes 77. Table entries beyond the shorter of the two lists are zeroed by
            ' the next loop.
            For i = 0 To Math.Min(Me.LookupTable.Value.Entries.Count, thermistorInfo.Entries.Count) - 1
                Me.LookupTable.Value.Entries(i).XValue.Value = thermistorInfo.Entries(i).XValue
                Me.LookupTable.Value.Entries(i).YValue.Value = Units.UnitsManager.ConvertValue(thermistorInfo.Entries(i).YValue, originalUnit, targetUnit)

            Next

            For i = Math.Min(Me.LookupTable.Value.Entries.Count, thermistorInfo.Entries.Count) To Me.LookupTable.Value.Entries.Count - 1
                Me.LookupTable.Value.Entries(i).XValue.Value = 0
                Me.LookupTable.Value.Entries(i).YValue.Value = 0
            Next
        End Sub

        Private Sub AssignSetpointOffsetTable()

            ' Only the outer points 0 and 3 survive the reset. The middle points are placed at 45%
            ' and 55% of the X range with Y 0. Example: X 0 to 10000 and Y -4 to 4 give (0,-4),
            ' (4500,0), (5500,0), (10000,4). With a descending range, xSign keeps the order: 10000
            ' to 0 puts the middle points at 5500 and 4500.
            Dim xMin As Double = Me.LookupTable.Value.Entries(0).XValue.Value
            Dim xMax As Double = Me.LookupTable.Value.Entries(3).XValue.Value
            Dim yMin As Double = Me.LookupTable.Value.Entries(0).YValue.Value
            Dim yMax As Double = Me.LookupTable.Value.Entries(3).YValue.Value

            Dim xRange As Double = Math.Abs(xMax - xMin)
            Dim xSign As Integer = Math.Sign(xMax - xMin)
            Me.LookupTable.Value.ResetValues()

            Me.LookupTable.Value.Entries(0).XValue.Value = xMin
            Me.LookupTable.Value.Entries(0).YValue.Value = yMin
            Me.LookupTable.Value.Entries(1).XValue.Value = xMin + SetpointNegativeMaximumFactorInit * xRange * xSign
            Me.LookupTable.Value.Entries(2).XValue.Value = xMin + SetpointPositiveMinimumFactorInit * xRange * xSign
            Me.LookupTable.Value.Entries(1).YValue.Value = 0
            Me.LookupTable.Value.Entries(2).YValue.Value = 0
            Me.LookupTable.Value.Entries(3).XValue.Value = xMax
            Me.LookupTable.Value.Entries(3).YValue.Value = yMax

        End Sub

        Private Sub AssignDigitalTable()

            ' Two points map 0 to 0 and the signal maximum to 1; for the resistance type that
            ' maximum is 350000 ohms.
            Me.LookupTable.Value.ResetValues()

            Me.LookupTable.Value.Entries(0).SetValues(0, 0)
            Me.LookupTable.Value.Entries(1).SetValues(Me.MaximumValueForSignalType, 1)

        End Sub

        Private Sub AssignPulseTable()

            ' Two points map 0 to Minimum and the signal maximum to Maximum. AssignMinimumValue
            ' and AssignMaximumValue skip pulse inputs, so these two values are never derived back
            ' from this table.
            Me.LookupTable.Value.ResetValues()

            Me.LookupTable.Value.Entries(0).SetValues(0, Me.Minimum.Value)
            Me.LookupTable.Value.Entries(1).SetValues(Me.MaximumValueForSignalType, Me.Maximum.Value)

        End Sub

        Private Sub AssignMultiLevelTable(numberOfLevels As Integer)

            Dim maxRawValues As Double = Me.MaximumValueForSignalType ''' We must not allow values greater than or lower than the maximums in multilevel.

            ' Levels beyond MaximumTranstableEntries are dropped.
            Dim numberOfEntriesToModify As Integer = numberOfLevels
            If numberOfEntriesToModify > MaximumTranstableEntries Then
                numberOfEntriesToModify = MaximumTranstableEntries
            End If

            ' Levels are spread evenly from 0 to the signal maximum, with Y values 1 to n.
            ' Example: 5 levels on a 0-10 V input give X 0, 2.5, 5, 7.5, 10 with Y 1 to 5, and the
            ' remaining entries are zeroed. Fewer than two levels reset the whole table, which
            ' also avoids the division by n - 1 = 0.
            If numberOfEntriesToModify > 1 Then
                For j = 0 To numberOfEntriesToModify - 1
                    Me.LookupTable.Value.Entries(j).SetValues(CType(j / (numberOfEntriesToModify - 1) * maxRawValues, Double), CType(j + 1, Double))
                Next

                For j = numberOfEntriesToModify To Me.LookupTable.Value.Entries.Count - 1
                    Me.LookupTable.Value.Entries(j).SetValues(0, 0)
                Next
            Else
                Me.LookupTable.Value.ResetValues()
            End If
        End Sub


        ''' <since>Braretix.GplModel-1.0.0.0b</since>
        Protected Overrides Sub InternalSetupResource()

            ' After the base setup, the three COV properties are bound to the SCPTmaxSendTime,
            ' SCPTminSendTime and SCPTsndDelta configuration properties of this input's output NV,
            ' addressed by LmoName and OutputVariableName.
            MyBase.InternalSetupResource()

            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName={OutputVariableName}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName={OutputVariableName}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovIncrement, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName={OutputVariableName}/ConfigurationProperties:ProgrammaticName=SCPTsndDelta"))

            Me.CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime")
            Me.CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime")
            Me.CovIncrement.Format = New TypeFormatInfo("SNVT_count_inc_f")

            ' The defaults 600, 10 and DefaultCovIncrement are written only for new resources, so
            ' loaded projects keep their stored values.
            If IsNew Then
                Me.CovPeriod.Value = 600
                Me.CovMinSendTime.Value = 10
                Me.CovIncrement.Value = DefaultCovIncrement
                Save()
            End If

            ' A resource with no stored type gets SNVT_count_inc_f as both type and format. The
            ' fields are set directly, so the side effects of the Type and Format setters do not
            ' run here.
            If m_Type Is Nothing Then
                m_Type = New TypeFormatInfo("SNVT_count_inc_f")
                m_Format = New TypeFormatInfo("SNVT_count_inc_f")
            End If

            ' The COV increment format and the resource-driven users are brought in line with
            ' whichever format is now set.
            AssignCovIncrementFormat()
            UpdateResourceDrivenUsers()

            ' Only resources with a non-negative index are associated with their common resource.
            If Me.Index >= 0 Then
                ResourceManager.AddRelation(Me, GetCommonResource(), ResourceRelationshipType.Association)
            End If
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            ' The NV's type is refreshed first. When it differs from the resource's Type, SetType
            ' pushes the resource's type and format before the base class configures the device.
            Dim nv = GetNetworkVariableOutput()
            nv.RefreshType()
            If Me.Type <> nv.Type Then

                SetType()
            End If

            MyBase.InternalConfigureDevice(platform)
        End Sub
#End Region

#Region "Usable Properties"

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)

            ' Only outside changes are handled. Nothing runs while InUpdate is set, and
            ' m_ManualChange is raised during the handlers so that their own writes do not come
            ' back through this path.
            If Not m_ManualChange AndAlso Not InUpdate Then
                Me.m_ManualChange = True

                Try

                    ' Select Case True runs only the first case whose condition holds.
                    Select Case True

                        Case e.Property Is SignalInterpretation
                            UpdateConfigurationAfterSignalInterpretationChanged()
                            ' Moving into or out of Disconnected changes the name
                            ' GetConditionalName produces, so the NV name is recomputed in that
                            ' case only.
                            If (e.NewValue = InputSignalInterpretation.Disconnected OrElse e.OldValue = InputSignalInterpretation.Disconnected) AndAlso e.NewValue <> e.OldValue Then
                                SetNvName()
                            End If

                        ' Edits to the options or to the lookup table share one path that
                        ' re-derives the values depending on them.
                        Case e.Property Is Options OrElse e.Property Is Me.LookupTable
                            UpdateConfigurationAfterLookupTableChanged()

                        Case e.Property Is SignalType
                            UpdateConfigurationAfterSignalTypeChanged()

                        ' A new thermistor type reloads the table and then the minimum and
                        ' maximum, where AssignMinimumValue and AssignMaximumValue allow it.
                        Case e.Property Is Me.ThermistorType
                            AssignThermistorTable()
                            AssignMinimumValue()
                            AssignMaximumValue()

                        Case e.Property Is CovMinSendTime
                            ' Each COV property copies its new value into its ValueNode when one
                            ' is attached; without one, nothing more is done.
                            If CovMinSendTime.ValueNode Is Nothing Then
                                Exit Select
                            End If
                            DirectCast(CovMinSendTime.ValueNode, ObjectProperty).Value = e.NewValue

                        Case e.Property Is CovPeriod
                            If CovPeriod.ValueNode Is Nothing Then
                                Exit Select
                            End If
                            DirectCast(CovPeriod.ValueNode, ObjectProperty).Value = e.NewValue

                        Case e.Property Is CovIncrement
                            If CovIncrement.ValueNode Is Nothing Then
                                Exit Select
                            End If
                            DirectCast(CovIncrement.ValueNode, ObjectProperty).Value = e.NewValue

                        Case e.Property Is ManualNetworkName
                            SetNvName()

                        ' Fast pulse is considered only for pulse inputs. Turning it on selects
                        ' 0-10 V when the hardware supports it, and resistance otherwise.
                        Case e.Property Is FastPulseActive AndAlso
                            SignalInterpretation.Value = InputSignalInterpretation.Pulse
                            SignalType.Value = IIf(FastPulseActive.Value AndAlso IsFastPulseSupported(), InputSignalType.Voltage0To10Volts, InputSignalType.Resistance)

                    End Select

                Finally
                    Me.m_ManualChange = False
                End Try

            End If

            ' NetworkName is handled outside the m_ManualChange guard, so names written by
            ' SetNvName inside a handler still lead to WriteNvName(False), which queues the rename
            ' as a task.
            If e.Property Is NetworkName Then
                WriteNvName(False)
            End If

            ' The base class is notified last, after this class's derived values are in place.
            MyBase.OnResourcePropertyChanged(e)

        End Sub

        Private Sub UpdateConfigurationAfterSignalInterpretationChanged()

            ' A new interpretation starts from a clean state: both offsets are zeroed, the options
            ' are reset and the COV increment returns to DefaultCovIncrement before the
            ' interpretation-specific values below are applied.
            Me.SignalOffset.Value = 0
            Me.Offset.Value = 0
            Me.Options.Reset()
            Me.CovIncrement.Value = DefaultCovIncrement

            Select Case Me.SignalInterpretation.Value
                Case InputSignalInterpretation.Digital
                    ' Digital inputs use a COV increment of 0 and a default of 0.
                    Me.CovIncrement.Value = 0
                    Me.Default.Value = 0

                Case InputSignalInterpretation.Thermistor
                    ' Thermistor: Filter off, CheckSignalFault and Reserved on, and the thermistor
                    ' type returns to its initial value.
                    Me.Options.Value(1).Value = False
                    Me.Options.Value(4).Value = True
                    Me.Options.Value(5).Value = True
                    Me.ThermistorType.Value = SetpointTemperatureRangeInit

                Case InputSignalInterpretation.Pulse
                    ' Pulse: Minimum 0 and Maximum 1, which AssignPulseTable then uses as the Y
                    ' range of its two points.
                    Me.Minimum.Value = 0
                    Me.Maximum.Value = 1
                    Me.Default.Value = 0

            End Select

            ' The table is built before the signal type is chosen. Passing False keeps an existing
            ' trans-table table, while linear, setpoint-offset and multilevel tables are reset to
            ' their defaults. The minimum, maximum and resource format follow.
            AssignLookupTableValue()
            AssignSignalTypeValue()
            UpdateConfigurationAfterSignalTypeChanged(False)
            AssignMinimumValue()
            AssignMaximumValue()
            AssignResourceFormat()
        End Sub

        Private Sub UpdateConfigurationAfterLookupTableChanged()
            ' Setpoint-offset tables are normalized again after each edit, so the middle points
            ' follow the new outer points.
            If Me.SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                AssignLookupTableValue()
            End If

            AssignMinimumValue()
            AssignMaximumValue()
            AssignSignalTypeValue()
            AssignSignalLowLimitValue()
            AssignSignalHighLimitValue()
        End Sub

        Private Sub UpdateConfigurationAfterSignalTypeChanged()
            UpdateConfigurationAfterSignalTypeChanged(True)
        End Sub

        Private Sub UpdateConfigurationAfterSignalTypeChanged(signalTypeChanged As Boolean)

            ' Linear tables are reset here whatever the flag says; trans-table tables are reset
            ' only when the signal type itself changed. Both get (0,0) and (signal maximum, 100),
            ' so a 0-20 mA input gets (0,0) and (20,100).
            If Me.SignalInterpretation.Value = InputSignalInterpretation.Linear OrElse
                signalTypeChanged AndAlso Me.SignalInterpretation.Value = InputSignalInterpretation.TransTable Then

                Me.LookupTable.Value.SetXValues(0, {0, Me.MaximumValueForSignalType})
                Me.LookupTable.Value.SetYValues(0, {0, 100})
                ClearLookupTableFromIndex(2)
            ElseIf Me.SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                ' Setpoint offset starts from X 0 to SetpointResistanceMaxInit and Y
                ' -SetpointTemperatureRangeInit to +SetpointTemperatureRangeInit (-4 to 4) before
                ' AssignSetpointOffsetTable places the middle points at 4500 and 5500.
                Me.LookupTable.Value.SetXValues(0, {0, 0, 0, SetpointResistanceMaxInit})
                Me.LookupTable.Value.SetYValues(0, {-SetpointTemperatureRangeInit, 0, 0, SetpointTemperatureRangeInit})
                ClearLookupTableFromIndex(4)
                AssignSetpointOffsetTable()
            ElseIf Me.SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
                ' Multilevel tables start with InitialNumberOfMultiLevel evenly spaced levels.
                AssignMultiLevelTable(InitialNumberOfMultiLevel)
            End If

            ' The limits are recomputed last because the tables above feed them.
            AssignSignalLowLimitValue()
            AssignSignalHighLimitValue()
        End Sub

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)

            MyBase.OnPropertyChanged(e)

            ' A rename of the resource recomputes the NV name. An index change reconfigures the
            ' device only while the new index is below the platform's maximum for this resource
            ' type.
            If e.PropertyName = "ResourceFormat" Then
                Dim engUnitFormat As EngineeringUnitsFormat = TryCast(e.NewValue, EngineeringUnitsFormat)
                If engUnitFormat IsNot Nothing Then
                    Dim unitId As EngineeringUnits = engUnitFormat.Units.Id
                End If
            ElseIf e.PropertyName = "Name" Then
                SetNvName()
            ElseIf e.PropertyName.Equals("Index") Then
                If Me.Index < Me.Project.DevicePlatform.GetMaximumNumberOfResource(Me.GetType()) Then
                    Me.ConfigureDeviceAsync(Me.DevicePlatform)
                End If
            End If
        End Sub

        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Protected Overrides Sub OnFirstUserAdded(user As ResourceUserInfo)
            MyBase.OnFirstUserAdded(user)

            ' A new resource receives its NV name when its first user is added.
            If Me.IsNew Then
                Me.SetNvName()
            End If
        End Sub
        ''' <since>Braretix.GplModel-1.0.0.1</since>
        Protected Overrides Sub InternalSave()
            ' NetworkName is recomputed before every save, so the stored name follows the current
            ' Name and settings.
            Me.SetNvName()
            MyBase.InternalSave()
        End Sub
        ''' <since>Braretix.GplModel-1.0.0.1</since>
        Public Function GetSourceNameToDisplay() As String
            Dim result As String = String.Empty

            ' Extended-IO platforms place the module inputs after the controller's own inputs.
            ' Example: 40 inputs in total with 2 modules of 8 leave 24 on the controller; index 20
            ' returns the main device name, and index 30 returns the first module's name because
            ' 30 < 40 - 8. Without extended IO the result is empty.
            If Me.DevicePlatform IsNot Nothing AndAlso DirectCast(Me.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                Dim extIo = DirectCast(DirectCast(Me.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)

                Dim totalIndex As Integer = Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType())

                If Me.Index < totalIndex - extIo.MaximumQuantity * extIo.NumberOfInputs Then
                    result = extIo.MainDeviceName
                Else
                    For i = 1 To extIo.MaximumQuantity
                        If Me.Index < totalIndex - (extIo.MaximumQuantity - i) * extIo.NumberOfInputs Then
                            result = extIo.GetExtendedIOModule(i - 1).Name
                            Exit For
                        End If
                    Next
                End If
            End If
            Return result
        End Function
        ''' <since>Braretix.GplModel-1.0.0.1</since>
        Public Overrides Function GetDefaultNameToDisplay() As String
            If TypeOf Me.DevicePlatform Is ShortStackPlatform AndAlso DirectCast(Me.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                ' With extended IO, the displayed number is the one-based index within the input's
                ' controller or module plus that module's offset.
                Return $"{ResourceManager.GetResourceDisplayName(Me.GetType())} {GetRelativeResourceIndex(True, True)}"
            Else
                Return MyBase.GetDefaultNameToDisplay()
            End If
        End Function
        ''' <since>Braretix.GplModel-1.0.0.1</since>
        Public Overrides Function GetIndexToDisplay() As Integer
            Return GetRelativeResourceIndex(True, True)
        End Function
        ''' <since>Braretix.GplModel-1.0.0.0b</since>
        Private Function GetSourceDeviceObjectSuffix(appendDelimiter As Boolean) As String

            Dim result As String = String.Empty

            ' Uses the same layout as GetSourceNameToDisplay. It returns the module's suffix,
            ' followed by '_' when asked, and an empty string for controller inputs or for
            ' platforms without extended IO.
            If Me.DevicePlatform IsNot Nothing AndAlso DirectCast(Me.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                Dim extIo = DirectCast(DirectCast(Me.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)

                Dim totalIndex As Integer = Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType())

                If Me.Index >= totalIndex - (extIo.MaximumQuantity * extIo.NumberOfInputs) Then
                    'the input belongs to an extension module
                    For i = 1 To extIo.MaximumQuantity
                        If Me.Index < totalIndex - (extIo.MaximumQuantity - i) * extIo.NumberOfInputs Then
                            result = extIo.GetExtendedIOModule(i - 1).Suffix
                            If appendDelimiter Then result = result & "_"
                            Return result
                        Else
                            Continue For
                        End If
                    Next
                End If
            End If
            Return result
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Function GetRelativeResourceIndex(oneBased As Boolean, addOffset As Boolean) As Integer
            ' Gives the index relative to the input's controller or module. Example: with 40
            ' inputs and 2 modules of 8, index 30 gives (30 - 24) Mod 8 = 6, plus module 0's
            ' offset when addOffset is set, plus 1 when oneBased. Controller inputs keep their raw
            ' index.
            Dim result As Integer = Me.Index

            If Me.DevicePlatform IsNot Nothing AndAlso DirectCast(Me.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                Dim extIo = DirectCast(DirectCast(Me.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)

                Dim maximumInstancesInController As Integer = Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType()) - (extIo.MaximumQuantity * extIo.NumberOfInputs)

                If Me.Index >= maximumInstancesInController Then
                    result = (Me.Index - maximumInstancesInController) Mod extIo.NumberOfInputs

                    If addOffset Then
                        Dim moduleIndex As Integer = CType(Math.Floor((Me.Index - maximumInstancesInController) / extIo.NumberOfInputs), Integer)

                        If moduleIndex >= 0 AndAlso moduleIndex < extIo.MaximumQuantity Then
                            result += extIo.GetExtendedIOModule(moduleIndex).Offset
                        End If
                    End If
                End If
            End If

            Return result + IIf(oneBased, 1, 0)
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Function IsMainController() As Boolean
            ' True when the platform has no extended IO, or when the index falls among the
            ' controller's own inputs.
            Dim result As Boolean = True
            If Me.DevicePlatform IsNot Nothing AndAlso DirectCast(Me.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                Dim extIo = DirectCast(DirectCast(Me.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)

                Dim maximumInstancesInController As Integer = Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType()) - (extIo.MaximumQuantity * extIo.NumberOfInputs)

                result = Me.Index < maximumInstancesInController
            End If
            Return result
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Private Function GetNumberOfInputsInController(index As Integer) As Integer
            ' Returns the input count of the unit that holds the given index: the controller's
            ' count or the per-module count. It returns 0 when there is no platform. Example with
            ' 40 in total and 2 modules of 8: index 10 gives 24, index 30 gives 8.
            Dim result As Integer = Nothing
            If Me.DevicePlatform IsNot Nothing Then
                result = DevicePlatform.GetMaximumNumberOfResource(Me.GetType())

                Dim numberOfExtIoModules As Integer = 0
                Dim numberOfInputsPerModule As Integer = 0

                If DirectCast(Me.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                    Dim extIo = DirectCast(DirectCast(Me.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                    numberOfExtIoModules = extIo.MaximumQuantity
                    numberOfInputsPerModule = extIo.NumberOfInputs
                End If

                Dim numberOfInputsInExtIoModules As Integer = numberOfExtIoModules * numberOfInputsPerModule

                Dim maximumInstancesInController As Integer = result - numberOfInputsInExtIoModules
                If index < maximumInstancesInController Then
                    result = maximumInstancesInController
                Else
                    result = numberOfInputsPerModule
                End If
            End If

            Return result
        End Function

#End Region
        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Public Sub Write(value As Double, modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
            ' Writing is delegated to ShortStackObjectResourceModifyHelper with this resource and
            ' its platform cast to ShortStackPlatform.
            ShortStackObjectResourceModifyHelper.Write(DirectCast(Me.DevicePlatform, ShortStackPlatform), Me, value, modeIsManual)
        End Sub
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
            ' Up to seven inputs share one common NV; this input's node is chosen by its
            ' zero-based relative index Mod 7. When forceRefresh is set, the NV is refreshed
            ' before the node is read.
            Dim hardwareNv = GetCommonNetworkVariable()

            If forceRefresh Then
                DirectCast(hardwareNv, ILonDataObject).Refresh()
            End If

            Dim indexInArray As Integer = GetRelativeResourceIndex(False, False) Mod 7
            Return DirectCast(hardwareNv, ILonDataObject).RootFieldNode.Nodes(indexInArray).Value
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
            Dim hardwareNv = GetCommonNetworkVariable()

            If forceRefresh Then
                DirectCast(hardwareNv, ILonDataObject).Refresh()
            End If

            Dim lastNode = DirectCast(hardwareNv, ILonDataObject).RootFieldNode.Nodes
            ' The node list is treated as two halves, and the node at this input's position in the
            ' second half is read. Example: 14 nodes give an offset of 7, so relative position 2
            ' reads node 9.
            Dim numberOfVariables As Integer = CInt(lastNode.Count / 2)

            Dim indexInArray As Integer = GetRelativeResourceIndex(False, False) Mod 7 + numberOfVariables

            Return DirectCast(hardwareNv, ILonDataObject).RootFieldNode.Nodes(indexInArray).Value
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Private Function GetNetworkVariableOutput() As INetworkVariable
            ' Returns Nothing when there is no platform or when no LonMark object is named
            ' LmoName. A found NV whose format name differs from Format is switched to a clone of
            ' Format before it is returned.
            If DevicePlatform Is Nothing Then
                Return Nothing
            End If

            Dim lmo As ILonMarkObject = DevicePlatform.Device.GetService(Of ILonService).LonMarkObjects.Item(LmoName)

            If lmo Is Nothing Then
                Return Nothing
            Else

                Dim nv As INetworkVariable = DirectCast(lmo.GetObjectFromQuery($"NetworkVariables:ProgrammaticName={OutputVariableName}", False), INetworkVariable)
                If Format IsNot Nothing AndAlso DirectCast(nv, ILonDataObject).Format.FullFormatName <> Format.FullFormatName Then
                    DirectCast(nv, ILonDataObject).ChangeFormat(Format.Clone())
                End If

                Return nv
            End If
        End Function

        ' This method should not throw any exception as it is called directly on the main thread
        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Private Function GetNetworkVariables() As INetworkVariable() Implements INetworkVariableChangeableType.GetNetworkVariables
            ' The array holds a single element, which is Nothing when GetNetworkVariableOutput
            ' finds no NV.
            Return {Me.GetNetworkVariableOutput()}
        End Function

        ' This method should not throw any exception as it is called directly on the main thread
        ''' <since>Braretix.GplModel-1.0.0.0e</since>
        Private Function GetNetworkVariablesWithNames() As Dictionary(Of INetworkVariable, String) Implements INetworkVariableChangeableName.GetNetworkVariablesWithNames
            ' Maps the output NV to the name stored in NetworkName.
            Return New Dictionary(Of INetworkVariable, String) From {
                 {GetNetworkVariableOutput(), Me.NetworkName.Value}
            }
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Function GetCommonNetworkVariable() As INetworkVariable
            If DevicePlatform Is Nothing Then
                Return Nothing
            Else
                Dim lonService As ILonService = DevicePlatform.Device.GetService(Of ILonService)
                ' The common NV is looked up in the 'Program' LonMark object, and on each call its
                ' format is set to CommonOutputVariableFormat with FileScope.First and the
                ' service's ProgramId.
                Dim nv As INetworkVariable = DirectCast(lonService.LonMarkObjects.Item("Program").GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & CommonOutputVariableName, False), INetworkVariable)
                DirectCast(nv, ILonDataObject).ChangeFormat(New TypeFormatInfo(CommonOutputVariableFormat, Drf.FileScope.First, lonService.ProgramId))
                Return nv
            End If
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Private Function GetCommonResourceIndex() As Integer
            ' Counts the common-NV groups of seven that come before this input. Example with a
            ' 24-input controller and modules of 8: the controller spans Ceiling(24/7) = 4 groups,
            ' so index 30 lies in the first module, relative index 6 adds 6 \ 7 = 0, and the
            ' result is 4. Without extended IO the loop is skipped and the result stays 0.
            Dim result As Integer = 0
            Dim currentTotalIndex As Integer = 0

            If DevicePlatform IsNot Nothing AndAlso DirectCast(Me.DevicePlatform, ShortStackPlatform).SupportsExtendedIO() Then
                Dim extIo = DirectCast(DirectCast(Me.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                For extIoIndex = 0 To extIo.MaximumQuantity
                    Dim numberOfIoInModule As Integer = GetNumberOfInputsInController(currentTotalIndex)
                    If currentTotalIndex + numberOfIoInModule > Me.Index Then
                        result += GetRelativeResourceIndex(False, False) \ 7
                        Exit For
                    Else
                        result += CInt(Math.Ceiling(numberOfIoInModule / 7))
                        currentTotalIndex += numberOfIoInModule
                    End If
                Next
            End If
            Return result
        End Function
        Friend Function GetCommonResource() As ShortStackHardwareInputCommonResource
            ' The resource manager returns the common resource for this input's group as an
            ' inactive resource at GetCommonResourceIndex.
            Return DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareInputCommonResource), GetCommonResourceIndex()), ShortStackHardwareInputCommonResource)
        End Function
        ''' <since>Braretix.GplModel-1.3</since>
        Private Function GetName() As String Implements ICommonResourceAssociation.GetCommonResourceName
            ' The common resource name reported through ICommonResourceAssociation is the common
            ' resource's variable name.
            Return GetCommonResource.GetCommonVariableName()
        End Function
#Region "Network Variable Names"

        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Private Function NeedToWriteNetworkName()


            ' An exception while looking up the NV is treated like a missing NV: no write is
            ' needed.
            Dim output As INetworkVariable = Nothing
            Try
                output = Me.GetNetworkVariableOutput()
            Catch ex As Exception
            End Try

            If output Is Nothing Then
                Return False
            End If

            ' An empty stored name is filled by SetNvName first, so the comparison below is made
            ' against a computed name.
            If String.IsNullOrEmpty(Me.NetworkName.Value) Then
                Me.m_Manual = True
                SetNvName()
                Me.m_Manual = False
            End If

            ' A write is needed only when the NV's current name differs from NetworkName.
            Return output.Name <> Me.NetworkName.Value

        End Function
        ''' <since>Braretix.GplModel-1.0.0.0b</since>
        Public Function GetValidNvName(fromName As String) As String

            ' Blank or whitespace-only names fall back to the programmatic name. Any other name
            ' loses every character the platform reports as invalid in file names, and the result
            ' is trimmed.
            If fromName Is Nothing OrElse String.IsNullOrEmpty(fromName.Trim()) Then
                fromName = Me.OutputVariableName
            Else
                For Each invalidChar In Platforms.Platform.GetInvalidFilenameChars()
                    fromName = fromName.Replace(invalidChar, "")
                Next
            End If

            Return fromName.Trim()
        End Function
        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Private Function AddNvPrefix(name As String)

            ' Without an output NV, the name is returned unchanged.
            Dim network As INetworkVariable = Me.GetNetworkVariableOutput()
            If network Is Nothing Then
                Return name
            End If

            ' if option is set
            If Not Me.ManualNetworkName.Value AndAlso GeneralSettings.AddPrefixToNetWorkVariable Then

                ' The prefix is added only when the name is automatic and the prefix setting is
                ' on: 'nvi' for input NVs and 'nvo' otherwise, unless the name already starts with
                ' that prefix in any letter case.
                If network.Direction = NetworkVariableDirection.Input Then

                    If Not name.StartsWith("nvi", StringComparison.InvariantCultureIgnoreCase) Then
                        name = "nvi" & name
                    End If
                Else

                    If Not name.StartsWith("nvo", StringComparison.InvariantCultureIgnoreCase) Then
                        name = "nvo" & name
                    End If

                End If
            End If

            Return name
        End Function
        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Private Sub SetNvName()

            ' GetConditionalName returns an empty string for manual names. In that case the
            ' current NetworkName is kept, or the programmatic name is used when NetworkName is
            ' empty too.
            Dim name As String = GetConditionalName("nvo", OutputVariableName)

            Dim dispName As String = If(String.IsNullOrEmpty(name), If(Not String.IsNullOrEmpty(Me.NetworkName.Value), Me.NetworkName.Value, Me.OutputVariableName), name)

            ' The forced send is requested exactly when the chosen name equals the programmatic
            ' name; WriteNvName passes this flag to Rename.
            m_ForceSendNetworkVariableName = OutputVariableName.Equals(dispName)

            SetNvName(dispName, NetworkName)

        End Sub
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Private Function GetConditionalName(prefix As String, programmaticName As String) As String
            Dim result As String = String.Empty
            ' Manual names give an empty result. Otherwise the programmatic name is used when
            ' renaming is off, when the input is Disconnected, or when Name still equals the
            ' default display name (compared without regard to case); in all other cases the
            ' result is Name, prefixed with 'nvo' when the prefix setting is on, such as
            ' 'nvoRoomTemp'.
            If Not ManualNetworkName.Value Then
                If GeneralSettings.RenameNetworkVariable Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Disconnected
                            result = programmaticName
                        Case Else
                            If String.Equals(Name, GetDefaultNameToDisplay(), StringComparison.InvariantCultureIgnoreCase) Then
                                result = programmaticName
                            Else
                                result = $"{If(GeneralSettings.AddPrefixToNetWorkVariable, prefix, String.Empty)}{Name}"
                            End If
                    End Select
                Else
                    result = programmaticName
                End If
            End If
            Return result
        End Function

        ''' <since>Braretix.GplModel-1.0.0.0b</since>
        Private Sub SetNvName(name As String, prop As StringProperty)

            ' Resources with a negative index never receive a network name.
            If Me.Index < 0 Then
                Return
            End If

            prop.Value = FilterInvalidChars(name)
            prop.Save()

            ' The value is filtered, saved and then announced with an explicit change
            ' notification.
            prop.NotifyValueChanged(prop, Nothing)

        End Sub
        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Private Function FilterInvalidChars(name As String) As String
            ' Null or empty names are returned unchanged; otherwise every invalid file-name
            ' character is removed.
            If Not String.IsNullOrEmpty(name) Then

                For Each invalidChar In Platforms.Platform.GetInvalidFilenameChars()
                    name = name.Replace(invalidChar, "")
                Next

            End If

            Return name
        End Function
        ''' <since>Braretix.GplModel-1.0.0.0b</since>
        Public Sub SetNvName(name As String)

            ' Works like the parameterless overload, except that a manual name is replaced by the
            ' given name instead of the stored one.
            Dim newName As String = GetConditionalName("nvo", OutputVariableName)

            Dim dispName As String = If(String.IsNullOrEmpty(newName), name, newName)

            m_ForceSendNetworkVariableName = OutputVariableName.Equals(dispName)

            SetNvName(dispName, NetworkName)

        End Sub
        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Protected Sub WriteNvName(sync As Boolean)

            ' Nothing is written without a project or while the device platform is being changed.
            If Project Is Nothing OrElse Project.ChangingDevicePlatform Then
                Return
            End If

            ' The static flag keeps a synchronous rename from starting again while one is already
            ' in progress.
            Static inIt As Boolean = False

            If inIt = True OrElse Not NeedToWriteNetworkName() Then
                Return
            End If

            ' An asynchronous request only queues a RenameNetworkVariableTask and returns.
            If Not sync Then
                Dim task As RenameNetworkVariableTask = New RenameNetworkVariableTask(Me, Me.DevicePlatform)
                Me.Project.TaskManager.AddTask(task)
                Return
            End If

            inIt = True

            Try

                Dim output As INetworkVariable = Me.GetNetworkVariableOutput()
                If output Is Nothing Then
                    Return
                End If

                Try
                    ' The NV is renamed on the device and its Name is then updated locally; any
                    ' error is logged instead of thrown.
                    output.Rename(NetworkName.Value, m_ForceSendNetworkVariableName)
                    output.Name = NetworkName.Value

                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try


            Finally
                inIt = False
            End Try


        End Sub
        ''' <since>Braretix.GplModel-1.0.0.0e</since>
        Private Sub WriteNetworkVariableNames(sync As Boolean) Implements INetworkVariableChangeableName.WriteNetworkVariableNames
            ' The interface call forwards to WriteNvName with the same sync flag.
            WriteNvName(sync)
        End Sub

#End Region
        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Public Overridable Sub SetType() Implements INetworkVariableChangeableType.SetType

            ' Without a platform or device there is nothing to change.
            If Me.DevicePlatform Is Nothing OrElse Me.DevicePlatform.Device Is Nothing Then
                Return
            End If

            Dim output As INetworkVariable = Me.GetNetworkVariableOutput()

            ' When the LON service cannot change NV types offline, the change is made only while
            ' the device is online.
            If Not DevicePlatform.Device.GetService(Of ILonService)().IsFeatureSupported(ServerFeature.NetworkVariableChangeTypeOffline) AndAlso Not Me.DevicePlatform.DeviceIsOnline Then
                Return
            End If

            ' Only an unbound output NV is changed: its type first, then its format, then the
            ' configuration properties are written, and finally the NV definition resource at
            ' index 0 reconfigures the device.
            If Not output.IsBound Then
                output.ChangeType(Me.Type.Clone(), False)
                DirectCast(output, ILonDataObject).ChangeFormat(Me.Format.Clone(), True)

                WriteConfigurationProperties(DirectCast(Me.DevicePlatform, ShortStackPlatform))

                Dim definition As ShortStackNvDefinitionResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(ShortStackNvDefinitionResource), 0), ShortStackNvDefinitionResource)
                definition.ConfigureDeviceAsync(Me.DevicePlatform)

            End If
        End Sub

        Private Sub AssignCovIncrementFormat()
            ' Without a Format, the COV increment keeps whatever format it already has.
            If Me.Format IsNot Nothing Then
                ' A US temperature increment is a difference, so the difference variant of the
                ' type is used rather than an absolute temperature format. The format's name tells its
                ' units, as its conversion does, also while the project opens (before the catalog that
                ' holds the conversions is loaded).
                If Me.Format.TypeName.ToLower.StartsWith("snvt_temp") AndAlso Me.Format.FormatName.ToLower.Contains("#us") Then
                    Me.CovIncrement.Format = New TypeFormatInfo(Me.Format.TypeName & "#US_diff")
                Else
                    Me.CovIncrement.Format = Me.Format.Clone()
                End If
            End If
        End Sub

        ''' <since>Braretix.GplModel-1.0.0.0f</since>
        ''' <remarks>Method returning the <see cref="INamedObject.Name">Named</see> elements required specially for an NV. Each element flag must indicate its test result to include or not in the parent list.</remarks>
        Private Function GetIncludedTypes() As List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetIncludedTypes
            ' Adds SNVT_switch, matched on the Name member, to the types offered for this NV.
            Return New List(Of IObjectMemberEvaluator) From {
                New GenericObjectMemberEvaluator(Of String)("SNVT_switch", "Name")
            }
        End Function

        ''' <since>Braretix.GplModel-1.0.0.0f</since>
        ''' <remarks>Method returning the <see cref="INamedObject.Name">Named</see> elements required specially for an NV. Each element flag must indicate its test result to exclude or not from the parent list.</remarks>
        Private Function GetExcludedTypes() As List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetExcludedTypes
            ' Removes every type whose Type member is a structure from the offered types.
            Return New List(Of IObjectMemberEvaluator) From {
                New GenericObjectMemberEvaluator(Of NodeType)(NodeType.Struct, "Type")
            }
        End Function

        ''' <since>Braretix.GplModel-1.0.0.0c</since>
        Protected Overrides Sub OnMeasurementSystemChanged(newSystem As MeasurementSystem)

            ' The format is cloned, switched to the new system's default and reassigned through
            ' the Format setter, so the conversion, COV and NV updates run.
            MyBase.OnMeasurementSystemChanged(newSystem)

            If Me.Format IsNot Nothing Then
                Dim fmt As TypeFormatInfo = Me.Format.Clone()
                If newSystem = MeasurementSystem.Metric Then
                    fmt.ChangeToDefaultSI()
                Else
                    fmt.ChangeToDefaultUS()
                End If

                Me.Format = fmt

                ' The Format setter does nothing for an equal format, and the thermistor and
                ' setpoint-offset resource formats depend on the measurement system directly, so
                ' these two interpretations are reassigned explicitly.
                If (SignalInterpretation.Value = InputSignalInterpretation.Thermistor) Or (SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset) Then
                    AssignResourceFormat()
                End If
            End If

        End Sub

        ''' <since>Braretix.GplModel-1.2.1</since>
        Private Sub AssignResourceFormat()
            ' The measurement system is metric unless a project supplies another. Disconnected and
            ' pulse inputs leave ResourceFormat unchanged.
            Dim measurementSystem As MeasurementSystem = MeasurementSystem.Metric
            If Me.Project IsNot Nothing Then measurementSystem = Me.Project.MeasurementSystem

            Select Case SignalInterpretation.Value
                Case InputSignalInterpretation.Digital
                    ' A boolean format is created only when the current one is not already
                    ' boolean.
                    If Not TypeOf Me.ResourceFormat Is BooleanFormat Then
                        Me.ResourceFormat = New BooleanFormat()
                    End If
                Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.MultiLevel
                    AssignDrfResourceFormat()
                Case InputSignalInterpretation.SetpointOffset
                    ' A setpoint offset is a temperature difference, so the US variant uses delta
                    ' degrees Fahrenheit, while thermistors use absolute degrees.
                    If measurementSystem = MeasurementSystem.Metric Then
                        Me.ResourceFormat = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
                    Else
                        Me.ResourceFormat = New EngineeringUnitsFormat(EngineeringUnits.DeltaDegreesFahrenheit)
                    End If
                Case InputSignalInterpretation.Thermistor
                    If measurementSystem = MeasurementSystem.Metric Then
                        Me.ResourceFormat = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
                    Else
                        Me.ResourceFormat = New EngineeringUnitsFormat(EngineeringUnits.DegreesFahrenheit)
                    End If
            End Select
        End Sub

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        ''' <remarks>Sets the new format according to the underlying change.</remarks>
        Private Sub AssignDrfResourceFormat()
            ' A SNVT_switch format is shown as a boolean and needs no unit lookup.
            If Format = New TypeFormatInfo("SNVT_switch") Then
                m_logger.Debug($"Format is SNVT_Switch for {Name} : {NetworkName.Value}")
                Me.ResourceFormat = New BooleanFormat()
                Return
            End If

            m_logger.Debug($"Getting conversion info for {Name} : {NetworkName.Value}")
            Dim conversionInfo As FormatConversionInfo = Format.ConversionInfo

            m_logger.Debug($"looking for LonUnitMapping in {Name} : {NetworkName.Value}")
            Dim unitsString As String
            Dim langUnitIndex As Integer
            Dim langUnitScope As FileScope
            ' The unit comes from the format's conversion info when that info has a language index
            ' above 0, and from the type's root node otherwise.
            If conversionInfo IsNot Nothing AndAlso conversionInfo.LanguageIndex > 0 Then
                unitsString = conversionInfo.Units
                langUnitIndex = conversionInfo.LanguageIndex
                langUnitScope = conversionInfo.LanguageScope
            Else
                unitsString = Format.TypeRootNode.NodeInfo.Units
                langUnitIndex = Format.TypeRootNode.NodeInfo.LangUnitIndex
                langUnitScope = CType(Format.TypeRootNode.NodeInfo.LangUnitScope, FileScope)
            End If

            Dim unit As Units.Unit = LonUnitMappingManager.GetUnit(langUnitIndex, langUnitScope, Format.ProgramId)

            ' US temperature-difference formats are shown in delta degrees Fahrenheit, whatever
            ' the mapping returned.
            If Format.FormatName.ToLower Like "snvt_temp*diff*" AndAlso Format.ConversionInfo.MeasurementSystem = MeasurementSystem.US Then
                unit = Units.UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesFahrenheit)
            End If

            ' No resource format is assigned without a project or while the device platform is
            ' being changed.
            If Me.Project Is Nothing OrElse Me.Project.ChangingDevicePlatform Then
                Return
            End If

            ' A known unit gives an engineering-units format. Without one, a non-empty units
            ' string gives a DRF format with auto-selection off, and otherwise the resource format
            ' stays unchanged.
            If unit IsNot Nothing Then

                Me.ResourceFormat = New EngineeringUnitsFormat(unit)

            ElseIf Not String.IsNullOrEmpty(unitsString) Then

                Me.ResourceFormat = New DrfFormat(Format.Clone())
                DirectCast(Me.ResourceFormat, DrfFormat).AutoSelect = False
            End If
        End Sub

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
            ' The present value is always read with a refresh.
            Return Me.Read(True)
        End Function

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
            ' The value read is turned into a string, then into a Single for the resource format,
            ' which produces the displayed text.
            Dim value As String = CStr(Me.IPresentValueHolder_GetValue())
            If Me.ResourceFormat IsNot Nothing Then
                value = Me.ResourceFormat.GetFormattedText(CSng(value), Me.Project)
            End If
            Return value
        End Function

        ''' <since>Braretix.GplModel-1.0.0.0</since>
        Private Function IPresentValueHolder_GetFormat() As PortFormat Implements IPresentValueHolder.GetFormat
            ' The format reported is a DRF format built from Format, independent of
            ' ResourceFormat.
            Return New DrfFormat(Me.Format)
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Overrides Sub ChangeResourceIndexValidation(resource As ResourceUsageInfo)
            ' Moving this resource to another index is refused with an exception when the
            ' destination's hardware does not support this resource's signal interpretation.
            MyBase.ChangeResourceIndexValidation(resource)
            Dim destinationInput As ShortStackHardwareInputResource = DirectCast(resource, ShortStackHardwareInputResource)
            If Not Me.IsConfigurationSupported(destinationInput) Then
                Dim selectedSignal As String = EnumTools.GetEnumMemberDescription(GetType(InputSignalInterpretation), SignalInterpretation.Value)
                Throw New System.Exception($"The Resource '{Me.GetDefaultNameToDisplay()}' is configured for '{selectedSignal}', '{resource.GetDefaultNameToDisplay()}' does not support this configuration.")
            End If
        End Sub
        ''' <since>Braretix.GplModel-1.4</since>
        Public Overrides Function CanBeSwapped() As Boolean
            ' These overrides report that this resource can be swapped, cannot be renumbered and
            ' must be swapped.
            Return True
        End Function
        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Overrides Function CanBeRenumbered() As Boolean
            Return False
        End Function

        ''' <since>Braretix.GplModel-1.2.0.0</since>
        Public Overrides Function MustBeSwapped() As Boolean
            Return True
        End Function
    End Class

End Namespace
