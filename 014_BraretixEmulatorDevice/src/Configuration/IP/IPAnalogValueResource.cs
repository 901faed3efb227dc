/*
 * Presents an IP-emulator analog value object to the control engine as numbered memory elements,
 * and loads its extra settings from the XML configuration. ReadMemoryElementValue and
 * WriteMemoryElementValue route each element to a property of the underlying standard object or to
 * a resource property. Reading an unhandled element yields NaN, while writing one throws.
 * CreateAlarmObject builds the analog alarm from the standard object's limits, deadband and time
 * delay, plus the configured TimeDelayNormal. ConfigureSecondChance is a separate pass that sets
 * up the alarm inhibit source and then the trend log.
 */
using System;
using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Emulator.Device.Model;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Properties;
using System.Linq;
using System.Xml.Linq;
using Braretix.Emulator.Device.Model.Services.Bacnet;

namespace Braretix.Emulator.Device.Configuration.IP
{
    /// <summary>
    /// AnalogValueAlarmInhibit is write-only here: reading it falls to the default case and returns
    /// NaN. AnalogValueFlag and AnalogValuePriorityOverride are read-only and throw when written.
    /// </summary>
    [MemoryElementSupport(
    IPMemoryElement.AnalogValue,
    IPMemoryElement.AnalogValueAlarmSetpoint,
    IPMemoryElement.AnalogValueEventstate,
    IPMemoryElement.AnalogValueFlag,
    IPMemoryElement.AnalogValueForceCov,
    IPMemoryElement.AnalogValuePriorityOverride,
    IPMemoryElement.AnalogValueReliability,
    IPMemoryElement.AnalogValueTriggerBroadcast,
    IPMemoryElement.AnalogValueUpdateReceived,
    IPMemoryElement.AnalogValueAlarmInhibit)]
    [IPResourceCharacteristics("AnalogValue")]
    [SupportedEmulator(typeof(IPDeviceEmulator))]
    public class IPAnalogValueResource : BaseBacnetAnalogValueResource, ISupportAlarmInhibit, IResourceConfigureSecondChance, ITrendable
    {
        #region implementation

        protected override int MemoryElementResourceValue => (int)IPResourceTypes.AnalogValue;

        protected override BitString<StatusFlags> StatusFlags => StandardObject.StatusFlags;

        /// <summary> Extracted AlarmInhibit SourceIdentifier </summary>
        public ObjectIdentifier AlarmInhibitSourceObjectIdentifier { get; private set; }

        #endregion implementation

        #region overrides

        /// <summary>
        /// COV reporting is unconditionally on for this resource type.
        /// </summary>
        protected override bool IsCOVEnabled => true;

        #endregion overrides

        #region overrides

        /// <summary> The Analog value's bacnet object </summary>
        public BacnetObjectResource AsBacnetResource => this;

        #endregion overrides

        #region ctor

        public IPAnalogValueResource(ResourceManager manager) : base(manager) { }

        #endregion ctor

        #region configuration

