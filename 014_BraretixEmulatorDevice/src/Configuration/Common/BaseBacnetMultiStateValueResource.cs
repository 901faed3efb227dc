/*
 * Backs a BACnet MultiStateValue object with state texts, relinquish default and event and alarm
 * settings loaded from the XML "Configuration" element. It builds a sixteen-slot priority array
 * and accepts state numbers of 1 or more into priority slots. Writes and relinquishes on
 * priorities 1 and 8, and on 16 when Persist16 is set, store a persistency record. OnAlarmSetup
 * hooks the alarm's fault changes to the Fault status flag, and CleanAlarm unhooks them before the
 * base cleanup.
 */
#region Using Directives

using Braretix.Emulator;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Emulator.Device.Configuration.Persistency;
using Braretix.Emulator.Device.Model;
using Braretix.Emulator.Device.Rest;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Collections;
using Braretix.Shared.Properties;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

#endregion

namespace Braretix.Emulator.Device.Configuration.Common
{
	public abstract class BaseBacnetMultiStateValueResource : BaseBacnetValueResource
	{
		public override Braretix.Network.Data.Bacnet.ObjectType ObjectType
		{
			get
			{
				return (Braretix.Network.Data.Bacnet.ObjectType.MultiStateValue);
			}
		}

		public Braretix.Network.Data.Bacnet.MultiStateValue StandardObject
		{
			get { return (Braretix.Network.Data.Bacnet.MultiStateValue)base.StandardObject; }
		}
	
		protected override TrendLogRecordType TrendLogRecordType => TrendLogRecordType.EnumValue;

		public BaseBacnetMultiStateValueResource(ResourceManager manager) : base(manager)
		{

		}

		protected override void UpdateConfiguration(XDocument document)
		{
			// load static values from the "Configuration" XML element (object instance data)
			base.UpdateConfiguration(document);

			XElement element = document.Root.Element("Configuration");

			if (element != null)
			{
				// Cleared on every reload, so a missing StateText element leaves an empty list and
				// NumberOfStates 0.
				StandardObject.StateText.Clear();
				if (element.Element("StateText") != null)
				{
					// The texts are ordered by their "item" attribute, so items 2 then 1 in the
					// file become item 1's text first. Each CharacterString element needs that
					// attribute for the int cast.
					StandardObject.StateText.AddRange(element
							.Element("StateText")
							.Elements("CharacterString")
							.Select(elt => new { Item = (int)elt.Attribute("item"), Value = elt.Value })
							.OrderBy(obj => obj.Item)
							.Select(obj => obj.Value)
							.ToList());
				}
				// The state count comes from the texts: three texts give 3.
				StandardObject.NumberOfStates = (uint)StandardObject.StateText.Count;
				// Unlike the other elements, RelinquishDefault has no null check, so the
				// Configuration element must contain it.
				StandardObject.RelinquishDefault = Convert.ToUInt32(element.Element("RelinquishDefault").Value);
				StandardObject.EventDetectionEnable = Convert.ToBoolean(element.Element("EventDetectionEnable")?.Value);
				StandardObject.TimeDelay = Convert.ToUInt32(element.Element("TimeDelay")?.Value);
				NotifyType parsedNotifyType;
				// NotifyType is parsed from its own NotifyType element and only set when the
				// text names a NotifyType member; otherwise the previous value stays.
				if (Enum.TryParse(element.Element("NotifyType")?.Value, out parsedNotifyType))
				{
					StandardObject.NotifyType = parsedNotifyType;
				}
				// The presence of AlarmValues triggers clearing both lists. FaultValues is then
				// read without a check, so it must exist as well. Each child element's content is
				// parsed as a uint.
				if (element.Element("AlarmValues") != null)
				{
					StandardObject.AlarmValues.Clear();
					StandardObject.FaultValues.Clear();
					StandardObject.AlarmValues.AddRange(element
						.Element("AlarmValues")
						.Elements()
						.Select(elt => (uint)elt)
						.ToList());
					StandardObject.FaultValues.AddRange(element
						.Element("FaultValues")
						.Elements()
						.Select(elt => (uint)elt)
						.ToList());

				}

				if (element.Element("EventEnable") != null)
				{
					StandardObject.EventEnable = new BitString<EventTransitionBits>(Model.Helper.Instance.ReadEnumValues<EventTransitionBits>(element.Element("EventEnable")));
				}
				
				
				// A missing element sets the class to 0.
				StandardObject.NotificationClass = Convert.ToUInt32(element.Element("NotificationClass")?.Value);

				
			}
		}

