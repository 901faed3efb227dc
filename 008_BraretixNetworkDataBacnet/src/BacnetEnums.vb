''' <summary>
''' Declares the BACnet enumerations for segmentation support, reject reasons, device
''' reinitialization states, reliability and property identifiers, plus a local mode for reporting
''' read failures. Apart from ReadPropertyErrorMode, every numeric value is the code BACnet assigns,
''' so a decoded integer converts to a member with a plain cast and back again. PropertyIdentifier
''' also tags many members with an Asn mapping attribute. The attribute names either the ASN.1
''' primitive the property value is encoded as, plus the bit-naming enumeration for bit strings, or
''' a complex type that stands for the whole value. Members without an attribute declare no encoding
''' here, so adding one is needed before a value type can be inferred from the identifier alone.
''' </summary>
Public Enum SegmentationType
  SegmentedBoth = 0
  SegmentedTransmit = 1
  SegmentedReceive = 2
  NoSegmentation = 3
End Enum

''' <summary>
''' A local setting rather than a BACnet code. The names separate three policies for a
''' multi-property read: never raise, raise when at least one property failed, or raise only when
''' every property failed. A read where some properties succeed and some fail raises only under
''' ThrowIfAnyFailed.
''' </summary>
Public Enum ReadPropertyErrorMode
  DoNotThrow = 0
  ThrowIfAnyFailed = 1
  ThrowIfAllFailed = 2
End Enum

''' <summary>
''' Codes for the reason field of a BACnet Reject PDU. Other (0) is the catch-all when none of the
''' specific reasons 1 to 9 fits.
''' </summary>
Public Enum RejectReason
  Other = 0
  BufferOverflow = 1
  InconsistentParameters = 2
  InvalidParameterDataType = 3
  InvalidTag = 4
  MissingRequiredParameter = 5
  ParameterOutOfRange = 6
  TooManyArguments = 7
  UndefinedEnumeration = 8
  UnrecognizedService = 9
End Enum

