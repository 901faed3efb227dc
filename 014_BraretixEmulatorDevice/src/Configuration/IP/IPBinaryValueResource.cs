/*
 * Exposes an emulated BACnet binary value object to the IP control engine through numbered memory
 * elements that read or write its priority array, alarm fields, status flags and runtime
 * statistics. UpdateConfiguration lets the base class parse the document first and then fills in
 * alarm, broadcast and event-text settings. ConfigureSecondChance then links the alarm-inhibit
 * source and the trend log. Each output evaluation updates the change-of-state count and the
 * elapsed active time. On deletion, the elapsed-time token source is released before base cleanup.
 */
namespace Braretix.Emulator.Device.Configuration.IP
{
	using System;
	using System.Threading;
	using System.Xml.Linq;

	using Bacnet;
	using Bacnet.Alarm;
	using Configuration.Common;
	using Configuration.Common.Extensions;
	using Configuration.IP.Extensions;
	using ControlEngine.IP;
	using ControlEngine.StackBased;
	using DeviceEmulators;
	using DeviceEmulators.IP;
	using Network.Data.Bacnet;

	/// <summary>
	/// Reading and writing cover different parts of this list. Flag and PriorityOverride can only
	/// be read, because writing them throws. The two reset elements and AlarmInhibit can only be
	/// written, because reading them returns NaN.
	/// </summary>
	[MemoryElementSupport(IPMemoryElement.BinaryValue, IPMemoryElement.BinaryValueAlarmValue, IPMemoryElement.BinaryValueEventState,
		IPMemoryElement.BinaryValueFlag, IPMemoryElement.BinaryValueForceCov, IPMemoryElement.BinaryValuePriorityOverride,
		IPMemoryElement.BinaryValueReliability, IPMemoryElement.BinaryValueTriggerBroadcast, IPMemoryElement.BinaryUpdateReceived,
		IPMemoryElement.BinaryValueChangeOfStateCount, IPMemoryElement.BinaryValueElapsedActiveTime, IPMemoryElement.BinaryValueResetChangeOfStateCount,
		IPMemoryElement.BinaryValueResetElapsedActiveTime, IPMemoryElement.BinaryValueAlarmInhibit)]
	[IPResourceCharacteristics("BinaryValue")]
	[SupportedEmulator(typeof(IPDeviceEmulator))]
	public class IPBinaryValueResource
		: BaseBacnetBinaryValueResource, IBinaryBacnetStandardResource, ISupportAlarmInhibit, IResourceConfigureSecondChance, ITrendable
	{
		#region BACnet Standard Extended Properties
		
		public ObjectIdentifier AlarmInhibitSourceObjectIdentifier { get; private set; }



		/// <summary>
		/// One lock object is created per resource, and this get-only property never replaces it.
		/// </summary>
		public object ElapsedActiveTimeLock { get; } = new object();

		public bool ChangeOfStateCountResetPulsed { get; set; }

		public bool ElapsedActiveTimeResetPulsed { get; set; }

		/// <summary>
		/// Both accessors forward to StandardObject, so this property and the
		/// BinaryValueChangeOfStateCount memory element always see the same number.
		/// </summary>
		public uint ChangeOfStateCount
		{
			get => this.StandardObject.ChangeOfStateCount;
			set => this.StandardObject.ChangeOfStateCount = value;
		}

		public uint ElapsedActiveTime
		{
			get => this.StandardObject.ElapsedActiveTime;
			set => this.StandardObject.ElapsedActiveTime = value;
		}

		/// <summary>
		/// OnDeleted passes this through ReleaseTokenSource before the base deletion runs.
		/// </summary>
		public CancellationTokenSource ElapsedActiveTimeTokenSource { get; set; }

		protected override bool IsCOVEnabled => true;

		#endregion

		#region Constructors

		public IPBinaryValueResource(ResourceManager manager) : base(manager) { }

		#endregion

		#region Methods

		/// <summary>
		/// Nothing here changes if the Configuration element is missing. A missing child element
		/// gives 0 for TimeDelayNormal, false for the boolean settings and null for the texts and
		/// BroadcastMode. Text that cannot be parsed makes Convert throw.
		/// </summary>
		protected override void UpdateConfiguration(XDocument document)
		{
			base.UpdateConfiguration(document);

			var configNode = document.Root.Element("Configuration");

			if (configNode != null)
			{
				TimeDelayNormal.Value = Convert.ToInt32(configNode.Element("TimeDelayNormal")?.Value);
				AlarmInhibitSourceObjectIdentifier = this.ExtractNewAlarmInhibitSourceIdentifier(configNode);
				PersistBinaryStats.Value = Convert.ToBoolean(configNode.Element("PersistBinaryStats")?.Value);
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
				case IPMemoryElement.BinaryValue:
					// If every priority slot is empty, the relinquish default is reported instead.
					return Convert.ToSingle(StandardObject.PriorityArray.GetEffectiveValue() ?? StandardObject.RelinquishDefault);
				case IPMemoryElement.BinaryValueAlarmValue:
					return Convert.ToSingle(StandardObject.AlarmValue);
				case IPMemoryElement.BinaryValueEventState:
					return (int)StandardObject.EventState;
				case IPMemoryElement.BinaryValueFlag:
					// The status flags are packed into a single bit-mask number so they fit the
					// float return type.
					return Convert.ToSingle(Model.Helper.Instance.GetBitMaskValue(StandardObject.StatusFlags));
				case IPMemoryElement.BinaryValueForceCov:
					return Convert.ToSingle(ForceCov.Value);
				case IPMemoryElement.BinaryValuePriorityOverride:
					return StandardObject.PriorityArray.GetEffectivePriority(0);
				case IPMemoryElement.BinaryValueReliability:
					return (int)StandardObject.Reliability;
				case IPMemoryElement.BinaryValueTriggerBroadcast:
					return Convert.ToSingle(TriggerBroadcast.Value);
				case IPMemoryElement.BinaryUpdateReceived:
					return GetUpdateReceived();
				case IPMemoryElement.BinaryValueChangeOfStateCount:
					return StandardObject.ChangeOfStateCount;
				case IPMemoryElement.BinaryValueElapsedActiveTime:
					return StandardObject.ElapsedActiveTime;
				default:
					// A type this switch does not handle returns NaN rather than throwing, unlike
					// WriteMemoryElementValue.
					return float.NaN;
			}
		}

		public override void WriteMemoryElementValue(int memoryElementType, float value)
		{
			switch ((IPMemoryElement)memoryElementType)
			{
				case IPMemoryElement.BinaryValue:
					// Only exactly 0, 1 or NaN is written; NaN clears priority 16, and any other
					// value is ignored without error.
					if (value == 0 || value == 1 || float.IsNaN(value))
						WriteProperty(PropertyIdentifier.PriorityArray, -1, 16, float.IsNaN(value) ? null : (object)(BinaryPV)value);

					break;
				case IPMemoryElement.BinaryValueAlarmValue:
					// The float is truncated to int before the enum cast, so 0.7 is stored as 0.
					StandardObject.AlarmValue = (BinaryPV)((int)value);
					break;
				case IPMemoryElement.BinaryValueEventState:
					StandardObject.EventState = (EventState)((int)value);
					break;
				case IPMemoryElement.BinaryValueFlag:
					// Flags are derived from object state, so a write attempt throws instead of
					// being ignored.
					throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::BinaryValueFlag::the MemoryElement {memoryElementType} not supported.");
				case IPMemoryElement.BinaryValueForceCov:
					ForceCov.Value = Convert.ToBoolean(value);
					break;
				case IPMemoryElement.BinaryValuePriorityOverride:
					throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::BinaryValuePriorityOverride::the MemoryElement {memoryElementType} not supported.");
				case IPMemoryElement.BinaryValueReliability:
					StandardObject.Reliability = (Reliability)((int)value);
					break;
				case IPMemoryElement.BinaryValueTriggerBroadcast:
					TriggerBroadcast.Value = Convert.ToBoolean(value);
					break;
				case IPMemoryElement.BinaryUpdateReceived:
					UpdateReceived.Value = Convert.ToBoolean(value);
					break;
				case IPMemoryElement.BinaryValueResetChangeOfStateCount:
					// Convert.ToBoolean gives true for any nonzero float, NaN included, and false
					// only for 0.
					this.ResetChangeOfStateCount(Convert.ToBoolean(value));
					break;
				case IPMemoryElement.BinaryValueResetElapsedActiveTime:
					this.ResetElapsedActiveTime(Convert.ToBoolean(value));
					break;
				case IPMemoryElement.BinaryValueAlarmInhibit:
					this.SetAlarmInhibitInput(Convert.ToBoolean(value));
					break;
				default:
					// Readable-only elements also land here: writing BinaryValueChangeOfStateCount
					// or BinaryValueElapsedActiveTime throws.
					throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::default::the MemoryElement {memoryElementType} not supported.");
			}
		}

		protected override IAlarm CreateAlarmObject()
		{
			// The alarm receives the current event-detection flag, alarm value, time delay (cast
			// to int) and normal time delay, plus the emulator's TimeService.
			return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetBinaryAlarm(StandardObject.EventDetectionEnable, StandardObject.AlarmValue, (int)StandardObject.TimeDelay, TimeDelayNormal.Value, Manager.Emulator.GetService<TimeService>());
		}

		#endregion

		#region IResourceConfigureSecondChance implementation

		public void ConfigureSecondChance()
		{
			// The alarm-inhibit source is set up before the trend log is configured.
			this.SetupAlarmInhibitSource();
			this.ConfigureTrendLog();
		}

		#endregion

		protected override void EvaluateOutputs()
		{
			// The base evaluation runs before the statistics are updated.
			base.EvaluateOutputs();

			// The effective value is converted to int and then to BinaryPV. Only the
			// elapsed-active-time step receives it; the change-of-state step takes no argument.
			var bacnetValue = (BinaryPV)Convert.ToInt32(this.ActualEffectiveValue);

			this.EvaluateChangeOfStateCount();
			this.EvaluateElapsedActiveTime(bacnetValue);
		}

		protected override void OnDeleted()
		{
			// The token source is released before the base class handles the rest of deletion.
			this.ReleaseTokenSource();

			base.OnDeleted();
		}

		public BacnetObjectResource AsBacnetResource => this;

		protected override int MemoryElementResourceValue => 4;

		protected override BitString<StatusFlags> StatusFlags => StandardObject.StatusFlags;
	}

}
