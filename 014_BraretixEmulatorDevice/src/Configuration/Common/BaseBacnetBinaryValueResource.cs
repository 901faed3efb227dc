/*
 * Backs a BACnet BinaryValue object with settings loaded from the XML "Configuration" element. It
 * builds a sixteen-slot priority array and status flags, checks and stores commands in priority
 * slots, and enforces minimum on and off times. It does this by latching the MinimumOnOff slot and
 * releasing it later through a one-shot timer. Writes and relinquishes on priorities 1 and 8, and
 * on 16 when Persist16 is set, store a persistency record. SetupBacnetProperties must run before
 * any command, because the write paths index the array it creates.
 */
#region Using Directives

using Braretix.Emulator;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Emulator.Device.Configuration.Persistency;
using Braretix.Emulator.Device.Model;
using Braretix.Emulator.Device.Rest;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared;
using Braretix.Shared.Collections;
using Braretix.Shared.Properties;

using NLog;

using System;
using System.Linq;
using System.Xml.Linq;

using System.Timers;

#endregion

namespace Braretix.Emulator.Device.Configuration.Common
{
	public abstract class BaseBacnetBinaryValueResource : BaseBacnetValueResource
	{

		/// <summary>
		/// Created lazily on first use. Its Enabled flag also marks a running minimum on or off
		/// period, which SetValueOnPriority checks before starting a new one.
		/// </summary>
		Timer m_MinimumOnOffTimer;
		private Timer MinimumOnOffTimer
		{
			get
			{
				if (m_MinimumOnOffTimer == null)
				{
					// Create a timer with a one second interval.
					m_MinimumOnOffTimer = new Timer(1000);

					// Hook up the Elapsed event for the timer. 
					m_MinimumOnOffTimer.Elapsed += OnTimedEvent;
					// With AutoReset false, each arming fires OnTimedEvent only once, so the
					// latched slot is released once.
					m_MinimumOnOffTimer.AutoReset = false;
					m_MinimumOnOffTimer.Enabled = false;
				}
				return m_MinimumOnOffTimer;
			}
		}

		public override Braretix.Network.Data.Bacnet.ObjectType ObjectType
		{
			get
			{
				return (Braretix.Network.Data.Bacnet.ObjectType.BinaryValue);
			}
		}

		public BinaryValue StandardObject
		{
			get { return (BinaryValue)base.StandardObject; }
		}

		protected override TrendLogRecordType TrendLogRecordType => TrendLogRecordType.EnumValue;

		public GenericProperty<bool> PersistBinaryStats { get; private set; }

		public BaseBacnetBinaryValueResource(ResourceManager manager) : base(manager)
		{
		}

		protected override void InitializeProperties()
		{
			base.InitializeProperties();

			// The value is passed into every persistency record this class creates.
			AddProperty(PersistBinaryStats = new GenericProperty<bool>(this, "PersistBinaryStats"));
		}

