/*
 * Binary resource contract exposing change-of-state and elapsed-active-time counters and their
 * reset-pulse flags. It also holds a lock object and a cancellation source for elapsed time, and
 * the underlying resource.
 */
using System.Threading;

namespace Braretix.Emulator.Device.Configuration.Common
{
    public interface IBinaryBacnetStandardResource
    {
        bool ChangeOfStateCountResetPulsed { get; set; }
        bool ElapsedActiveTimeResetPulsed { get; set; }

        object ElapsedActiveTimeLock { get; }

        uint ElapsedActiveTime { get; set; }
        uint ChangeOfStateCount { get; set; }
        CancellationTokenSource ElapsedActiveTimeTokenSource { get; set; }

        BaseBacnetStandardResource BacnetResource { get; }
    }
}
