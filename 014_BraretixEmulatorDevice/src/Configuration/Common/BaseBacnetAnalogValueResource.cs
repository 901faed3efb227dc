/*
 * Provides the shared behaviour of configurable BACnet analog value resources: loading
 * configuration, the commandable priority array, saving selected priorities, and filtering COV.
 * UpdateConfiguration copies values from the document's Configuration element onto the AnalogValue
 * standard object. Writes and relinquishes go through SetValueOnPriority and SetNullOnPriority.
 * Each of these changes one priority slot, then stores a
 * BacnetCommandableAnalogObjectPersistencyRecord when it touches priority 1, priority 8, or
 * priority 16 with Persist16 set. OnCOVTriggering adds a CovIncrement threshold on top of the base
 * decision.
 */
using System;

using Braretix.Shared.Properties;

using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Units;

using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.Model;

namespace Braretix.Emulator.Device.Configuration.Common
{
    public abstract class BaseBacnetAnalogValueResource : BaseBacnetValueResource, IAnalogBacnetStandardResource
    {
        /// <summary>
        /// The smallest change in the effective value that lets OnCOVTriggering report a COV.
        /// </summary>
        public GenericProperty<float> CovIncrement { get; private set; }

        public override ObjectType ObjectType
        {
            get { return ObjectType.AnalogValue; }
        }

        public AnalogValue StandardObject
        {
            get { return (AnalogValue)base.StandardObject; }
        }

        public GenericProperty<float> AlarmSetpoint { get; private set; }

        protected override TrendLogRecordType TrendLogRecordType
        {
            get { return TrendLogRecordType.RealValue; }
        }

        public BaseBacnetAnalogValueResource(ResourceManager manager)
            : base(manager)
        {
        }

        protected override void UpdateConfiguration(System.Xml.Linq.XDocument document)
        {
            base.UpdateConfiguration(document);

            System.Xml.Linq.XElement config = document.Root.Element("Configuration");
            if (config != null)
            {
                // A missing element yields null text. Convert.ToSingle and Convert.ToUInt32 turn
                // null into 0 and Convert.ToBoolean turns it into false, so absent settings are
                // reset to those values instead of keeping their old ones.
                CovIncrement.Value = Convert.ToSingle(config.Element("CovIncrement")?.Value);
                // A missing or unknown unit name falls back to NoUnits.
                StandardObject.Units = UnitsManager.GetUnit(config.Element("Units")?.Value) ?? UnitsManager.GetUnit(EngineeringUnits.NoUnits);
                StandardObject.RelinquishDefault = Convert.ToSingle(config.Element("RelinquishDefault")?.Value);
                StandardObject.EventDetectionEnable = Convert.ToBoolean(config.Element("EventDetectionEnable")?.Value);
                StandardObject.LimitEnable = new BitString<LimitEnable>(Helper.Instance.ReadEnumValues<LimitEnable>(config.Element("LimitEnable")));
                StandardObject.HighLimit = Convert.ToSingle(config.Element("HighLimit")?.Value);
                StandardObject.LowLimit = Convert.ToSingle(config.Element("LowLimit")?.Value);
                StandardObject.Deadband = Convert.ToSingle(config.Element("DeadBand")?.Value);
                StandardObject.TimeDelay = Convert.ToUInt32(config.Element("TimeDelay")?.Value);

                // If parsing fails, the previous NotifyType stays in place.
                NotifyType notifyType;
                // This parses the NotifyType text as a NotifyType. Numeric text is also
                // accepted by Enum.TryParse.
                if (Enum.TryParse(config.Element("NotifyType")?.Value, out notifyType))
                {
                    StandardObject.NotifyType = notifyType;
                }

                // Unlike LimitEnable, EventEnable keeps its previous value when its element is
                // absent.
                if (config.Element("EventEnable") != null)
                {
                    StandardObject.EventEnable = new BitString<EventTransitionBits>(Helper.Instance.ReadEnumValues<EventTransitionBits>(config.Element("EventEnable")));
                }

                StandardObject.NotificationClass = Convert.ToUInt32(config.Element("NotificationClass")?.Value);
            }
        }

