/*
 * Stores snapshots of a target resource in the emulator database as a BACnet trend log.
 * UpdateConfiguration fills the standard TrendLog object and the extra properties, and resets
 * IsTrendConfigured. ConfigureSecondChance then resolves the logged object and its database
 * entity, and either registers an interval timer or subscribes to the target's COVTriggered event.
 * Those callbacks and a rising edge on the TrendLogTrigger element all go through RecordSnapshot,
 * which stores a record and refreshes RecordCount. A RecordCount of zero clears the stored
 * records, and so does deleting the resource, which also unhooks the callbacks.
 */
using Braretix.Emulator.Device.Bacnet.Trending;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DatabaseService;
using Braretix.Emulator.Device.DatabaseService.OID;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Emulator.Device.Model;
using Braretix.Emulator.Device.Model.Services.Bacnet;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Properties;
using System;
using System.Linq;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.IP.Trending
{
    [MemoryElementSupport(
        IPMemoryElement.TrendLogTrigger)]
    [IPResourceCharacteristics("TrendLog")]
    [SupportedEmulator(typeof(IPDeviceEmulator))]
    public class IPTrendLogResource : BacnetObjectResource, IResourceConfigureSecondChance, IMemoryElementWritableResource
    {
        #region fields
        /// <summary>
        /// Last real value stored in COV mode. It is null until the first real record and is
        /// compared against ClientCovIncrement.RealIncrement to drop small changes.
        /// </summary>
        private float? m_LastRealValue;
        #endregion fields

        #region ResourceBase

        public override ObjectType ObjectType => ObjectType.TrendLog;

        /// <summary> Actual TrendLog object </summary>
        public new TrendLog StandardObject => (TrendLog)base.StandardObject;

        /// <summary> OffNormal event message text </summary>
        public GenericProperty<string> OffNormalText { get; private set; }

        /// <summary> Fault event message text </summary>
        public GenericProperty<string> FaultText { get; private set; }

        /// <summary> Normal event message text </summary>
        public GenericProperty<string> NormalText { get; private set; }

        /// <summary> Fallback polling interval in seconds </summary>
        /// <remarks> Optional </remarks>
        public GenericBacnetProperty<uint> FallbackPollInterval { get; private set; }

        /// <summary> Align intervals </summary>
        /// <remarks> Optional </remarks>
        public GenericBacnetProperty<bool> AlignIntervals { get; private set; }

        /// <summary> Logging type </summary>
        /// <remarks> Optional </remarks>
        public GenericBacnetProperty<BacnetIPTrendLoggingType> LoggingType { get; private set; }

        /// <summary> IntervalOffset in minurtes between 1 and 60 </summary>
        /// <remarks> Optional </remarks>
        public GenericBacnetProperty<uint> IntervalOffset { get; private set; }

        /// <summary> TrendLog target resource reference </summary>
        protected ITrendable TargetResource { get; set; }

        /// <summary> Target resource entity </summary>
        protected BacnetObjectIdentifierEntity TargetResourceEntity { get; private set; }

        /// <summary> Trend trigger transistion check </summary>
        protected bool TrendTrigger { get; set; }

        /// <summary> Tells if the trend is configured or not </summary>
        public bool IsTrendConfigured { get; set; }
        #endregion ResourceBase

        #region ctor
        public IPTrendLogResource(ResourceManager manager) : base(manager) { }
        #endregion ctor

        #region overrides

        /// <summary>
        /// Each extra property is created and assigned first, then registered with AddProperty,
        /// after the base properties exist.
        /// </summary>
        protected override void InitializeProperties()
        {
            base.InitializeProperties();
            AddProperty(OffNormalText = new GenericProperty<string>(this, nameof(OffNormalText)));
            AddProperty(FaultText = new GenericProperty<string>(this, nameof(FaultText)));
            AddProperty(NormalText = new GenericProperty<string>(this, nameof(NormalText)));
            AddProperty(LoggingType = new GenericBacnetProperty<BacnetIPTrendLoggingType>(this, nameof(LoggingType)));
            AddProperty(FallbackPollInterval = new GenericBacnetProperty<uint>(this, nameof(FallbackPollInterval)));
            AddProperty(AlignIntervals = new GenericBacnetProperty<bool>(this, nameof(AlignIntervals)));
            AddProperty(IntervalOffset = new GenericBacnetProperty<uint>(this, nameof(IntervalOffset)));
        }

        /// <summary>
        /// IsTrendConfigured is cleared so that the next ConfigureSecondChance rewires the log with
        /// the new settings. The explicit XElement casts to bool and uint throw when their element
        /// is missing. That makes Enable, BufferSize, StopWhenFull, CovResubscriptionInterval,
        /// LogInterval, NotificationThreshold, IntervalOffset, FallbackPollInterval and
        /// AlignIntervals required, while the other elements fall back to defaults.
        /// </summary>
        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);
            IsTrendConfigured = false;
            var configurationElement = document.Root.Element("Configuration");
            if (configurationElement != null)
            {
                StandardObject.EventDetectionEnable = Convert.ToBoolean(configurationElement.Element("EventDetectionEnable")?.Value);
                // An absent or unparsable NotifyType leaves the previous value in place.
                if (Enum.TryParse(configurationElement.Element("NotifyType")?.Value, out NotifyType notifyType))
                {
                    StandardObject.NotifyType = notifyType;
                }
                StandardObject.EventEnable = new BitString<EventTransitionBits>(Model.Helper.Instance.ReadEnumValues<EventTransitionBits>(configurationElement.Element("EventEnable")));
                StandardObject.NotificationClass = Convert.ToUInt32(configurationElement.Element("NotificationClass")?.Value);
                StandardObject.LogDeviceObjectProperty = new DeviceObjectPropertyReference { ObjectIdentifier = configurationElement.Element("LogDeviceObjectProperty").ExtractObjectIdentifier() };
                StandardObject.LogEnable = (bool)configurationElement.Element("Enable");
                StandardObject.BufferSize = (uint)configurationElement.Element("BufferSize");
                StandardObject.StopWhenFull = (bool)configurationElement.Element("StopWhenFull");
                StandardObject.CovResubscriptionInterval = (uint)configurationElement.Element("CovResubscriptionInterval");
                var covStr = configurationElement.Element("ClientCovIncrement")?.Element("RealIncrement")?.Value;
                // A missing or empty increment becomes 0. The COV filter in RecordSnapshot then
                // never skips a record, because an absolute difference is never below 0.
                var covReal = string.IsNullOrEmpty(covStr) ? 0 : Convert.ToSingle(covStr);
                StandardObject.ClientCovIncrement = new ClientCOV
                {
                    DefaultIncrement = configurationElement.Element("ClientCovIncrement")?.Element("DefaultIncrement")?.Value,
                    RealIncrement = covReal,
                };
                // note where the log interval is in second and we must use centi (or 100 times the second) for this configuration
                StandardObject.LogInterval = ((uint)configurationElement.Element("LogInterval")) / 100; 
                StandardObject.NotificationThreshold = (uint)configurationElement.Element("NotificationThreshold");
                // Like NotifyType, LoggingType keeps its previous value when parsing fails.
                if (Enum.TryParse(configurationElement.Element("LoggingType")?.Value, out BacnetIPTrendLoggingType loggingType))
                {
                    LoggingType.Value = loggingType;
                }
                IntervalOffset.Value = (uint)configurationElement.Element("IntervalOffset");
                Description.Value = configurationElement.Element("Description")?.Value;
                FallbackPollInterval.Value = (uint)configurationElement.Element("FallbackPollInterval");
                AlignIntervals.Value = (bool)configurationElement.Element("AlignIntervals");
                // For the event message texts, we don't need to create template strings with this values, we can
                // directly set their final strings
                OffNormalText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("OffNormal")?.Value;
                FaultText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("Fault")?.Value;
                NormalText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("Normal")?.Value;
            }
        }

        protected override void SetupBacnetProperties()
        {
            base.SetupBacnetProperties();
            // Whenever RecordCount changes to 0, the target's stored records are deleted from the
            // database.
            StandardObject.RecordCountProperty.ValueChanged += (_, __) =>
            {
                if (StandardObject.RecordCount == 0)
                {
                    ClearTrendLogs();
                }
            };
        }
        #endregion overrides

        #region methods

        private void ClearTrendLogs()
        {
            // A short-lived context is opened for each clear. Only the records of the current
            // TargetResourceEntity are removed.
            using (var ctx = new DeviceEmulatorContext())
            {
                ctx.ClearTrendLogs(TargetResourceEntity);
            }
            LoggingProvider.Bacnet.Info($"Trend log for {TargetResource?.AsBacnetResource.BacnetObjectIdentifier} have been cleared from the database");
        }

        /// <summary> Second chane resource configuration </summary>
        public void ConfigureSecondChance()
        {
            var loggedObjectIdentifier = StandardObject.LogDeviceObjectProperty.ObjectIdentifier;
            // A second call does nothing until UpdateConfiguration resets the flag.
            if (IsTrendConfigured)
            {
                LoggingProvider.Bacnet.Debug($"** NOTICE ** Trend log is already configured from the resource {loggedObjectIdentifier}");
                return;
            }
            // The timer and the COV handler are detached before rewiring, so a reconfigured log
            // never ends up with two registrations.
            Manager.Emulator.GetService<TimeService>().UnregisterForTimeIntervalNotification(OnTimerCallback);
            if (TargetResource != null)
            {
                TargetResource.COVTriggered -= OnCOVTrigger;
            }
            // If the target changed, the old target's records are cleared and the new target is
            // resolved. If the target is the same, its entity and records are kept.
            if (TargetResource != null && TargetResource.AsBacnetResource.StandardObject.ObjectIdentifier != loggedObjectIdentifier)
            {
                LoggingProvider.Bacnet.Warn($"Trend log is reconfigured to a new different target {loggedObjectIdentifier}. All old target {TargetResource.AsBacnetResource.StandardObject.ObjectIdentifier} trend log data will be cleaned");
                ClearTrendLogs();
                SetupTargetResource(loggedObjectIdentifier);
            }
            else if (TargetResource == null)
            {
                SetupTargetResource(loggedObjectIdentifier);
            }
            // IsTrendConfigured stays false here, so a later second-chance call retries the
            // lookup.
            if (TargetResource == null)
            {
                LoggingProvider.Bacnet.Warn($"Trend log is not set completly because no resource could be found for {loggedObjectIdentifier}. Only once the resource is configured then this trend will be reconfigured");
                return;
            }
            // In Interval mode, LogInterval is handed to the time service as an int. Any other
            // logging type registers nothing, and its records then come only from the
            // TrendLogTrigger element.
            if (LoggingType.Value == BacnetIPTrendLoggingType.Interval)
            {
                Manager.Emulator.GetService<TimeService>().RegisterForTimeIntervalNotification(OnTimerCallback, (int)StandardObject.LogInterval);
            }
            else if (LoggingType.Value == BacnetIPTrendLoggingType.Cov)
            {
                TargetResource.COVTriggered += OnCOVTrigger;
            }
            IsTrendConfigured = true;
        }

        private void SetupTargetResource(ObjectIdentifier oid)
        {
            // The lookup result is cast to ITrendable. A null result passes through the cast, but
            // a found resource that does not implement ITrendable makes it throw.
            TargetResource = (ITrendable)Manager.GetResource(oid.ObjectType, oid.InstanceId);
            using (var db = new DeviceEmulatorContext())
            {
                // The entity is created only if it is not already stored. RecordCount then starts
                // from the records the database already holds for it.
                TargetResourceEntity = db.CreatesIfNotExists(oid);
                UpdateRecordCount(db);
            }
        }

        /// <summary> The record count is the number of records the database holds for the target </summary>
        private void UpdateRecordCount(DeviceEmulatorContext db)
        {
            // Counts the stored records whose object identifier row matches the target entity's
            // Id.
            StandardObject.RecordCount = (uint)db.TrendLogRecords.Count(r => r.BacnetObjectIdentifier.Id == TargetResourceEntity.Id);
        }

        /// <summary>
        /// Interval ticks and COV notifications share the same recording path.
        /// </summary>
        private void OnTimerCallback(object sender, EventArgs e)
        {
            RecordSnapshot();
        }

        private void OnCOVTrigger(object sender, EventArgs e)
        {
            RecordSnapshot();
        }

        private void RecordSnapshot()
        {
            // A disabled log drops every snapshot, whatever the source: timer, COV or trigger.
            if (!StandardObject.LogEnable) // Log enable check, Lock the analog cov property in the template to emulate bacnet behavior (allow manage only from the webui or configuration)
            {
                return;
            }
            var loggedObjectIdentifier = StandardObject.LogDeviceObjectProperty.ObjectIdentifier;
            // The target is looked up again by the configured identifier rather than through
            // TargetResource, so a target configured after this log is still found here.
            var targetRes = (ITrendable)Manager?.GetResource(loggedObjectIdentifier.ObjectType, loggedObjectIdentifier.InstanceId);
            if (targetRes == null)
            {
                LoggingProvider.Bacnet.Warn($"Trend log is not set completly because no resource could be found for {loggedObjectIdentifier}. Only once the resource is configured then this trend will start working properly");
                return;
            }
            var record = targetRes.GetTrendLogSnapshot();
            // The increment filter applies only in COV mode and only to real-valued records, even
            // when the snapshot came from a trigger pulse. Example with RealIncrement 0.5 and a
            // last value of 20.0: 20.3 is skipped because 0.3 < 0.5, while 20.6 is stored and
            // becomes the new last value.
            if (LoggingType.Value == BacnetIPTrendLoggingType.Cov
                && record.RecordType == TrendLogRecordType.RealValue)
            {
                if (!m_LastRealValue.HasValue)
                {
                    m_LastRealValue = record.Value; // assume first value is enough to record
                }
                else if (Math.Abs(record.Value - m_LastRealValue.Value) < StandardObject.ClientCovIncrement.RealIncrement)
                {
                    return; // do not record
                }
                m_LastRealValue = record.Value;
            }
            using (var ctx = new DeviceEmulatorContext())
            {
                // The buffer size and stop-when-full setting are passed to the insert, and
                // RecordCount is then recounted on the same context.
                ctx.AddNewTrendLog(record, TargetResourceEntity, (int)StandardObject.BufferSize, StandardObject.StopWhenFull);
                UpdateRecordCount(ctx);
            }
            // The record is serialized to JSON only when trace output is enabled.
            if (LoggingProvider.Bacnet.IsTraceEnabled)
            {
                var json = Newtonsoft.Json.JsonConvert.SerializeObject(record);
                LoggingProvider.Bacnet.Trace($"New trend log record retreived on {loggedObjectIdentifier}: {json}");
            }
        }

        /// <summary> Writes a float memory element value </summary>
        public void WriteMemoryElementValue(int memoryElementType, float value)
        {
            // TrendLogTrigger is the only element this resource accepts; any other element throws.
            if (memoryElementType == (int)IPMemoryElement.TrendLogTrigger)
            {
                TriggerTrendLog(Convert.ToBoolean(value));
            }
            else
            {
                throw new NotSupportedException($"{GetType().Name}::WriteMemoryElementValue::default::the MemoryElement {memoryElementType} not supported.");
            }
        }

        private void TriggerTrendLog(bool pulseValue)
        {
            // Allow only pulse high
            if (pulseValue && !TrendTrigger)
            {
                // In a mode other than Triggered, the pulse only logs this warning and still
                // records a snapshot.
                if (LoggingType.Value != BacnetIPTrendLoggingType.Triggered && LoggingProvider.Bacnet.IsDebugEnabled)
                {
                    // TargetResource is null until second-chance configuration has found the
                    // target.
                    LoggingProvider.Bacnet.Debug($"** WARNING ** TrendLog for {TargetResource?.AsBacnetResource.BacnetObjectIdentifier} is triggered while it's not configured so {LoggingType.Value}");
                }
                TrendTrigger = true;
                LoggingProvider.Bacnet.Debug($"TrendLog is triggered for {TargetResource?.AsBacnetResource.BacnetObjectIdentifier}");
                RecordSnapshot();
            }
            else if (!pulseValue)
            {
                TrendTrigger = false;
            }
        }

        protected override void OnDeleted()
        {
            base.OnDeleted();
            // The timer and COV hooks are removed before the target's records are cleared, so no
            // callback records after deletion.
            Manager.Emulator.GetService<TimeService>().UnregisterForTimeIntervalNotification(OnTimerCallback);
            if (TargetResource != null)
            {
                TargetResource.COVTriggered -= OnCOVTrigger;
            }
            ClearTrendLogs();
        }
        #endregion methods

    }
}
