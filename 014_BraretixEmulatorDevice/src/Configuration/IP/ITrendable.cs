/*
 * Trendable resource contract: its BACnet resource view, a trend-log snapshot and a COV-triggered
 * event.
 */
using System;
using Braretix.Emulator.Device.Model.Services.Bacnet;

namespace Braretix.Emulator.Device.Configuration.IP
{
    public interface ITrendable
    {
        BacnetObjectResource AsBacnetResource { get; }

        TrendLogRecord GetTrendLogSnapshot();

        event EventHandler COVTriggered;
    }
}
