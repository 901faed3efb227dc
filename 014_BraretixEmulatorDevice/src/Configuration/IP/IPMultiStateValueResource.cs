/*
 * Maps an emulated BACnet multi-state value object onto IP memory elements for its value, event
 * state, status flags, reliability, broadcast and COV triggers, and alarm inhibit. Settings are
 * read from the XML Configuration element after the base class has parsed the document.
 * ConfigureSecondChance sets up the alarm-inhibit source and then the trend log. Unlike the binary
 * value, this resource has no state-change or active-time statistics, and any numeric write to the
 * main value reaches the priority array.
 */
namespace Braretix.Emulator.Device.Configuration.IP
{
	using System;
	using System.ComponentModel;
	using System.Linq;
	using System.Xml.Linq;

	using Bacnet;
	using Bacnet.Alarm;
	using Configuration.Common;
	using Configuration.IP.Extensions;
	using ControlEngine.IP;
	using ControlEngine.StackBased;
	using DeviceEmulators;
	using DeviceEmulators.IP;
	using Network.Data.Bacnet;

	/// <summary>
	/// Flag and PriorityOverride can only be read, because writing them throws. AlarmInhibit can
	/// only be written, because reading it returns NaN.
	/// </summary>
	[MemoryElementSupport(IPMemoryElement.MultiStateValue, IPMemoryElement.MultiStateValueEventState, IPMemoryElement.MultiStateValueFlag,
		IPMemoryElement.MultistateValueForceCov, IPMemoryElement.MultiStateValuePriorityOverride, IPMemoryElement.MultiStateValueReliability,
		IPMemoryElement.MultiStateValueTriggerBroadcast, IPMemoryElement.MultistateUpdateReceived, IPMemoryElement.MultiStateValueAlarmInhibit)]
	[IPResourceCharacteristics("MultiStateValue")]
	[SupportedEmulator(typeof(IPDeviceEmulator))]
	public class IPMultiStateValueResource
		: BaseBacnetMultiStateValueResource, ISupportAlarmInhibit, IResourceConfigureSecondChance, ITrendable
	{
		#region Constructors

		public IPMultiStateValueResource(ResourceManager manager) : base(manager) { }

		#endregion



		#region Methods

		/// <summary>
		/// A missing Configuration element leaves everything unchanged. Missing children become 0,
		/// false or null depending on the field, and Description is read here as well.
		/// </summary>
		protected override void UpdateConfiguration(XDocument document)
		{
			base.UpdateConfiguration(document);

			var configNode = document.Root.Element("Configuration");

			if (configNode != null)
			{
				TimeDelayNormal.Value = Convert.ToInt32(configNode.Element("TimeDelayNormal")?.Value);
				AlarmInhibitSourceObjectIdentifier = this.ExtractNewAlarmInhibitSourceIdentifier(configNode);
				Description.Value = configNode.Element("Description")?.Value;
				BroadcastMode.Value = configNode.Element("BroadcastMode")?.Value;
				Persist16.Value = Convert.ToBoolean(configNode.Element("Persist16")?.Value);
				OffNormalText.Value = configNode.Element("EventMessageTextsConfig")?.Element("OffNormal")?.Value;
				FaultText.Value = configNode.Element("EventMessageTextsConfig")?.Element("Fault")?.Value;
				NormalText.Value = configNode.Element("EventMessageTextsConfig")?.Element("Normal")?.Value;
			}
		}

		public override float ReadMemoryElementValue(int memoryElementType)
		{
			switch ((IPMemoryElement)memoryElementType)
			{
				case IPMemoryElement.MultiStateValue:
					// When no priority slot holds a value, the relinquish default is reported.
					return Convert.ToSingle(StandardObject.PriorityArray.GetEffectiveValue() ?? StandardObject.RelinquishDefault);

				case IPMemoryElement.MultiStateValueEventState:
					return (int)StandardObject.EventState;

				case IPMemoryElement.MultiStateValueFlag:
					return Convert.ToSingle(Model.Helper.Instance.GetBitMaskValue(StandardObject.StatusFlags));

				case IPMemoryElement.MultistateValueForceCov:
					return Convert.ToSingle(ForceCov.Value);

				case IPMemoryElement.MultiStateValuePriorityOverride:
					return StandardObject.PriorityArray.GetEffectivePriority(0);

				case IPMemoryElement.MultiStateValueReliability:
					return (int)StandardObject.Reliability;

				case IPMemoryElement.MultiStateValueTriggerBroadcast:
					return Convert.ToSingle(TriggerBroadcast.Value);

				case IPMemoryElement.MultistateUpdateReceived:
					return GetUpdateReceived();

				default:
					// An unhandled type returns NaN, whereas an unhandled write throws.
					return float.NaN;
			}
		}

		public override void WriteMemoryElementValue(int memoryElementType, float value)
		{
			switch ((IPMemoryElement)memoryElementType)
			{
				case IPMemoryElement.MultiStateValue:
					// No range check is applied. Any number is truncated to uint at priority 16,
					// so 2.9 is written as 2. NaN writes null to priority 16, clearing it.
					WriteProperty(PropertyIdentifier.PriorityArray, -1, 16, float.IsNaN(value) ? null : (object)(uint)value);
					break;
				case IPMemoryElement.MultiStateValueEventState:
					// The float is truncated to int before the enum cast.
					StandardObject.EventState = (EventState)((int)value);
					break;
				case IPMemoryElement.MultiStateValueFlag:
					// Status flags are read-only through memory elements.
					throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::MultiStateValueFlag::the MemoryElement {memoryElementType} not supported.");
				case IPMemoryElement.MultistateValueForceCov:
					ForceCov.Value = Convert.ToBoolean(value);
					break;
				case IPMemoryElement.MultiStateValuePriorityOverride:
					throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::MultiStateValuePriorityOverride::the MemoryElement {memoryElementType} not supported.");
				case IPMemoryElement.MultiStateValueReliability:
					StandardObject.Reliability = (Reliability)((int)value);
					break;
				case IPMemoryElement.MultiStateValueTriggerBroadcast:
					TriggerBroadcast.Value = Convert.ToBoolean(value);
					break;
				case IPMemoryElement.MultistateUpdateReceived:
					UpdateReceived.Value = Convert.ToBoolean(value);
					break;
				case IPMemoryElement.MultiStateValueAlarmInhibit:
					// Any nonzero float, NaN included, turns the inhibit input on.
					this.SetAlarmInhibitInput(Convert.ToBoolean(value));
					break;
				default:
					throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::default::the MemoryElement {memoryElementType} not supported.");
			}
		}

		protected override IAlarm CreateAlarmObject()
		{
			// ToList passes the alarm with its own copy of the alarm-value sequence. The fault
			// values, time delay (cast to int), normal time delay and TimeService are passed as
			// they are.
			return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetMultiStateAlarm(StandardObject.EventDetectionEnable, StandardObject.AlarmValues.ToList(), StandardObject.FaultValues, (int)StandardObject.TimeDelay, TimeDelayNormal.Value, Manager.Emulator.GetService<TimeService>());
		}

		#endregion



		#region ISupportAlarmInhibit
		/// <summary>
		/// The private setter means only UpdateConfiguration in this class assigns it.
		/// </summary>
		public ObjectIdentifier AlarmInhibitSourceObjectIdentifier { get; private set; }
		#endregion



		#region IResourceConfigureSecondChance implementation

		public void ConfigureSecondChance()
		{
			// The alarm-inhibit source is set up first, then the trend log.
			this.SetupAlarmInhibitSource();
			this.ConfigureTrendLog();
		}

		#endregion

		#region ITrendable

		protected override bool IsCOVEnabled => true;

		#endregion

		public BacnetObjectResource AsBacnetResource => this;

		protected override int MemoryElementResourceValue => 8;

		protected override BitString<StatusFlags> StatusFlags => StandardObject.StatusFlags;
	}

}