		protected override void SetupBacnetProperties()
		{
			base.SetupBacnetProperties();

			//hack to not have ObjectPropertyTable problem
			StandardObject.PriorityArray = new PriorityArray();
			for (int slot = 0; slot < 16; slot++) StandardObject.PriorityArray.Priorities.Add(new PriorityValue()); // the sixteen command priorities, all relinquished
			StandardObject.StatusFlags = new BitString<StatusFlags>();
		}

		protected override bool IsValueValidForWriting(int priority, object value)
		{
			if (value == null) return true;

			// Null relinquishes; otherwise any value of 1 or more passes, with no upper check
			// against NumberOfStates here.
			return Convert.ToInt32(value) >= 1;
		}

		protected override void SetValueOnPriority(PriorityArray priorityArrayProp, int priority, object value)
		{
			// Writes to the MinimumOnOff slot are refused, as in the binary resource.
			if (priority == Convert.ToInt32(CommandPriority.MinimumOnOff))
				throw new Exception(string.Format("The property access denied for this priority {0}.", priority));

			if (!Commandable.Value)
			{
				priority = 1;
			}

			// Values below 1 are dropped silently and nothing is persisted.
			if ((Convert.ToInt32(value) >= 1))
			{

				priorityArrayProp.Priorities[priority - 1].Unsigned = Convert.ToUInt32(value);
				switch (priority)
				{
					case 1:
						Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableMultistateObjectPersistencyRecord(this, Persist16.Value));
						break;
					case 8:
						Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableMultistateObjectPersistencyRecord(this, Persist16.Value));
						break;
					case 16:
						if (Persist16.Value)
						{
							Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableMultistateObjectPersistencyRecord(this, Persist16.Value));
						}
						break;
					default:
						break;
				}
			}
			
		}

		protected override void SetNullOnPriority(PriorityArray priorityArrayProp, int priority)
		{
			if (!this.Commandable.Value)
			{
				return;
			}
			// Nulling the Unsigned of slot priority-1 marks that priority as relinquished;
			// non-commandable objects return earlier.
			priorityArrayProp.Priorities[priority - 1].UnsignedProperty.IsNull = true;
			switch (priority)
			{
				case 1:
					Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableMultistateObjectPersistencyRecord(this, Persist16.Value));
					break;
				case 8:
					Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableMultistateObjectPersistencyRecord(this, Persist16.Value));
					break;
				case 16:
					if (Persist16.Value)
					{
						Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableMultistateObjectPersistencyRecord(this, Persist16.Value));
					}
					break;
				default:
					break;
			}
		}

		/// <summary>
		/// Assumes the alarm is a BacnetMultiStateAlarm; CleanAlarm removes this same handler.
		/// </summary>
		protected override void OnAlarmSetup()
		{
			(Alarm as Braretix.Emulator.Device.Bacnet.Alarm.BacnetMultiStateAlarm).FaultChangedEventHandler += Alarm_FaultChangedEventHandler;
		}

		void Alarm_FaultChangedEventHandler(object sender, EventhangedEventArgs args)
		{
			// Carries each fault change of the alarm into the object's Fault status flag.
			UpdateStatusFlag(args, Network.Data.Bacnet.StatusFlags.Fault);
		}

		protected override void CleanAlarm()
		{
			if (Alarm != null)
			{
				(Alarm as Braretix.Emulator.Device.Bacnet.Alarm.BacnetMultiStateAlarm).FaultChangedEventHandler -= Alarm_FaultChangedEventHandler;
			}
			// The handler is detached first, while Alarm still refers to the alarm it was attached
			// to.
			base.CleanAlarm();
		}		
	}
}