        /// <summary>
        /// The base configuration is applied first. Without a Configuration element, every value
        /// below keeps its previous content. A missing child element gives 0 for TimeDelayNormal,
        /// false for Persist16 and null for the text values, because Convert.ToInt32 and
        /// Convert.ToBoolean map null to their defaults.
        /// </summary>
        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);
            var configurationElement = document.Root.Element("Configuration");
            if (configurationElement != null)
            {
                TimeDelayNormal.Value = Convert.ToInt32(configurationElement.Element("TimeDelayNormal")?.Value);
                AlarmInhibitSourceObjectIdentifier = this.ExtractNewAlarmInhibitSourceIdentifier(configurationElement);
                Description.Value = configurationElement.Element("Description")?.Value;
                BroadcastMode.Value = configurationElement.Element("BroadcastMode")?.Value;
                Persist16.Value = Convert.ToBoolean(configurationElement.Element("Persist16")?.Value);
                OffNormalText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("OffNormal")?.Value;
                FaultText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("Fault")?.Value;
                NormalText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("Normal")?.Value;
            }
        }

        #endregion configuration

        #region IMemoryElementResource

        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch ((IPMemoryElement)memoryElementType)
            {
                case IPMemoryElement.AnalogValue:
                    // When no priority slot holds a value, GetEffectiveValue yields null and the
                    // relinquish default is returned instead.
                    return Convert.ToSingle(StandardObject.PriorityArray.GetEffectiveValue() ?? StandardObject.RelinquishDefault);
                case IPMemoryElement.AnalogValueAlarmSetpoint:
                    return AlarmSetpoint.Value;
                case IPMemoryElement.AnalogValueEventstate:
                    return (int)StandardObject.EventState;
                case IPMemoryElement.AnalogValueFlag:
                    // The status flag bits are packed into one integer mask and returned as a
                    // float.
                    return Convert.ToSingle(Model.Helper.Instance.GetBitMaskValue(StandardObject.StatusFlags));
                case IPMemoryElement.AnalogValueForceCov:
                    return Convert.ToSingle(ForceCov.Value);
                case IPMemoryElement.AnalogValuePriorityOverride:
                    return StandardObject.PriorityArray.GetEffectivePriority(BacnetPriority.HVAC_8);
                case IPMemoryElement.AnalogValueReliability:
                    return (int)StandardObject.Reliability;
                case IPMemoryElement.AnalogValueTriggerBroadcast:
                    return Convert.ToSingle(TriggerBroadcast.Value);
                case IPMemoryElement.AnalogValueUpdateReceived:
                    return GetUpdateReceived();
                default:
                    // NaN marks an element this resource does not read, including
                    // AnalogValueAlarmInhibit.
                    return Single.NaN;
            }
        }

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch ((IPMemoryElement)memoryElementType)
            {
                case IPMemoryElement.AnalogValue:
                    // Note that for NaN values we must write NULL, otherwise BACnet mandatory
                    // values checks will fail
                    WriteProperty(PropertyIdentifier.PresentValue, -1, BacnetPriority.GENERIC_NORMAL,
                        float.IsNaN(value) ? null : (object)value);
                    break;
                case IPMemoryElement.AnalogValueAlarmSetpoint:
                    AlarmSetpoint.Value = value;
                    break;
                case IPMemoryElement.AnalogValueEventstate:
                    // The float is truncated to an int before the enum cast, so 2.7 selects the
                    // same state as 2.
                    StandardObject.EventState = (EventState)(int)value;
                    break;
                case IPMemoryElement.AnalogValueFlag:
                    throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::AnalogValueFlag::the MemoryElement {memoryElementType} not supported.");
                case IPMemoryElement.AnalogValueForceCov:
                    // Convert.ToBoolean(float) is true for any non-zero value, NaN included, and
                    // false only for 0. The same rule applies to the other boolean writes below.
                    ForceCov.Value = Convert.ToBoolean(value);
                    break;
                case IPMemoryElement.AnalogValuePriorityOverride:
                    throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::AnalogValuePriorityOverride::the MemoryElement {memoryElementType} not supported.");
                case IPMemoryElement.AnalogValueReliability:
                    // Truncated like the event state, so a fractional value picks the lower enum
                    // member.
                    StandardObject.Reliability = (Reliability)(int)value;
                    break;
                case IPMemoryElement.AnalogValueTriggerBroadcast:
                    TriggerBroadcast.Value = Convert.ToBoolean(value);
                    break;
                case IPMemoryElement.AnalogValueUpdateReceived:
                    UpdateReceived.Value = Convert.ToBoolean(value);
                    break;
                case IPMemoryElement.AnalogValueAlarmInhibit:
                    this.SetAlarmInhibitInput(Convert.ToBoolean(value));
                    break;
                default:
                    throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::default::the MemoryElement {memoryElementType} not supported.");
            }
        }

        #endregion IMemoryElementResource

        #region base resource implementation

        protected override IAlarm CreateAlarmObject()
        {
            // High and low limit checks are each turned on only if the matching flag is present in
            // the LimitEnable bit string. The time delay is narrowed to int, and the time service
            // is passed in so the alarm can measure its delays.
            return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetAnalogAlarm(StandardObject.EventDetectionEnable,
                StandardObject.LimitEnable.Contains(LimitEnable.HighLimitEnable), StandardObject.HighLimit,
                StandardObject.LimitEnable.Contains(LimitEnable.LowLimitEnable), StandardObject.LowLimit,
                StandardObject.Deadband,
                (int)StandardObject.TimeDelay, TimeDelayNormal.Value, Manager.Emulator.GetService<TimeService>());
        }
        #endregion base resource implementation

        #region IResourceConfigureSecondChance
        public void ConfigureSecondChance()
        {
            // The alarm inhibit source is set up before the trend log is configured.
            this.SetupAlarmInhibitSource();
            this.ConfigureTrendLog();
        }
        #endregion IResourceConfigureSecondChance
    }
}
