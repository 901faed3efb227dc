/*
 * Analog resource contract exposing a float alarm setpoint property and the underlying standard
 * BACnet resource.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Shared.Properties;

namespace Braretix.Emulator.Device.Configuration.Common
{
    public interface IAnalogBacnetStandardResource 
    {
        GenericProperty<float> AlarmSetpoint { get; }

        BaseBacnetStandardResource BacnetResource { get; }
    }
}
