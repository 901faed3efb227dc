/*
 * Common base for BACnet I/O resources, whose behaviour depends on the SignalCategory a subclass
 * returns. The category picks the trend log record type, guards access to the status flags, and
 * decides which commandable persistency record AddOrUpdatePersistencyRecord stores. With the
 * default Disconnected category, StatusFlags and TrendLogRecordType throw and no record is stored.
 */
using System;


using Braretix.Shared.Properties;

using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Configuration.Persistency;

using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Units;
using Braretix.Emulator.Device.Configuration.Common.Extensions;

namespace Braretix.Emulator.Device.Configuration.Common
{
    public abstract class BaseBacnetIOResource : BaseBacnetStandardResource, IAnalogBacnetStandardResource
    {
        public GenericProperty<float> AlarmSetpoint { get; protected set; }

        protected override BitString<StatusFlags> StatusFlags
        {
            get
            {
                // Reading the status flags of a disconnected signal throws
                // InvalidOperationException instead of returning the stored bit string.
                if (SignalCategory == SignalCategoryEnum.Disconnected)
                {
                    throw new InvalidOperationException();
                }

                // The as cast returns null if the property value is not a BitString<StatusFlags>.
                return StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.StatusFlags).Value as BitString<StatusFlags>; ;
            }
        }

        protected override TrendLogRecordType TrendLogRecordType
        {
            get
            {
                if (SignalCategory == SignalCategoryEnum.Analog)
                {
                    return TrendLogRecordType.RealValue;
                }
                else if (SignalCategory == SignalCategoryEnum.Binary || SignalCategory == SignalCategoryEnum.MultiState)
                {
                    // Binary and multistate signals both log enumerated values.
                    return TrendLogRecordType.EnumValue;
                }

                throw new InvalidOperationException();
            }
        }

        protected virtual SignalCategoryEnum SignalCategory
        {
            get { return SignalCategoryEnum.Disconnected; }
        }

        public GenericProperty<bool> PersistBinaryStats { get; private set; }

        public BaseBacnetIOResource(ResourceManager manager)
            : base(manager)
        {
        }

        protected override void InitializeProperties()
        {
            base.InitializeProperties();
            AddProperty(PersistBinaryStats = new GenericProperty<bool>(this, "PersistBinaryStats"));
            AddProperty(AlarmSetpoint = this.InitializeAlarmSetpointProperty());
        }

        protected override void SetupBacnetProperties()
        {
            base.SetupBacnetProperties();
            // The status flags start as a new, empty bit string.
            StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.StatusFlags).Value = new BitString<StatusFlags>();
        }

        protected void AddOrUpdatePersistencyRecord()
        {
            PersistencyRecord record = null;
            if (SignalCategory == SignalCategoryEnum.Analog)
            {
                // Persist16 is always false here, so I/O records keep only priorities 1 and 8.
                // Binary records also carry the statistics when PersistBinaryStats is set.
                record = new BacnetCommandableAnalogObjectPersistencyRecord(this, false);
            }
            else if (SignalCategory == SignalCategoryEnum.Binary)
            {
                record = new BacnetCommandableBinaryObjectPersistencyRecord(this, false, PersistBinaryStats.Value);
            }
            else if (SignalCategory == SignalCategoryEnum.MultiState)
            {
                record = new BacnetCommandableMultistateObjectPersistencyRecord(this, false);
            }

            // A Disconnected category leaves record null, and nothing is stored.
            if (record != null)
            {
                Manager.Emulator.GetService<PersistencyManagementService>().AddOrUpdateRecord(record);
            }
        }
    }
}