        protected override void InitializeProperties()
        {
            base.InitializeProperties();
            AddProperty(CovIncrement = new GenericProperty<float>(this, "CovIncrement"));
            AddProperty(AlarmSetpoint = this.InitializeAlarmSetpointProperty());
        }

        protected override void SetupBacnetProperties()
        {
            base.SetupBacnetProperties();
            StandardObject.PriorityArray = new PriorityArray();
            for (int slot = 0; slot < 16; slot++) StandardObject.PriorityArray.Priorities.Add(new PriorityValue()); // the sixteen command priorities, all relinquished
            StandardObject.StatusFlags = new BitString<StatusFlags>();
        }

        protected override void SetValueOnPriority(PriorityArray priorityArrayProp, int priority, object value)
        {
            // A write at the MinimumOnOff priority is refused with an exception before any slot
            // changes.
            if (priority == Convert.ToInt32(CommandPriority.MinimumOnOff))
            {
                throw new Exception(string.Format("The property access denied for this priority {0}.", priority));
            }
            else
            {
                if (Commandable.Value == false)
                {
                    // A non-commandable object keeps everything in slot 1. For example, a write at
                    // priority 5 lands in Priorities[0] and is persisted as priority 1.
                    priority = 1;
                }
                // value must be a boxed float, because the unboxing cast throws
                // InvalidCastException for a boxed double or int. A write at priority 8 goes to
                // Priorities[7].
                priorityArrayProp.Priorities[priority - 1].Real = (float)value;

                // Only priorities 1 and 8, and 16 when Persist16 is set, are persisted, which
                // matches the slots the record writes. For example, priority 5 on a commandable
                // object changes Priorities[4] but saves nothing.
                switch (priority)
                {
                    case 1:
                    case 8:
                        Manager.Emulator.GetService<Configuration.Persistency.PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableAnalogObjectPersistencyRecord(this, Persist16.Value));
                        break;
                    case 16:
                        if (Persist16.Value == true)
                        {
                            Manager.Emulator.GetService<Configuration.Persistency.PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableAnalogObjectPersistencyRecord(this, Persist16.Value));
                        }
                        break;
                }
            }
        }

        protected override void SetNullOnPriority(PriorityArray priorityArrayProp, int priority)
        {
            // A non-commandable object stores NaN in slot 1, whereas the commandable branch marks
            // the slot as null.
            if (Commandable.Value == false)
            {
                priority = 1;
                priorityArrayProp.Priorities[priority - 1].Real = float.NaN;
            }
            else
            {
                priorityArrayProp.Priorities[priority - 1].RealProperty.IsNull = true;
            }

            // The persistence rule is the same as in SetValueOnPriority, so relinquishing priority
            // 1 or 8 also rewrites the record.
            switch (priority)
            {
                case 1:
                case 8:
                    Manager.Emulator.GetService<Configuration.Persistency.PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableAnalogObjectPersistencyRecord(this, Persist16.Value));
                    break;
                case 16:
                    if (Persist16.Value == true)
                    {
                        Manager.Emulator.GetService<Configuration.Persistency.PersistencyManagementService>().AddOrUpdateRecord(new BacnetCommandableAnalogObjectPersistencyRecord(this, Persist16.Value));
                    }
                    break;
            }
        }

        protected override bool OnCOVTriggering(float? oldEffectiveValue)
        {
            if (base.OnCOVTriggering(oldEffectiveValue))
            {
                // Example with CovIncrement 0.5 and an old value of 20.0: a new value of 20.4
                // differs by 0.4 and gives no COV, while 20.5 differs by 0.5 and gives one. When
                // there is no previous value, a COV is reported whenever the base allows it.
                return !oldEffectiveValue.HasValue || Math.Abs(ActualEffectiveValue.Value - oldEffectiveValue.Value) >= CovIncrement.Value;
            }

            return false;
        }
    }
}
