/*
 * Base for resources backed by a BACnet Analog Output or Binary Output object. UpdateConfiguration
 * reads the Configuration element into the standard object and fixes the object type.
 * SignalCategory, derived from the runtime type of that object, then picks the analog or binary
 * branch in the other members. Emulation code reaches the resource through numeric memory element
 * codes: reads map each code to a property of the object, its priority array or a local property,
 * and output-value writes go through WriteProperty at the control engine's default priority. The
 * priority-array overrides store or clear one 1-based slot and persist priorities 1 and 8.
 */
using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Units;
using Braretix.Shared.Collections;
using Braretix.Shared.Properties;
using System;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.Common.IO
{
    /// <summary>
    /// Resource for modeling bacnet output
    /// </summary>
    public abstract class BaseBacnetOutputResource : BaseBacnetIOResource
    {
        /// <summary>
        /// Output slots by meaning, for the resources that hand their own slots on to this base
        /// (the MS/TP sunblind output). The base keeps no action or translation slot: those read NaN.
        /// </summary>
        public enum MemoryElement
        {
            /// <summary>
            /// Reading PresentValue therefore returns the priority array's effective value, falling
            /// back to the object's PresentValue.
            /// </summary>
            PresentValue = ResourceConstants.Resources.HardwareOutput,
            PriorityOverride = ResourceConstants.Resources.HardwareOutputPriority,
            Feedback = ResourceConstants.Resources.OutputResourceSetpoint,
            Action = -1,
            Translation = -2
        }

        /// <summary>
        /// The field stays null until a Configuration element has been processed, which is how
        /// ObjectType detects an unconfigured resource.
        /// </summary>
        private ObjectType? m_ObjectType;

        /// <summary>
        /// Object type
        /// </summary>
        public override ObjectType ObjectType
        {
            get
            {
                if (!m_ObjectType.HasValue)
                {
                    // Any access before UpdateConfiguration has seen a Configuration element
                    // throws.
                    throw new MemberAccessException(string.Format("Object identifier for this hardware resource {0} has not been set yet!", Name));
                }
                return m_ObjectType.Value;
            }
        }

        /// <summary>
        /// Access to bacnet object as analog output
        /// </summary>
        protected AnalogOutput AsAnalogOutput { get { return StandardObject as AnalogOutput; } }

        /// <summary>
        /// Access to bacnet object as binary output
        /// </summary>
        protected BinaryOutput AsBinaryOutput { get { return StandardObject as BinaryOutput; } }

        /// <summary>
        /// Get memory element value for output
        /// </summary>
        protected override int MemoryElementResourceValue { get { return (int)ResourceConstants.Resources.HardwareOutput; } }

        /// <summary>
        /// Get Signal category
        /// </summary>
        protected override SignalCategoryEnum SignalCategory
        {
            get
            {
                // The category follows the runtime type of the current standard object, so it
                // changes if that object is replaced.
                if (StandardObject is AnalogOutput)
                {
                    return SignalCategoryEnum.Analog;
                }
                if (StandardObject is BinaryOutput)
                {
                    return SignalCategoryEnum.Binary;
                }
                return base.SignalCategory;
            }
        }

        /// <summary>
        /// Binary pv feedback for binary written operation
        /// </summary>
        public GenericProperty<BinaryPV> Feedback { get; private set; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="manager"></param>
        public BaseBacnetOutputResource(ResourceManager manager)
            :base(manager)
        {

        }

        /// <summary>
        /// Update configuration from document
        /// </summary>
        /// <param name="document"></param>
        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);
            
            // Without a Configuration element nothing below runs, and the object type stays as it
            // was.
            var configurationElement = document.Root.Element("Configuration");
            if (configurationElement != null)
            {
                ResetStandardObject();

                // The ObjectIdentifier child must parse as type,instance. Otherwise
                // ExtractObjectIdentifier returns null, and reading ObjectType from that null
                // throws NullReferenceException.
                m_ObjectType = BacnetExtensions.ExtractObjectIdentifier(configurationElement).ObjectType;

                if (SignalCategory == SignalCategoryEnum.Analog)
                {
                    // An unknown or missing unit name falls back to NoUnits.
                    AsAnalogOutput.Units = UnitsManager.GetUnit(configurationElement.Element("Units")?.Value) ?? UnitsManager.GetUnit(EngineeringUnits.NoUnits);
                    // Convert with a null string returns 0 or false, so a missing element sets 0
                    // or false here and on the lines below. Present but non-numeric text throws
                    // FormatException.
                    AsAnalogOutput.RelinquishDefault = Convert.ToSingle(configurationElement.Element("RelinquishDefault")?.Value);

                    AsAnalogOutput.EventDetectionEnable = Convert.ToBoolean(configurationElement.Element("EventDetectionEnable")?.Value);
                    // LimitEnable is always replaced, from whatever LimitEnable values the element
                    // lists. CreateAlarmObject later reads its high and low enable bits from it.
                    AsAnalogOutput.LimitEnable = new BitString<LimitEnable>(Helper.Instance.ReadEnumValues<LimitEnable>(configurationElement.Element("LimitEnable")));
                    AsAnalogOutput.HighLimit = Convert.ToSingle(configurationElement.Element("HighLimit")?.Value);
                    AsAnalogOutput.LowLimit = Convert.ToSingle(configurationElement.Element("LowLimit")?.Value);
                    AsAnalogOutput.Deadband = Convert.ToSingle(configurationElement.Element("DeadBand")?.Value);
                    AsAnalogOutput.TimeDelay = Convert.ToUInt32(configurationElement.Element("TimeDelay")?.Value);

                    // NotifyType is parsed from its own NotifyType element, so it only
                    // changes when that text names a NotifyType member; otherwise the previous
                    // value is kept.
                    if (Enum.TryParse(configurationElement.Element("NotifyType")?.Value, out NotifyType notifyType))
                    {
                        AsAnalogOutput.NotifyType = notifyType;
                    }

                    // EventEnable is only replaced when the element exists, so an absent element
                    // keeps the previous bits.
                    if (configurationElement.Element("EventEnable") != null)
                    {
                        AsAnalogOutput.EventEnable = new BitString<EventTransitionBits>(Helper.Instance.ReadEnumValues<EventTransitionBits>(configurationElement.Element("EventEnable")));
                    }
                    // The NotificationClass text is converted to a number here; a non-numeric
                    // value makes Convert.ToUInt32 throw.
                    AsAnalogOutput.NotificationClass = Convert.ToUInt32(configurationElement.Element("NotificationClass")?.Value);
                }
                else if (SignalCategory == SignalCategoryEnum.Binary)
                {
                    // The helper returns the inactive and active texts as Item1 and Item2.
                    var inactiveActive = BaseBacnetBinaryValueResource.GetInactiveActionText(configurationElement);

                    AsBinaryOutput.InactiveText = inactiveActive.Item1;
                    AsBinaryOutput.ActiveText = inactiveActive.Item2;

                    // Unlike the analog branch, the binary relinquish default only changes when
                    // the text names a BinaryPV member or its number.
                    if (Enum.TryParse(configurationElement.Element("RelinquishDefault")?.Value, out BinaryPV res))
                    {
                        AsBinaryOutput.RelinquishDefault = res;
                    }

                    AsBinaryOutput.EventDetectionEnable = Convert.ToBoolean(configurationElement.Element("EventDetectionEnable")?.Value);
                    AsBinaryOutput.TimeDelay = Convert.ToUInt32(configurationElement.Element("TimeDelay")?.Value);

                    if (Enum.TryParse(configurationElement.Element("NotifyType")?.Value, out NotifyType nType))
                    {
                        AsBinaryOutput.NotifyType = nType;
                    }

                    if (configurationElement.Element("EventEnable") != null)
                    {
                        AsBinaryOutput.EventEnable = new BitString<EventTransitionBits>(Helper.Instance.ReadEnumValues<EventTransitionBits>(configurationElement.Element("EventEnable")));
                    }
                    AsBinaryOutput.NotificationClass = Convert.ToUInt32(configurationElement.Element("NotificationClass")?.Value);
                }
                else
                {
                    // An object that is neither an analog nor a binary output is only logged, and
                    // none of its properties are set.
                    LoggingProvider.Resource.Debug(string.Format("No bacnet standard object input backing this resource {0}", Name));
                }
            }
        }

        /// <summary>
        /// Initialize properties
        /// </summary>
        protected override void InitializeProperties()
        {
            base.InitializeProperties();

            AddProperty(Feedback = new GenericProperty<BinaryPV>(this, "Feedback"));

            Feedback.ValueChanged += (object _, PropertyValueChangedEventArgs __) =>
            {
                // The handler reacts only for binary outputs with event detection enabled and an
                // alarm already created. It switches the alarm on if needed and sets its alarm
                // value to the opposite of the feedback, so Feedback Active makes the alarm value
                // Inactive and the reverse.
                if (IsEventDetectionEnabled && Alarm != null && SignalCategory == SignalCategoryEnum.Binary)
                {
                    if (!Alarm.IsEnabled)
                    {
                        Alarm.IsEnabled = true;
                    }
                    (Alarm as Braretix.Emulator.Device.Bacnet.Alarm.BacnetBinaryAlarm).AlarmValue = Feedback.Value == BinaryPV.Active ? BinaryPV.Inactive : BinaryPV.Active;
                }
            };
        }

        /// <summary>
        /// Read the emulation value by memory element type
        /// </summary>
        /// <param name="memoryElementType"></param>
        /// <returns></returns>
        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch (memoryElementType)
            {
                case ResourceConstants.Resources.HardwareOutput:

                    // Without a standard object the output value is NaN.
                    if (StandardObject != null)
                    {
                        var priorityArray = (StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.PriorityArray).Value as PriorityArray);
                        var priorityArrayValue = priorityArray?.GetEffectiveValue();
                        var analogValue = (StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.PresentValue).Value);
                        // The priority array's effective value wins, and only when it is null is
                        // the PresentValue property used. Either value is converted to float.
                        return Convert.ToSingle(priorityArrayValue != null ? priorityArrayValue : analogValue);
                    }
                    return Single.NaN;

                case ResourceConstants.Resources.HardwareOutputFlag:
                    // Status flags are reported as one bitmask number.
                    return Convert.ToSingle(Helper.Instance.GetBitMaskValue<StatusFlags>(StatusFlags));
                case ResourceConstants.Resources.OutputResourceMemory:
                    {
                        // The analog object is tried first, then the binary one, and Normal is the
                        // result when neither exists.
                        var currentValue = AsAnalogOutput?.EventState ?? AsBinaryOutput?.EventState ?? EventState.Normal;

                        return Convert.ToSingle(currentValue);
                    }

                case ResourceConstants.Resources.ForceResourceMemory:
                    // Booleans read back as 1 or 0.
                    return Convert.ToSingle(ForceCov.Value);

                case ResourceConstants.Resources.HardwareOutputReliability:
                    return Convert.ToSingle(AsAnalogOutput?.Reliability ?? AsBinaryOutput?.Reliability ?? Reliability.NoFaultDetected);

                case ResourceConstants.Resources.HardwareOutputTrigger:
                    return Convert.ToSingle(TriggerBroadcast.Value);

                case ResourceConstants.Resources.UpdateReceived:
                    return (GetUpdateReceived());

                case ResourceConstants.Resources.HardwareOutputPriority:
                    {
                        // When no priority level comes back (null), the read is NaN.
                        int? priorityLevel = (StandardObject?.Properties.GetPropertyFromIdentifier(PropertyIdentifier.PriorityArray).Value as PriorityArray)?.GetEffectivePriority(0);
                        return Convert.ToSingle(priorityLevel != null ? priorityLevel.Value : Single.NaN);
                    }

                case ResourceConstants.Resources.OutputResourceSetpoint:
                    // Binary outputs expose Feedback under this code and analog outputs expose the
                    // alarm setpoint; other objects read NaN.
                    if (SignalCategory == SignalCategoryEnum.Binary)
                    {
                        // The value is converted through int, so the BinaryPV member's numeric
                        // code is returned.
                        return Convert.ToInt32(Feedback.Value);
                    }
                    else if (SignalCategory == SignalCategoryEnum.Analog)
                    {
                        return Convert.ToSingle(AlarmSetpoint.Value);
                    }
                    return Single.NaN;
                case ResourceConstants.Resources.BacnetChangeOfStateCount:
                    {
                        // These counters exist only on binary outputs, so an analog output reads
                        // NaN.
                        return AsBinaryOutput?.ChangeOfStateCount ?? Single.NaN;
                    }

                case ResourceConstants.Resources.BacnetElapsedActiveTime:
                    {
                        return AsBinaryOutput?.ElapsedActiveTime ?? Single.NaN;
                    }

                case ResourceConstants.Resources.PriorityEffectiveValue:
                    // This code is an alias answered by the HardwareOutput read above.
                    return ReadMemoryElementValue(ResourceConstants.Resources.HardwareOutput);
                default:
                    // Unknown codes read as NaN, whereas WriteMemoryElementValue throws for
                    // unknown codes.
                    return Single.NaN;
            }
        }

        /// <summary>
        /// Write the emulation value by memory element type
        /// </summary>
        /// <param name="memoryElementType"></param>
        /// <param name="value"></param>
        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch (memoryElementType)
            {
                case ResourceConstants.Resources.HardwareOutput:
                    {
                        // The write lands in the priority slot the control engine names as its
                        // default, not at a fixed priority.
                        int fileIndex = (Manager.Emulator.GetService<Braretix.Emulator.Device.ControlEngine.ControlEngine>() as IBacnetControlEngine).DefaultPriorityArrayWriteIndex;
                        WriteProperty(PropertyIdentifier.PresentValue, -1, fileIndex, value);
                    }
                    break;
                case ResourceConstants.Resources.OutputResourceMemory:
                    {
                        if (StandardObject is AnalogOutput)
                        {
                            // The float is truncated to int before the cast, so 2.9 becomes 2. No
                            // range check is made, and other object types ignore the write.
                            AsAnalogOutput.EventState = (EventState)((int)value);
                        }
                        else if (StandardObject is BinaryOutput)
                        {
                            AsBinaryOutput.EventState = (EventState)((int)value);
                        }
                    }
                    break;
                case ResourceConstants.Resources.HardwareOutputFlag:
                    // Status flags cannot be written through this path.
                    throw new NotSupportedException(string.Format("BaseBacnetOutputResource::WriteMemoryElementValue::HardwareOutputFlag::the MemoryElement {0} not supported in the resource {1}", memoryElementType, GetType().Name));
                case ResourceConstants.Resources.ForceResourceMemory:
                    // Any nonzero value sets true.
                    ForceCov.Value = Convert.ToBoolean(value);
                    break;

                case ResourceConstants.Resources.HardwareOutputReliability:
                    {
                        if (StandardObject is AnalogOutput)
                        {
                            // This write uses the same truncation and object-type rule as the
                            // event-state write.
                            AsAnalogOutput.Reliability = (Reliability)((int)value);
                        }
                        else if (StandardObject is BinaryOutput)
                        {
                            AsBinaryOutput.Reliability = (Reliability)((int)value);
                        }
                    }
                    break;
                case ResourceConstants.Resources.HardwareOutputTrigger:
                    TriggerBroadcast.Value = Convert.ToBoolean(value);
                    break;
                case ResourceConstants.Resources.UpdateReceived:
                    UpdateReceived.Value = Convert.ToBoolean(value);
                    break;
                case ResourceConstants.Resources.OutputResourceSetpoint:
                    // This mirrors the read of the same code: binary outputs take the value as
                    // Feedback, analog outputs as the alarm setpoint, and others ignore it.
                    if (SignalCategory == SignalCategoryEnum.Binary)
                    {
                        // The value is truncated to int and cast to BinaryPV without a range
                        // check.
                        Feedback.Value = (BinaryPV)((int)value);
                    }
                    else if (SignalCategory == SignalCategoryEnum.Analog)
                    {
                        AlarmSetpoint.Value = value;
                    }
                    break;
                // Code 58 is accepted and ignored, so writing it does not throw.
                case 58:
                    break;
                default:

                    // Any other code, including read-only ones such as BacnetChangeOfStateCount or
                    // HardwareOutputPriority, throws NotSupportedException.
                    throw new NotSupportedException(string.Format("BaseBacnetOutputResource::WriteMemoryElementValue::default::the MemoryElement {0} not supported in the resource {1}", memoryElementType, GetType().Name));
            }
        }

        /// <summary>
        /// Creates the alarma object (analog or binary) to handle overridden and fault
        /// </summary>
        /// <returns></returns>
        protected override IAlarm CreateAlarmObject()
        {
            // The alarm is built from the values UpdateConfiguration stored on the standard
            // object, so configuration must run before the alarm is created.
            if (SignalCategory == SignalCategoryEnum.Analog)
            {
                // The high and low limits are only enabled when LimitEnable contains the matching
                // bit, and TimeDelay is cast from uint to int.
                return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetAnalogAlarm(AsAnalogOutput.EventDetectionEnable, AsAnalogOutput.LimitEnable.Contains(LimitEnable.HighLimitEnable), AsAnalogOutput.HighLimit, AsAnalogOutput.LimitEnable.Contains(LimitEnable.LowLimitEnable), AsAnalogOutput.LowLimit, AsAnalogOutput.Deadband, (int)AsAnalogOutput.TimeDelay, TimeDelayNormal.Value, Manager.Emulator.GetService<TimeService>());
            }
            else if (SignalCategory == SignalCategoryEnum.Binary)
            {
                return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetBinaryAlarm(AsBinaryOutput.EventDetectionEnable, BinaryPV.Active, (int)AsBinaryOutput.TimeDelay, TimeDelayNormal.Value, Manager.Emulator.GetService<TimeService>());
            }
            else
            {
                // Only analog and binary outputs get an alarm; any other object throws.
                throw new InvalidOperationException();
            }
        }

        /// <summary>
        /// Checks if the value is valid or not
        /// </summary>
        /// <param name="priority"></param>
        /// <param name="value"></param>
        /// <returns></returns>
        protected override bool IsValueValidForWriting(int priority, object value)
        {
            // Null value is acceptable because it deassign the priority
            if (value is null)
            {
                return true;
            }

            if (SignalCategory == SignalCategoryEnum.Binary)
            {
                float floatValue = Convert.ToSingle(value);
                // A binary write must equal the numeric code of Inactive or Active exactly, so a
                // value such as 0.5 is rejected. A value Convert.ToSingle cannot handle throws
                // instead of returning false.
                return floatValue == (float)BinaryPV.Inactive || floatValue == (float)BinaryPV.Active;
            }
            else
            {
                // Analog values are not range-checked here.
                return true;
            }
        }

        /// <summary>
        /// Sets the value on priority
        /// </summary>
        /// <param name="priorityArrayProp"></param>
        /// <param name="priority"></param>
        /// <param name="value"></param>
        protected override void SetValueOnPriority(PriorityArray priorityArrayProp, int priority, object value)
        {
            // Verify whether access denied priority is allocated already, this priority can be only relinquished
            if (priority == Convert.ToInt32(CommandPriority.MinimumOnOff))
            {
                // The exception aborts the write before any slot is changed or persisted.
                throw new Exception($"The property access denied for this priority {priority}.");
            }

            // Analog
            if (SignalCategory == SignalCategoryEnum.Analog)
            {
                // Priorities are 1-based and the array is 0-based, so priority 8 writes
                // Priorities[7]. The value must be a boxed float, because unboxing a boxed double
                // or int to float throws InvalidCastException.
                priorityArrayProp.Priorities[priority - 1].Real = (float)value;
            }
            // Binary
            else if (SignalCategory == SignalCategoryEnum.Binary)
            {
                float floatValue = Convert.ToSingle(value);
                if (floatValue == (float)BinaryPV.Inactive || floatValue == (float)BinaryPV.Active)
                {
                    // The value is stored as a boolean, with nonzero meaning true. A value that is
                    // neither code leaves the slot unchanged without an error.
                    priorityArrayProp.Priorities[priority - 1].Boolean = Convert.ToBoolean(value);
                }
            }

            // Only priorities 1 and 8 update the persistency record; writes at other levels are
            // not persisted here.
            if (priority == 1 || priority == 8)
            {
                AddOrUpdatePersistencyRecord();
            }
        }

        /// <summary>
        /// Sets the null value on priority
        /// </summary>
        /// <param name="priorityArrayProp"></param>
        /// <param name="priority"></param>
        protected override void SetNullOnPriority(PriorityArray priorityArrayProp, int priority)
        {
            // Analog
            if (SignalCategory == SignalCategoryEnum.Analog)
            {
                // Setting IsNull relinquishes the slot, with the same 1-based to 0-based shift.
                // Unlike SetValueOnPriority, no priority is refused here.
                priorityArrayProp.Priorities[priority - 1].RealProperty.IsNull = true;
            }
            // Binary
            else if (SignalCategory == SignalCategoryEnum.Binary)
            {
                priorityArrayProp.Priorities[priority - 1].BooleanProperty.IsNull = true;
            }

            // Clearing priority 1 or 8 is persisted just as setting them is.
            if (priority == 1 || priority == 8)
            {
                AddOrUpdatePersistencyRecord();
            }
        }
    }
}
