/*
 * Contract for an alarm fed with float readings, switchable on and off, reporting state changes
 * through an event carrying EventhangedEventArgs.
 */
using System;

namespace Braretix.Emulator.Device.Bacnet.Alarm
{
    public delegate void AlarmChangedEventDelegate(object sender, EventhangedEventArgs args);

    /// <summary>
    /// Alarm evaluated from a value
    /// </summary>
    public interface IAlarm : IDisposable
    {
        bool IsEnabled { get; set; }

        void Evaluate(float? actualValue);

        event AlarmChangedEventDelegate AlarmChangedEventHandler;
    }
}
