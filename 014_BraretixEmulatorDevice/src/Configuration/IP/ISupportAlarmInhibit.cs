using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.Configuration.Common;

namespace Braretix.Emulator.Device.Configuration.IP
{
    public interface ISupportAlarmInhibit : IResourceConfigureSecondChance
    {
        /// <summary>
        /// Gets the Alarm Inhibit source's object identifier.
        /// </summary>
        ObjectIdentifier AlarmInhibitSourceObjectIdentifier { get; }

        /// <summary>
        /// The resource whose alarms are inhibited by the source object above.
        /// </summary>
        BaseBacnetStandardResource BacnetResource { get; }
    }
}
