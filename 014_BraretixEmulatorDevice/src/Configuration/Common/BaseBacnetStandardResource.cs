namespace Braretix.Emulator.Device.Configuration.Common
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Xml.Linq;

    using Braretix.Emulator.Device.Bacnet.Alarm;
    using Braretix.Emulator.Device.DeviceEmulators;
    using Braretix.Emulator.Device.Model.Services.Bacnet;
    using Braretix.Network.Data.Bacnet;
    using Braretix.Shared.Properties;

    /// <summary>
    /// Flags a BACnet <see cref="Resource"/> as standard which means it supports all standard mandatory BACnet Properties.
    /// 
    /// This is a base class for standard resources which have a single value.
    /// </summary>
    public abstract class BaseBacnetStandardResource : BacnetObjectResource, IMemoryElementReadableResource, IMemoryElementWritableResource
    {
        #region Fields

        private float? m_ActualEffectiveValue;

        #endregion Fields

        #region Events

        /// <summary>
        /// Triggered when the resource effective value has changed.
        /// </summary>
        public event EventHandler EffectiveValueChanged;

        /// <summary>
        /// Triggered when the COV is triggered; its value has changed in order to be sent
        /// to the COV subscribers or the COV Wait time has been reached and a COV due to
        /// COV MaxSendTime has to be sent.
        /// </summary>
        public event EventHandler COVTriggered;

        #endregion Events

        #region Properties

        /// <summary>
        /// The broadcast mode (/PollTimeSec) used to send the object value to a third party device.
        /// </summary>
        public GenericProperty<String> BroadcastMode { get; private set; }

        /// <summary>
        /// Min time in seconds between 2 COV
        /// </summary>
        public GenericProperty<int> CovMinSendTime { get; private set; }

        /// <summary>
        /// Max time in seconds between 2 COV
        /// </summary>
        public GenericProperty<int> CovMaxSendTime { get; private set; }

        /// <summary>
        /// Time Delay in seconds Normal for Alarm. after returning to normal state, you have to wait TimeDelayNormal seconds before being back to normal.
        /// </summary>
        public GenericProperty<int> TimeDelayNormal { get; private set; }

        /// <summary>
        /// Message for State OffNormal
        /// </summary>
        public GenericProperty<string> OffNormalText { get; private set; }

        /// <summary>
        /// Message for State Fault
        /// </summary>
        public GenericProperty<string> FaultText { get; private set; }

        /// <summary>
        /// Message for State Normal
        /// </summary>
        public GenericProperty<string> NormalText { get; private set; }

        /// <summary>
        /// Ask to force a COV
        /// </summary>
        public GenericProperty<bool> ForceCov { get; private set; }

        /// <summary>
        /// Ask to force a broadcast
        /// </summary>
        public GenericProperty<bool> TriggerBroadcast { get; private set; }

        /// <summary>
        /// States if an update has been received
        /// </summary>
        public GenericProperty<bool> UpdateReceived { get; private set; }

        /// <summary>
        /// States if the COV should be sent.
        /// </summary>
        protected virtual bool IsCOVEnabled => false;

        /// <summary>
        /// State if the resource event detection has been enabled or not.
        /// </summary>
        public bool IsEventDetectionEnabled
        {
            get
            {
                // Null when no standard object is attached or it lacks EVENT_DETECTION_ENABLE;
                // either case reads as disabled rather than throwing.
                var eventDetectionEnable = StandardObject?.Properties.GetPropertyFromIdentifier(Braretix.Network.Data.Bacnet.PropertyIdentifier.EventDetectionEnable);

                return eventDetectionEnable     != null &&
                       (bool)eventDetectionEnable.Value;
            }
        }

        /// <summary>
        /// Actual effective value of the resource.
        /// </summary>
        public float? ActualEffectiveValue
        {
            get
            {
                return m_ActualEffectiveValue;
            }
            private set
            {
                // Captured before the field is overwritten so OnCOVTriggering can compare the old
                // value with the new one.
                var previousEffectiveValue = m_ActualEffectiveValue;
                m_ActualEffectiveValue = value;

                // Outputs and alarm are re-evaluated before external EffectiveValueChanged
                // subscribers run, so handlers see up-to-date status flags.
                this.OnEffectiveValueChanged();

                this.EffectiveValueChanged?.Invoke(this, new EventArgs());

                // Only while the window between CovMinSendTime and CovMaxSendTime is open; a
                // change earlier than CovMinSendTime does not cut the wait short and is sent when
                // the minimum delay ends.
                if(m_COVWindowOpen == true &&
                   this.OnCOVTriggering(previousEffectiveValue) == true)
                {
                    // Cancelling the pending wait makes WaitForCOVAsync send the COV at once
                    // through its cancellation path.
                    m_COVTokenSource?.Cancel();
                }
            }
        }

        /// <summary>
        /// The alarm monitoring object.
        /// </summary>
        public IAlarm Alarm { get; private set; }

        /// <summary>
        /// Gets this resource as a standard BACnet resource.
        /// </summary>
        public BaseBacnetStandardResource BacnetResource
        {
            get
            {
                return this;
            }
        }

        #endregion Properties

        #region Class Methods

        #region Constructors

        /// <summary>
        /// Ctor
        /// </summary>
        /// <param name="manager">The resource manager.</param>
        public BaseBacnetStandardResource(ResourceManager manager)
            : base(manager)
        {

        }

        #endregion

        #region Overrides of BacnetObjectResource

        /// <inheritDoc/>
        protected override void InitializeProperties()
        {
            base.InitializeProperties();

            this.BroadcastMode = new GenericProperty<string>(this, nameof(BroadcastMode));
            this.AddProperty(this.BroadcastMode);

            this.CovMinSendTime = new GenericProperty<int>(this, nameof(CovMinSendTime));
            this.AddProperty(this.CovMinSendTime);

            this.CovMaxSendTime = new GenericProperty<int>(this, nameof(CovMaxSendTime));
            this.AddProperty(this.CovMaxSendTime);

            this.ForceCov = new GenericProperty<bool>(this, nameof(ForceCov));
            this.AddProperty(this.ForceCov);

            this.TriggerBroadcast = new GenericProperty<bool>(this, nameof(TriggerBroadcast));
            this.AddProperty(this.TriggerBroadcast);

            this.UpdateReceived = new GenericProperty<bool>(this, nameof(UpdateReceived));
            this.AddProperty(this.UpdateReceived);

            this.TimeDelayNormal = new GenericProperty<int>(this, nameof(TimeDelayNormal));
            this.AddProperty(this.TimeDelayNormal);

            this.OffNormalText = new GenericProperty<string>(this, nameof(OffNormalText));
            this.AddProperty(this.OffNormalText);

            this.FaultText = new GenericProperty<string>(this, nameof(FaultText));
            this.AddProperty(this.FaultText);

            this.NormalText = new GenericProperty<string>(this, nameof(NormalText));
            this.AddProperty(this.NormalText);

            // Trace only; the flag is set on every priority write and cleared by
            // GetUpdateReceived.
            this.UpdateReceived.ValueChanged += (_, e) =>
            {
                if (UpdateReceived.Value == true)
                {
                    LoggingProvider.Bacnet.Trace($"UpdateReceived is SET on {this.BacnetObjectIdentifier}");
                }
                else
                {
                    LoggingProvider.Bacnet.Trace($"UpdateReceived reset on {this.BacnetObjectIdentifier}");
                }
            };
        }

        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);

            // Alarm and COV wait are torn down before reconfiguration; OnResourceConfigured builds
            // them again from the new settings.
            this.CleanAlarm();
            this.CleanCOV();
        }

        protected override void OnResourceConfigured()
        {
            base.OnResourceConfigured();

            // The alarm must exist before ActualEffectiveValue is assigned, because the setter
            // calls EvaluateOutputs, which dereferences Alarm.
            this.SetupAlarm();
            this.OnAlarmSetup();

            // Seeds the effective value from memory, which also runs a first alarm evaluation.
            this.ActualEffectiveValue = this.ReadMemoryElementValue(this.MemoryElementResourceValue);

            this.EvaluateOutputs();

            // Started last so the first COV wait uses the freshly configured min and max send
            // times.
            this.MonitorCOV();
        }

        /// <inheritDoc/>
        protected override void SetupBacnetProperties()
        {
            // PRESENT_VALUE is read live from memory on each request, not from the cached
            // ActualEffectiveValue.
            this.ValuesFromResourceMapping[PropertyIdentifier.PresentValue] = (int _) =>
            {
                return this.ReadMemoryElementValue(this.MemoryElementResourceValue);
            };

            if (this.StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.OutOfService) is GenericBacnetProperty<bool> outOfService)
            {
                outOfService.ValueChanged += (_, __) =>
                {
                    // Keeps the OutOfService status flag and InService in step with the BACnet
                    // property whenever it is written.
                    this.UpdateStatusFlag(new EventhangedEventArgs(outOfService.Value), Braretix.Network.Data.Bacnet.StatusFlags.OutOfService);
                    this.InService = !outOfService.Value;
                };
            }
        }

        protected sealed override void OnPriorityValueChanged(int priority)
        {
            // Set on every priority write, even when the effective value does not change.
            this.UpdateReceived.Value = true;

            // Skipping the setter when the value is unchanged avoids a redundant alarm evaluation,
            // event and early COV.
            if (this.ActualEffectiveValue == this.ReadMemoryElementValue(this.MemoryElementResourceValue))
            {
                return;
            }

            this.ActualEffectiveValue = this.ReadMemoryElementValue(this.MemoryElementResourceValue);
        }

        protected virtual void OnEffectiveValueChanged()
        {
            this.EvaluateOutputs();
        }

        protected virtual void EvaluateOutputs()
        {
            // Throws if called while Alarm is null, i.e. between CleanAlarm and SetupAlarm.
            this.Alarm.Evaluate(this.ActualEffectiveValue);
        }

        #endregion

        #region Abstract definitions

        /// <summary>
        /// Gets StatusFlags for a concrete implementation of a Device, Binary ou Analog Resource
        /// </summary>
        protected abstract BitString<StatusFlags> StatusFlags
        {
            get;
        }

        /// <summary>
        /// Gets TrendLogRecordType for a concrete implementation of a Device, Binary ou Analog Resource
        /// </summary>
        protected abstract TrendLogRecordType TrendLogRecordType
        {
            get;
        }

        #endregion

        #endregion

        #region Alarm

        private void SetupAlarm()
        {
            this.Alarm = this.CreateAlarmObject();
            // Alarm transitions drive the InAlarm status flag.
            this.Alarm.AlarmChangedEventHandler += this.Alarm_AlarmChangedEventHandler;
        }

        /// <summary>
        /// Called when the alarm object has been set.
        /// </summary>
        protected virtual void OnAlarmSetup()
        {

        }

        /// <summary>
        /// Creates the alarm object.
        /// </summary>
        /// <returns></returns>
        protected abstract IAlarm CreateAlarmObject();

        private void Alarm_AlarmChangedEventHandler(object sender, EventhangedEventArgs args)
        {
            this.UpdateStatusFlag(args, Braretix.Network.Data.Bacnet.StatusFlags.InAlarm);
        }

        /// <summary>
        /// Updates a specific flag in the object status flags.
        /// </summary>
        /// <param name="args">The event arguments.</param>
        /// <param name="flag">The flag to update.</param>
        protected void UpdateStatusFlag(EventhangedEventArgs args, StatusFlags flag)
        {
            // Add and Remove only act on a real transition, so repeated notifications log and
            // change nothing.
            if(args.IsOn == true &&
               this.StatusFlags.Contains(flag) == false)
            {
                LoggingProvider.Bacnet.Debug($"{BacnetObjectIdentifier} {flag}_ON");
                
                this.StatusFlags.Add(flag);
            }
            else if(args.IsOn == false &&
                    this.StatusFlags.Contains(flag) == true)
            {
                LoggingProvider.Bacnet.Debug($"{BacnetObjectIdentifier} {flag}_OFF");
                
                this.StatusFlags.Remove(flag);
            }
        }

        /// <summary>
        /// Cleans the alarm object before configuring it again.
        /// </summary>
        protected virtual void CleanAlarm()
        {
            if (this.Alarm != null)
            {
                // Unsubscribed before Dispose so a disposed alarm cannot still raise into this
                // resource.
                this.Alarm.AlarmChangedEventHandler -= this.Alarm_AlarmChangedEventHandler;

                this.Alarm.Dispose();
                this.Alarm = null;
            }
        }

        /// <summary>
        /// returns 1 if an update has been requested, else returns 0
        /// </summary>
        /// <returns></returns>
        protected float GetUpdateReceived()
        {
            // Read-and-clear: true gives 1, false gives 0, and the flag is reset so each update is
            // reported once.
            var result = Convert.ToSingle(this.UpdateReceived.Value);

            this.UpdateReceived.Value = false;

            return result;
        }

        /// <summary>
        /// Gets the current trend log record snapshot for this resource.
        /// </summary>
        /// <returns></returns>
        public TrendLogRecord GetTrendLogSnapshot()
        {
            TrendLogRecord result = new TrendLogRecord()
            {
                RecordType = this.TrendLogRecordType,
                TimeStamp = System.DateTime.Now.ToUniversalTime(),
                Value = this.ActualEffectiveValue.Value,
                StatusFlags = this.StatusFlags.ToList()
            };

            return result;
        }

        public abstract float ReadMemoryElementValue(int memoryElementType);
        public abstract void WriteMemoryElementValue(int memoryElementType, float value);
        protected abstract int MemoryElementResourceValue
        {
            get;
        }

        #endregion

        #region Base overrides

        protected override void OnDeleted()
        {
            base.OnDeleted();

            // Alarm is released before the resource's stored records are deleted by object
            // identifier.
            this.CleanAlarm();

            using (DatabaseService.DeviceEmulatorContext context = new DatabaseService.DeviceEmulatorContext())
            {
                context.DeleteByOID(this.BacnetObjectIdentifier);
            }
        }

        #endregion

        #region COV

        /// <summary>
        /// Determines if the resource should wait to trigger a COV/Broadcast or if the change should
        /// be fired immediately.
        /// </summary>
        /// <param name="oldEffectiveValue">The old effective value.</param>
        /// <returns>True to wait for a COV, false to send it immediately.</returns>
        protected virtual bool OnCOVTriggering(float? oldEffectiveValue)
        {
            // Default true: any value change inside the open window ends the wait and sends a COV;
            // overrides can return false to keep waiting.
            return true;
        }

        /// <summary>
        /// Cancellation source of the task waiting for a COV.
        /// </summary>
        private CancellationTokenSource m_COVTokenSource = new CancellationTokenSource();

        /// <summary>
        /// The  task waiting for a new COV sequence to be triggered.
        /// </summary>
        private async Task WaitForCOVAsync()
        {
            try
            {
                // First phase: no COV can be sent before CovMinSendTime seconds; the window opens
                // only after it.
                await Task.Delay(this.CovMinSendTime.Value * 1000, m_COVTokenSource.Token);
                m_COVWindowOpen = true;

                // Max not above min means there is no forced periodic send; the task waits until a
                // value change cancels it.
                if (this.CovMaxSendTime.Value <= this.CovMinSendTime.Value)
                {
                    LoggingProvider.Bacnet.Trace($"Waiting undefinitely for COV to occur on resource {this.BacnetObjectIdentifier}, Min={this.CovMinSendTime.Value} Max={this.CovMaxSendTime.Value}");
                    await Task.Delay(Timeout.Infinite, m_COVTokenSource.Token);
                }
                else
                {
                    // Remaining wait after the minimum, e.g. min 5 and max 30 gives 25 more
                    // seconds, so a COV is forced at most 30 s after the last one.
                    var maxWaitTime = this.CovMaxSendTime.Value - this.CovMinSendTime.Value;
                    LoggingProvider.Bacnet.Trace($"Waiting {maxWaitTime} for COV to occur on resource {this.BacnetObjectIdentifier}");
                    await Task.Delay(maxWaitTime * 1000, m_COVTokenSource.Token);
                }

                LoggingProvider.Bacnet.Debug($"** COV FORCED ** The COV has been forced since it reached the maximum {this.CovMaxSendTime} on resource {this.BacnetObjectIdentifier}");

                // Max time reached without a change: a COV is sent anyway.
                this.TriggerCOV();
            }
            catch (TaskCanceledException)
            {
                LoggingProvider.Bacnet.Debug($"** COV CANCELLED ** The wait for COV has been cancelled on resource {this.BacnetObjectIdentifier}");

                // Cancellation here means a value change, so the COV is sent; CleanCOV also
                // cancels, but TriggerCOV then stops because the resource is being reconfigured.
                this.TriggerCOV();
            }
            catch (Exception x)
            {
                LoggingProvider.Bacnet.Error($"An error occured while handling COV on resource {this.BacnetObjectIdentifier}", x);
            }
            finally
            {
                // The window is always closed when the wait ends, whatever the outcome.
                m_COVWindowOpen = false;
            }
        }

        /// <summary>
        /// Triggers the COV.
        /// </summary>
        private void TriggerCOV()
        {
            // No COV is sent or rescheduled while the resource is not configured, which ends the
            // cycle during reconfiguration.
            if(this.IsConfigured == false)
            {
                return;
            }

            COVTriggered?.Invoke(this, new EventArgs());

            // Each sent COV starts the next min/max wait cycle.
            this.MonitorCOV();
        }

        private void MonitorCOV()
        {
            if(this.IsCOVEnabled == false)
            {
                return;
            }

            // The previous source belongs to a finished wait and is replaced so the new wait has
            // an uncancelled token.
            m_COVTokenSource?.Dispose();
            m_COVTokenSource = new CancellationTokenSource();

            Task.Run(this.WaitForCOVAsync, m_COVTokenSource.Token);
        }

        /// <summary>
        /// Cleans the COV monitoring elements.
        /// </summary>
        private void CleanCOV()
        {
            m_COVWindowOpen = false;

            // Cancelling lets a pending wait finish; the source is then nulled so a late setter
            // call does nothing through the null-conditional.
            m_COVTokenSource?.Cancel();
            m_COVTokenSource?.Dispose();
            m_COVTokenSource = null;
        }

        private bool m_COVWindowOpen;

        #endregion
    }
}
