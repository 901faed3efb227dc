/*
 * Helpers that extend BACnet resources: edge-triggered resets of the change-of-state and
 * elapsed-active-time counters, a background task that adds one second to the elapsed active time
 * while the value is Active, forwarding of an analog alarm setpoint to the resource's alarm, and
 * parsing of an object identifier from XML. The elapsed-time counter is shared by the timer task
 * and the reset path, and both take ElapsedActiveTimeLock. The running task is tied to the
 * CancellationTokenSource kept on the resource, and ReleaseTokenSource cancels and disposes that
 * source before a new one is started.
 */
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using System.Xml.XPath;
using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Properties;

namespace Braretix.Emulator.Device.Configuration.Common.Extensions
{
    public static class BacnetExtensions
    {
        /// <summary>
        /// Reset the elapsed active time counter
        /// </summary>
        public static void ResetElapsedActiveTime(this IBinaryBacnetStandardResource binaryResource, bool pulseValue)
        {
            // The reset fires only on a false-to-true edge, because the Pulsed flag stays set
            // while pulseValue stays true. The calls true, true, false, true therefore reset the
            // counter twice, not three times.
            if (pulseValue && !binaryResource.ElapsedActiveTimeResetPulsed)
            {
                binaryResource.ElapsedActiveTimeResetPulsed = true;
                // The lock is taken because the timer task started in EvaluateElapsedActiveTime
                // increments the same counter under this lock.
                lock (binaryResource.ElapsedActiveTimeLock)
                {
                    binaryResource.ElapsedActiveTime = 0;
                }
                LoggingProvider.Bacnet.Debug($"ElapsedActiveTime reset on {binaryResource.BacnetResource.BacnetObjectIdentifier}");
            }
            else if (!pulseValue)
            {
                // Clearing the flag rearms the reset for the next true pulse.
                binaryResource.ElapsedActiveTimeResetPulsed = false;
            }
        }

        /// <summary>
        /// Reset the change of state counter
        /// </summary>
        public static void ResetChangeOfStateCount(this IBinaryBacnetStandardResource binaryResource, bool pulseValue)
        {
            // This follows the same edge rule as ResetElapsedActiveTime, but this counter is reset
            // without a lock.
            if (pulseValue && !binaryResource.ChangeOfStateCountResetPulsed)
            {
                binaryResource.ChangeOfStateCountResetPulsed = true;
                binaryResource.ChangeOfStateCount = 0;
                LoggingProvider.Bacnet.Debug($"ChangeOfStateCount reset on {binaryResource.BacnetResource.BacnetObjectIdentifier}");
            }
            else if (!pulseValue)
            {
                binaryResource.ChangeOfStateCountResetPulsed = false;
            }
        }

        /// <summary>
        /// Update the value of the counter
        /// </summary>
        public static void EvaluateChangeOfStateCount(this IBinaryBacnetStandardResource binaryResource)
        {
            // The counter counts only once the resource is configured, and the log line is written
            // either way.
            if (binaryResource.BacnetResource.IsConfigured)
            {
                binaryResource.ChangeOfStateCount++;
            }
            LoggingProvider.Bacnet.Debug($"ChangeOfStateCount on {binaryResource.BacnetResource.BacnetObjectIdentifier} = {binaryResource.ChangeOfStateCount}");
        }

