/*
 * Extension methods that wire an alarm-capable resource to a binary value acting as its alarm
 * inhibit source, and that attach a matching trend log. The inhibit link subscribes to the
 * source's EffectiveValueChanged event and recomputes Alarm.IsEnabled on each change. The source
 * is always looked up from the identifier stored on the resource. Callers therefore get the new
 * identifier from ExtractNewAlarmInhibitSourceIdentifier while the old one is still stored, which
 * unsubscribes the old source. They then store it and call SetupAlarmInhibitSource to subscribe
 * the new one.
 */
using System;
using System.Linq;

using System.Xml.Linq;

using Braretix.Emulator.Device.Configuration.Common.Extensions;

using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.Configuration.IP.Extensions
{
    public static class IPExtensions
    {
        public static ObjectIdentifier ExtractNewAlarmInhibitSourceIdentifier(this ISupportAlarmInhibit resource, XElement config)
        {
            var newAlarmInhibitSourceIdentifier = config.Element("EventAlgorithmInhibitRef").ExtractObjectIdentifier();
            // When the identifier is unchanged, nothing is unsubscribed. The returned value is not
            // stored on the resource here.
            if (newAlarmInhibitSourceIdentifier != resource.AlarmInhibitSourceObjectIdentifier)
            {
                var oldAlarmInhibitSource = resource.GetAlarmInhibitSource();
                if (oldAlarmInhibitSource != null)
                {
                    LoggingProvider.Bacnet.Debug("BV " + oldAlarmInhibitSource.ObjectName + " is not anymore the alarm inhibit source for " + resource.BacnetResource.ObjectName);
                    // The handler is a delegate bound to resource, so this removal matches the one
                    // added in SetupAlarmInhibitSource.
                    oldAlarmInhibitSource.EffectiveValueChanged -= resource.OnAlarmInhibitSourceValueChanged;
                }
            }

            return newAlarmInhibitSourceIdentifier;
        }

        private static Common.BaseBacnetBinaryValueResource GetAlarmInhibitSource(this ISupportAlarmInhibit resource)
        {
            Common.BaseBacnetBinaryValueResource alarmInhibitSource = null;
            // Returns null when no identifier is set, when no resource matches, or when the match
            // is not a binary value resource.
            if (resource.AlarmInhibitSourceObjectIdentifier != null)
            {
                alarmInhibitSource = resource.BacnetResource.Manager.GetResource(resource.AlarmInhibitSourceObjectIdentifier.ObjectType, resource.AlarmInhibitSourceObjectIdentifier.InstanceId) as Common.BaseBacnetBinaryValueResource;
            }

            return alarmInhibitSource;
        }

        public static void SetupAlarmInhibitSource(this ISupportAlarmInhibit resource)
        {
            Common.BaseBacnetBinaryValueResource alarmInhibitSource = resource.GetAlarmInhibitSource();
            if (alarmInhibitSource == null)
            {
                LoggingProvider.Bacnet.Debug("No more alarm inhibit source is set for " + resource.BacnetResource.ObjectName);
            }
            else
            {
                // Each call adds one more subscription, so this runs once for each change of
                // source.
                alarmInhibitSource.EffectiveValueChanged += resource.OnAlarmInhibitSourceValueChanged;
                LoggingProvider.Bacnet.Debug("BV " + alarmInhibitSource.ObjectName + " is now the alarm inhibit source for " + resource.BacnetResource.ObjectName);
            }

            // Applies the current source value right away instead of waiting for its next change.
            UpdateAlarmFromAlarmInhibitSource(resource);
        }

        private static void OnAlarmInhibitSourceValueChanged(this ISupportAlarmInhibit resource, object sender, EventArgs e)
        {
            UpdateAlarmFromAlarmInhibitSource(resource);
        }

        private static void UpdateAlarmFromAlarmInhibitSource(this ISupportAlarmInhibit resource)
        {
            if (resource.BacnetResource.Alarm == null)
            {
                return;
            }

            Common.BaseBacnetBinaryValueResource alarmInhibitSource = resource.GetAlarmInhibitSource();
            // The alarm is enabled only when event detection is on and the source is either absent
            // or has an effective value other than 1. For example, a source at 1 disables the
            // alarm, a source at 0 enables it, and with detection off the alarm is disabled
            // whatever the source says.
            resource.BacnetResource.Alarm.IsEnabled = resource.BacnetResource.IsEventDetectionEnabled ? alarmInhibitSource == null || alarmInhibitSource.ActualEffectiveValue != 1f : false;
        }

        public static void SetAlarmInhibitInput(this ISupportAlarmInhibit resource, bool value)
        {
            if (resource.BacnetResource.IsEventDetectionEnabled && resource.BacnetResource.Alarm != null)
            {
                var alarmInhibitSource = resource.GetAlarmInhibitSource();
                // The direct input applies only when no inhibit source is configured. true
                // disables the alarm and false enables it.
                if (alarmInhibitSource == null)
                {
                    resource.BacnetResource.Alarm.IsEnabled = !Convert.ToBoolean(value);
                }
            }
        }

        public static void ConfigureTrendLog(this ITrendable resource)
        {
            // Matches on object type and instance id only, and the first matching trend log is
            // used.
            Trending.IPTrendLogResource trend = resource.AsBacnetResource.Manager.GetAllResources<Trending.IPTrendLogResource>()
                    .FirstOrDefault(trendResource => trendResource.StandardObject.LogDeviceObjectProperty.ObjectIdentifier.ObjectType == resource.AsBacnetResource.ObjectType
                        && trendResource.StandardObject.LogDeviceObjectProperty.ObjectIdentifier.InstanceId == resource.AsBacnetResource.StandardObject.ObjectIdentifier.InstanceId);

            // A trend log that is already configured is left as it is.
            if (trend != null && !trend.IsTrendConfigured)
            {
                trend.ConfigureSecondChance();
            }
        }
    }
}