		protected override void UpdateConfiguration(XDocument document)
		{
			// load static values from the "Configuration" XML element (object instance data)
			base.UpdateConfiguration(document);

			XElement element = document.Root.Element("Configuration");

			if (element != null)
			{
				BinaryPV parsedBinaryPV;

				// In Bacnet there is no Active/Inactive but only 0/1 in binary object
				Tuple<String, String> actionText = GetInactiveActionText(element);
				// Item1 holds the inactive text and Item2 the active text; each falls back to
				// "Inactive" or "Active" when its element is absent.
				StandardObject.InactiveText = actionText.Item1;
				StandardObject.ActiveText = actionText.Item2;

				string relinquish = String.Empty;
				relinquish = element.Element("RelinquishDefault")?.Value;
				// Accepts a BinaryPV member name or number first, then either configured text
				// ignoring case. For example, with ActiveText "On", the value "on" does not parse
				// as an enum, matches Item2 and gives Active. If nothing matches, the previous
				// RelinquishDefault stays.
				if (Enum.TryParse(relinquish, out parsedBinaryPV))
				{
					StandardObject.RelinquishDefault = parsedBinaryPV;
				}
				else if (String.Equals(actionText.Item1, relinquish, StringComparison.InvariantCultureIgnoreCase)
					|| String.Equals(actionText.Item2, relinquish, StringComparison.InvariantCultureIgnoreCase))
				{
					StandardObject.RelinquishDefault = (String.Equals(actionText.Item1, relinquish, StringComparison.InvariantCultureIgnoreCase) ? BinaryPV.Inactive : BinaryPV.Active);
				}
				// Convert on a null string gives false or 0, so a missing element resets the value
				// instead of keeping the old one.
				StandardObject.EventDetectionEnable = Convert.ToBoolean(element.Element("EventDetectionEnable")?.Value);
				StandardObject.TimeDelay = Convert.ToUInt32(element.Element("TimeDelay")?.Value);
				NotifyType parsedNotifyType;
				if (Enum.TryParse(element.Element("NotifyType")?.Value, out parsedNotifyType))
				{
					StandardObject.NotifyType = parsedNotifyType;
				}

				string alarmValue = String.Empty;
				alarmValue = element.Element("AlarmValue")?.Value;
				// Better to have "Active"/"Inactive" in config than "0"/"1" like in Bacnet standard
				if (Enum.TryParse(alarmValue, out parsedBinaryPV))
				{
					StandardObject.AlarmValue = parsedBinaryPV;
				}
				else
				{
					// Unlike RelinquishDefault, anything that is not the inactive text becomes
					// Active, including a missing AlarmValue element.
					StandardObject.AlarmValue = (String.Equals(actionText.Item1, alarmValue, StringComparison.InvariantCultureIgnoreCase) ? BinaryPV.Inactive : BinaryPV.Active);
				}

				if (element.Element("EventEnable") != null)
				{
					StandardObject.EventEnable = new BitString<EventTransitionBits>(Model.Helper.Instance.ReadEnumValues<EventTransitionBits>(element.Element("EventEnable")));
				}
				// The minimum times are only overwritten when their elements are present;
				// otherwise earlier values remain.
				if (element.Element("MinimumOffTime") != null)
				{
					StandardObject.MinimumOffTime = Convert.ToUInt32(element.Element("MinimumOffTime")?.Value);
				}
				if (element.Element("MinimumOnTime") != null)
				{
					StandardObject.MinimumOnTime = Convert.ToUInt32(element.Element("MinimumOnTime")?.Value);
				}

				// A missing element sets the class to 0.
				StandardObject.NotificationClass = Convert.ToUInt32(element.Element("NotificationClass")?.Value);

			}
		}

		public static Tuple<string, string> GetInactiveActionText(XElement configuration)
		{
			string inactiveText = configuration.Element("InactiveText")?.Value ?? "Inactive";
			string activeText = configuration.Element("ActiveText")?.Value ?? "Active";

			return Tuple.Create(inactiveText, activeText);
		}

		protected override void SetupBacnetProperties()
		{
			base.SetupBacnetProperties();

			//hack to not have ObjectPropertyTable problem
			StandardObject.PriorityArray = new PriorityArray();
			for (int slot = 0; slot < 16; slot++) StandardObject.PriorityArray.Priorities.Add(new PriorityValue()); // the sixteen command priorities, all relinquished
			StandardObject.StatusFlags = new BitString<StatusFlags>();

			// Keeps the alarm's AlarmValue in step with later changes to the object's property,
			// but only when an alarm exists at that moment.
			StandardObject.AlarmValueProperty.ValueChanged += (object sender, PropertyValueChangedEventArgs args) =>
			{
				if (Alarm != null)
				{
					(Alarm as Braretix.Emulator.Device.Bacnet.Alarm.BacnetBinaryAlarm).AlarmValue = StandardObject.AlarmValue;
				}
			};
		}

		protected override bool IsValueValidForWriting(int priority, object value)
		{
			// Null means relinquish and is always allowed. Any other value must convert to exactly
			// 0 or 1, so "1" passes and 2 fails.
			if (value == null) return true;

			float parsedValue = Convert.ToSingle(value);

			return ((parsedValue == 0.0) || (parsedValue == 1.0));
		}