        /// <summary>
        /// Update the value of the counter
        /// </summary>
        public static void EvaluateElapsedActiveTime(this IBinaryBacnetStandardResource binaryResource, BinaryPV actualValue)
        {
            if (actualValue == BinaryPV.Active)
            {
                // Any earlier counter is cancelled first, so a second Active report restarts the
                // counting instead of running two counters at once.
                binaryResource.ReleaseTokenSource();
                var tokenSource = new CancellationTokenSource();
                binaryResource.ElapsedActiveTimeTokenSource = tokenSource;
                Task.Run(async () =>
                {
                    // The loop checks the token source it was started with each pass, so only
                    // cancelling that source stops this task.
                    while (!tokenSource.IsCancellationRequested)
                    {
                        // Cancellation is only seen at the top of a pass, so a pass already in its
                        // delay still adds its second before the task ends.
                        await Task.Delay(1000);
                        lock (binaryResource.ElapsedActiveTimeLock)
                        {
                            binaryResource.ElapsedActiveTime++;
                        }
                        LoggingProvider.Bacnet.Trace($"ElapsedActiveTime for {binaryResource.BacnetResource.BacnetObjectIdentifier} = {binaryResource.ElapsedActiveTime}");
                    }

                    LoggingProvider.Bacnet.Debug($"ElapsedActiveTime for {binaryResource.BacnetResource.BacnetObjectIdentifier} stopped");
                }, tokenSource.Token);
            }
            else
            {
                // Any non-Active value stops counting but keeps the accumulated time; only
                // ResetElapsedActiveTime sets it back to zero.
                binaryResource.ReleaseTokenSource();
            }
        }

        /// <summary>
        /// Release of the cancellation token source
        /// </summary>
        public static void ReleaseTokenSource(this IBinaryBacnetStandardResource binaryResource)
        {
            LoggingProvider.Bacnet.Debug($"Cancelling ElapsedActiveTime for {binaryResource.BacnetResource.BacnetObjectIdentifier}");
            try
            {
                // Nothing happens when no counter was ever started. A source already disposed by
                // an earlier release throws ObjectDisposedException here, and that exception is
                // swallowed.
                binaryResource.ElapsedActiveTimeTokenSource?.Cancel();
            }
            catch (OperationCanceledException)
            { }
            catch (ObjectDisposedException)
            { }
            finally
            {
                // The source is disposed even when Cancel threw.
                binaryResource.ElapsedActiveTimeTokenSource?.Dispose();
            }
        }

        /// <summary>
        /// The method creates the AlarmSetpoint property of an analog resource and only returns it;
        /// nothing here adds it to the resource.
        /// </summary>
        public static GenericProperty<float> InitializeAlarmSetpointProperty(this IAnalogBacnetStandardResource analogResource)
        {
            var alarmSetpoint = new GenericProperty<float>(analogResource, "AlarmSetpoint");
            // The alarm is looked up on each change, so a setpoint changed while no alarm exists
            // is not passed on when an alarm appears later.
            alarmSetpoint.ValueChanged += (object _, PropertyValueChangedEventArgs __) =>
            {
                if (analogResource.BacnetResource.Alarm != null)
                {
                    (analogResource.BacnetResource.Alarm as Braretix.Emulator.Device.Bacnet.Alarm.BacnetAnalogAlarm).Setpoint = alarmSetpoint.Value;
                }
            };
            return alarmSetpoint;
        }

        /// <summary>
        /// Extract Object Identifier from attributes or null
        /// </summary>
        public static ObjectIdentifier ExtractObjectIdentifier(this XElement element)
        {
            // The method reads the text of the ObjectIdentifier child element, expected as
            // type,instance. A null element, a missing child or text without a comma yields null.
            var defaultObjectNamestring = element?.Element("ObjectIdentifier")?.Value;
            if (string.IsNullOrEmpty(defaultObjectNamestring) || !defaultObjectNamestring.Contains(','))
            {
                return null;
            }
            var items = defaultObjectNamestring.Split(',');

            // Enum.TryParse accepts an ObjectType member name or its numeric text; anything else
            // makes the method return null.
            if (!Enum.TryParse(items[0], out ObjectType type))
            {
                return null;
            }
            // Text after a second comma is ignored, and a non-numeric instance part makes
            // Convert.ToInt32 throw FormatException. For example, with T naming an ObjectType
            // member, "T,12" gives instance 12.
            return new ObjectIdentifier(type, Convert.ToInt32(items[1]));
        }
    }
}
