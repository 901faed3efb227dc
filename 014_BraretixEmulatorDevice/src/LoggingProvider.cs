/*
 * Holds one shared NLog logger per category name, each created once as a static field when the
 * class is first used. The engine service writes its readiness-polling traces through the Resource
 * logger.
 */
using NLog;

namespace Braretix.Emulator.Device
{/// <summary>
 /// Provides different loggers
 /// </summary>
    internal sealed class LoggingProvider
    {
        internal static readonly Logger Default = LogManager.GetLogger("default");
        internal static readonly Logger Engine = LogManager.GetLogger("engine");
        internal static readonly Logger Bacnet = LogManager.GetLogger("bacnet");
        internal static readonly Logger BacnetMSTP = LogManager.GetLogger("bacnet.mstp");
        internal static readonly Logger TimerService = LogManager.GetLogger("timer");
        internal static readonly Logger Resource = LogManager.GetLogger("resource");
        internal static readonly Logger Database = LogManager.GetLogger("database");
    }
}