		/// <exception cref="Exception"></exception>
		protected override void SetValueOnPriority(PriorityArray priorityArrayProp, int priority, object value)
		{
			// The MinimumOnOff slot is reserved for the minimum-time latch, so outside writes to
			// it throw.
			if (priority == Convert.ToInt32(CommandPriority.MinimumOnOff))
				throw new Exception(string.Format("The property access denied for this priority {0}.", priority));

			if (!Commandable.Value)
			{
				// A non-commandable object takes every write into slot 1.
				priority = 1;
			}

			float parsedValue = Convert.ToSingle(value);

			if ((parsedValue == 0.0) || (parsedValue == 1.0))
			{
				// The change is measured before the assignment, so only a real transition can
				// start a minimum period.
				bool changed = priorityArrayProp.Priorities[priority - 1].Boolean != Convert.ToBoolean(value);
				priorityArrayProp.Priorities[priority - 1].Boolean = Convert.ToBoolean(value);
				if (changed)
				{
					if (Convert.ToBoolean(value))
					{
						// For example, with MinimumOnTime 30, switching to true latches true in
						// the MinimumOnOff slot and arms the timer for 30000 ms. Transitions
						// during that period do not rearm it.
						if (StandardObject.MinimumOnTime > 0 && !MinimumOnOffTimer.Enabled)
						{
							priorityArrayProp.Priorities[Convert.ToInt32(CommandPriority.MinimumOnOff) - 1].Boolean = true;
							MinimumOnOffTimer.Interval = StandardObject.MinimumOnTime * 1000;
							MinimumOnOffTimer.Enabled = true;
						}
					}
					else if (!Convert.ToBoolean(value))
					{
						if (StandardObject.MinimumOffTime > 0 && !MinimumOnOffTimer.Enabled)
						{
							priorityArrayProp.Priorities[Convert.ToInt32(CommandPriority.MinimumOnOff) - 1].Boolean = false;
							MinimumOnOffTimer.Interval = StandardObject.MinimumOffTime * 1000;
							MinimumOnOffTimer.Enabled = true;
						}
					}

				}
			}
			// The persistence step runs after every accepted call, even when the slot value did
			// not change.
			switch (priority)
			{
				case 1:
					Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableBinaryObjectPersistencyRecord(this, Persist16.Value, PersistBinaryStats.Value));
					break;
				case 8:
					Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableBinaryObjectPersistencyRecord(this, Persist16.Value, PersistBinaryStats.Value));
					break;
				case 16:
					if (Persist16.Value)
					{
						Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableBinaryObjectPersistencyRecord(this, Persist16.Value, PersistBinaryStats.Value));
					}
					break;
				default:
					break;
			}
		}

		private void OnTimedEvent(Object source, ElapsedEventArgs e)
		{
			// Reads the priority array through the object's property table; if it is not found,
			// the latch is left as is.
			PriorityArray priorityArrayProp = (PriorityArray)(StandardObject as StandardBacnetObject)?.Properties.GetPropertyFromIdentifier(PropertyIdentifier.PriorityArray)?.Value;
			if (priorityArrayProp != null)
				this.SetNullOnPriority(priorityArrayProp, Convert.ToInt32(CommandPriority.MinimumOnOff));
		}

		/// <summary>
		/// Non-commandable objects ignore relinquish requests entirely.
		/// </summary>
		protected override void SetNullOnPriority(PriorityArray priorityArrayProp, int priority)
		{
			if (!this.Commandable.Value)
			{
				return;
			}
			// Nulling the Boolean of slot priority-1 marks that priority as relinquished.
			priorityArrayProp.Priorities[priority - 1].BooleanProperty.IsNull = true;
			switch (priority)
			{
				case 1:
					Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableBinaryObjectPersistencyRecord(this, Persist16.Value, PersistBinaryStats.Value));
					break;
				case 8:
					Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableBinaryObjectPersistencyRecord(this, Persist16.Value, PersistBinaryStats.Value));
					break;
				case 16:
					if (Persist16.Value)
					{
						Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableBinaryObjectPersistencyRecord(this, Persist16.Value, PersistBinaryStats.Value));
					}
					break;
				default:
					break;
			}
		}
		
	}
}