''' <summary>
''' Values of the reinitialized-state-of-device parameter in the BACnet ReinitializeDevice service.
''' The backup and restore members bracket a backup or restore sequence, and AbortRestore ends a
''' restore without completing it.
''' </summary>
Public Enum ReinitializationState
  ColdStart = 0
  WarmStart = 1
  StartBackup = 2
  EndBackup = 3
  StartRestore = 4
  EndRestore = 5
  AbortRestore = 6
End Enum

''' <summary>
''' Values a BACnet Reliability property can report. NoFaultDetected (0) is the healthy state, and
''' each other member names a specific fault.
''' </summary>
Public Enum Reliability
  NoFaultDetected = 0
  NoSensor = 1
  OverRange = 2
  UnderRange = 3
  OpenLoop = 4
  ShortedLoop = 5
  NoOutput = 6
  UnreliableOther = 7
  ProcessError = 8
  MultiStateFault = 9
  ConfigurationError = 10
  ''' <summary>
  ''' Kept as a placeholder so that CommunicationFailure stays at its BACnet code 12 rather than
  ''' shifting down to 11.
  ''' </summary>
  Reserved = 11
  CommunicationFailure = 12
End Enum

''' <summary>
''' The underlying type is declared as Int32 so that the negative Unknown sentinel and the vendor
''' codes from 1000 upward both fit. Members are ordered roughly by name rather than by value, so
''' check any new code against every existing number. Duplicate values would make ToString and Enum
''' parsing return one of the clashing names unpredictably.
''' </summary>
Public Enum PropertyIdentifier As System.Int32
  ''' <summary>
  ''' -1 lies outside every BACnet property code, so it can mark an identifier that was absent or
  ''' could not be mapped without colliding with a real property.
  ''' </summary>
  Unknown = -1
  ''' <summary>
  ''' The ' New in ' notes on members give the BACnet protocol revision or addendum that introduced
  ''' the property. Properties without a note come from earlier editions.
  ''' </summary>
  AcceptedModes = 175
  ''' <summary>
  ''' For bit-string properties, the second attribute argument is the enumeration whose members name
  ''' the bit positions. Here those are the event transition bits, one per to-offnormal, to-fault
  ''' and to-normal transition.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.BitString, GetType(BitString(Of EventTransitionBits)))> AckedTransitions = 0
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> AckRequired = 1
  Action = 2
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> ActionText = 3
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> ActiveText = 4
  ActiveVtSessions = 5
  ActiveCovSubscriptions = 152 ' New in 1.11-Addendum-2013-04a
  AdjustValue = 176 ' New in 1.14-Addendum-2015-4b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> AlarmValue = 6
  AlarmValues = 7
  ''' <summary>
  ''' All, Required (105) and Optional (80) are the special identifiers BACnet reserves for
  ''' ReadPropertyMultiple requests that ask for a group of properties. They are not properties an
  ''' object stores, and so none of them has a mapping attribute.
  ''' </summary>
  All = 8
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> AllWritesSuccessful = 9
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ApduSegmentTimeout = 10
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ApduTimeout = 11
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> ApplicationSoftwareVersion = 12
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> Archive = 13
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> AttemptedSamples = 124 ' New in 1.11-Addendum-2012-04aa
  AutoSlaveDiscovery = 169 ' New in 1.13-Addendum-2013-16
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> AverageValue = 125 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> BackupFailureTimeout = 153 ' New in 1.11-Addendum-2013-16r
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> Bias = 14
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> BufferSize = 126 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ChangeOfStateCount = 15
  ChangeOfStateTime = 16
  ClientCovIncrement = 127 ' New in 1.11-Addendum-2012-04aa
  ConfigurationFiles = 154 ' New in 1.11-Addendum-2013-04a
  ControlledVariableReference = 19
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> ControlledVariableUnits = 20
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> ControlledVariableValue = 21
  Count = 177 ' New in 1.14-Addendum-2015-4b
  CountBeforeChange = 178 ' New in 1.14-Addendum-2015-4b
  CountChangeTime = 179 ' New in 1.14-Addendum-2015-4b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> CovIncrement = 22
  CovPeriod = 180	' New in 1.14-Addendum-2015-4b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> CovResubscriptionInterval = 128 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> DatabaseRevision = 155 ' New in 1.11-Addendum-2012-04aa
  DateList = 23
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> DaylightSavingsStatus = 24
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> Deadband = 25
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> DerivativeConstant = 26
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> DerivativeConstantUnits = 27
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> Description = 28
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> DescriptionOfHalt = 29
  DeviceAddressBinding = 30
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> DeviceType = 31
  DirectReading = 156 ' New in 1.11-Addendum-2013-04a
  EffectivePeriod = 32 ' New in 1.14-Addendum-2015-4b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ElapsedActiveTime = 33 ' New in 1.11-Addendum-2013-04a
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> ErrorLimit = 34 ' New in 1.11-Addendum-2013-04a
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.BitString, GetType(BitString(Of EventTransitionBits)))> EventEnable = 35
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> EventState = 36
  ''' <summary>
  ''' The value is a sequence of TimeStamp entries, so the sequence wrapper type is named instead of
  ''' a primitive. In BACnet it holds one timestamp per event transition.
  ''' </summary>
  <Asn.AsnMapToComplexType(GetType(Asn.SequenceOfWrapper(Of TimeStamp)))> EventTimeStamps = 130 ' New in 1.11-Addendum-2012-04aa
  EventType = 37
  EventParameters = 83 ' New in 1.2
  ''' <summary>
  ''' Complex mappings name a type that represents the whole structured value. Here the property and
  ''' that type share the name ExceptionSchedule.
  ''' </summary>
  <Asn.AsnMapToComplexType(GetType(ExceptionSchedule))> ExceptionSchedule = 38
  FaultValues = 39 ' New in 1.12-Addendum-2015-4b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> FeedbackValue = 40
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> FileAccessMethod = 41
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> FileSize = 42
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> FileType = 43
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> FirmwareRevision = 44
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> HighLimit = 45
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> InactiveText = 46
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> InProcess = 47 ' New in 1.11-Addendum-2013-04a
  <Asn.AsnMapToComplexType(GetType(ObjectPropertyReference))> InputReference = 181	' New in 1.14-Addendum-2015-4b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> InstanceOf = 48
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> IntegralConstant = 49
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> IntegralConstantUnits = 50
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> LastNotifyRecord = 173 ' New in 1.12-Addendum-2015-4b
  LastRestoreTime = 157 ' New in 1.11-Addendum-l2013-16r
  LifeSafetyAlarmValues = 166 ' New in 14.11-Addendum-2015-03
  ''' <summary>
  ''' Bits are named by the LimitEnable enumeration, which shares its name with this member. Each
  ''' bit turns the low-limit or high-limit check on or off independently.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.BitString, GetType(BitString(Of LimitEnable)))> LimitEnable = 52
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> LimitMonitoringInterval = 182	' New in 1.14-Addendum-2015-4b
  ListOfGroupMembers = 53
  ListOfObjectPropertyReferences = 54
  ListOfSessionKeys = 55
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Date)> LocalDate = 56
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Time)> LocalTime = 57
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> Location = 58
  LogBuffer = 131 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToComplexType(GetType(DeviceObjectPropertyReference))> LogDeviceObjectProperty = 132 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> LogEnable = 133 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> LogInterval = 134 ' New in 1.11-Addendum-2012-04aa
  LoggingObject = 183 ' New in 1.16-Addendum-2016-6e
  LoggingRecord = 184	' New in 14.16-Addendum-2016-6e
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> LowLimit = 59
  MaintenanceRequired = 158 ' New in 1.11-Addendum-2013-04a
  ManipulatedVariableReference = 60
  ManualSlaveAddressBinding = 170 ' New in 1.13-Addendum-2013-16
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> MaximumOutput = 61
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> MaximumValue = 135 ' New in 1.11-Addendum-2012-04aa
  MaximumValueTimestamp = 149 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> MaxApduLengthAccepted = 62
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> MaxInfoFrames = 63
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> MaxMaster = 64
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> MaxPresValue = 65
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> MaxSegmentsAccepted = 167
  MemberOf = 159 ' New in 1.11-Addendum-2013-04a
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> MinimumOffTime = 66
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> MinimumOnTime = 67
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> MinimumOutput = 68
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> MinimumValue = 136 ' New in 1.11-Addendum-2012-04aa
  MinimumValueTimestamp = 150 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> MinPresValue = 69
  Mode = 160 ' New in 1.11-Addendum-2013-04a
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> ModelName = 70
  ModificationDate = 71
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> NotificationClass = 17
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> NotificationThreshold = 137 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> NotifyType = 72 ' New in 1.2
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> NumberOfAPDURetries = 73
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> NumberOfStates = 74
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.ObjectIdentifier)> ObjectIdentifier = 75
  ObjectList = 76
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> ObjectName = 77
  ObjectPropertyReference = 78
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> ObjectType = 79
  OperationExpected = 161 ' New in 1.11-Addendum-2013-04a
  ''' <summary>
  ''' Written in brackets because Optional is a Visual Basic keyword. [ReadOnly] below needs
  ''' brackets for the same reason.
  ''' </summary>
  [Optional] = 80
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> OutOfService = 81
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> OutputUnits = 82
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> Polarity = 84
  Prescale = 185	' New in 1.14-Addendum-2015-4b
  ''' <summary>
  ''' Mapped to AnyType because the datatype of a present value depends on the object type: real for
  ''' analog objects, enumerated for binary objects and unsigned for multi-state objects.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.AnyType)> PresentValue = 85
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> Priority = 86
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> PulseRate = 186	' New in 1.14-Addendum-2015-4b
  ''' <summary>
  ''' In BACnet the priority array holds sixteen command slots, each either a value or null. It is
  ''' therefore mapped to a complex type instead of a primitive.
  ''' </summary>
  <Asn.AsnMapToComplexType(GetType(PriorityArray))> PriorityArray = 87
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> PriorityForWriting = 88
  ProcessIdentifier = 89
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> ProfileName = 168 ' New in 1.13-Addendum-2013-06b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> ProgramChange = 90
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> ProgramLocation = 91
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> ProgramState = 92
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> ProportionalConstant = 93
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> ProportionalConstantUnits = 94
  ''' <summary>
  ''' Each bit position matches an ObjectType code. For example, bit 8 set means the device supports
  ''' object type 8.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.BitString, GetType(BitString(Of ObjectType)))> ProtocolObjectTypesSupported = 96 ' New in 1.2
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ProtocolRevision = 139 ' New in 1.11-Addendum-2012-04aa  
  ''' <summary>
  ''' Each bit position matches a ServiceType code, so the bit string lists which BACnet services
  ''' the device executes.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.BitString, GetType(BitString(Of ServiceType)))> ProtocolServicesSupported = 97 ' New in 1.2
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ProtocolVersion = 98
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> [ReadOnly] = 99
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> ReasonForHalt = 100
  RecipientList = 102 ' New in 1.2
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> RecordsSinceNotification = 140 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> RecordCount = 141 ' New in 1.11-Addendum-2012-04aa
  ''' <summary>
  ''' Encoded as enumerated. The codes it carries are those listed in the Reliability enumeration
  ''' declared above.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> Reliability = 103
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> RelinquishDefault = 104
  Required = 105
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> Resolution = 106
  Scale = 187	' New in 1.14-Addendum-2015-4b
  ScaleFactor = 188	' New in 1.14-Addendum-2015-4b
  ScheduleDefault = 174 ' New in 1.13-Addendum-2013-18
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> SegmentationSupported = 107
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> Setpoint = 108
  SetpointReference = 109
  SlaveAddressBinding = 171 ' New in 1.13-Addendum-2013-16
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> SlaveProxyEnable = 172 ' New in 1.13-Addendum-2013-16
  Setting = 162 ' New in 1.11-Addendum-2013-04a
  Silenced = 163 ' New in 1.11-Addendum-2013-04a
  StartTime = 142 ' New in 1.11-Addendum-2012-04aa
  StateText = 110 ' New in 1.2
  ''' <summary>
  ''' The BACnet status flags are four bits: in-alarm, fault, overridden and out-of-service, named
  ''' here by the StatusFlags enumeration.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.BitString, GetType(BitString(Of StatusFlags)))> StatusFlags = 111
  StopTime = 143 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> StopWhenFull = 144 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> SystemStatus = 112
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> TimeDelay = 113
  TimeOfActiveTimeReset = 114 ' New in 1.11-Addendum-2012-04aa
  TimeOfStateCountReset = 115 ' New in 1.11-Addendum-2012-04aa
  TimeSynchronizationRecipients = 116 ' New in 1.2
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> TotalRecordCount = 145 ' New in 1.11-Addendum-2012-04aa
  TrackingValue = 164 ' New in 1.11-Addendum-2013-04a
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> Units = 117
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> UpdateInterval = 118 ' New in 1.2
  UpdateTime = 189	' New in 1.14-Addendum-2015-4b
  ''' <summary>
  ''' The only member mapped to SignedInteger, because a UTC offset in minutes is negative east of
  ''' UTC.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.SignedInteger)> UtcOffset = 119 ' New in 1.2
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ValidSamples = 146 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ValueBeforeChange = 190	' New in 1.14-Addendum-2015-4b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ValueSet = 191	' New in 1.14-Addendum-2015-4b
  ValueChangeTime = 192	' New in 1.14-Addendum-2015-4b
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> VarianceValue = 151 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Enumerated)> VendorIdentifier = 120
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.CharacterString)> VendorName = 121
  VtClassesSupported = 122 ' New in 1.2
  ''' <summary>
  ''' The property name is WeeklySchedule, but the mapped type is WeekSchedule. The value in BACnet
  ''' is an array of seven daily schedules, one per weekday.
  ''' </summary>
  <Asn.AsnMapToComplexType(GetType(WeekSchedule))> WeeklySchedule = 123 ' New in 1.2
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> WindowInterval = 147 ' New in 1.11-Addendum-2012-04aa
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> WindowSamples = 148 ' New in 1.11-Addendum-2012-04aa
  ZoneMembers = 165 ' New in 1.11-Addendum-2013-04a
  ''' <summary>
  ''' A standard BACnet code that lies well above the numbers listed before it. Any code under 512
  ''' belongs to the range BACnet reserves for standard properties.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> EventDetectionEnable = 353
  ''' <summary>
  ''' Codes from 1000 upward lie in the BACnet proprietary range, which starts at 512. Other devices
  ''' will not recognise these properties unless they share these assignments, so keep each number
  ''' fixed once it is in use.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> CovMinSendTime = 1000
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> ScheduleTimeToNextState = 1001
  ''' <summary>
  ''' Mapped to AnyType like PresentValue, since the next scheduled value takes whatever datatype
  ''' the schedule writes.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.AnyType)> ScheduleNextState = 1002
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> PidSaturationTime = 1003 'Duration
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> CustomCovPeriod = 1004 'Duration in seconds
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.UnsignedInteger)> PidRampTime = 1005 'Duration Unsigned integer
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> PidSaturationTimeLowLimitEnable = 1006 'Boolean 
  ''' <summary>
  ''' The two saturation limit flags are separate booleans, so the low and high saturation checks
  ''' can be enabled independently.
  ''' </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Boolean)> PidSaturationTimeHighLimitEnable = 1007 'Boolean 
  ''' <summary> The PID loop deadband an IP2 controller exposes on remote objects; code chosen as the next free vendor code. </summary>
  <Asn.AsnMapToPrimitive(Asn.AsnPrimitiveType.Real)> LoopDeadband = 1008
End Enum
