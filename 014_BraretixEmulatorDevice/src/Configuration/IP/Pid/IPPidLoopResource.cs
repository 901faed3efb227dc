/*
 * Bridges a PID loop to the IP emulator: memory element reads and writes are forwarded to
 * PidLoopEngine by property type, while status flags, reliability and event state come from
 * StandardObject. The resource also builds trend-log snapshots. When IsCOVEnabled allows it, a
 * change-of-value cycle runs on a background task: OnResourceConfigured calls MonitorCOV, which
 * starts WaitForCOVAsync to wait CovMinSendTime seconds, open a window, then wait up to
 * CovMaxSendTime. A change of ActualEffectiveValue inside that window cancels the wait; either
 * way, TriggerCOV raises COVTriggered and re-arms the cycle. m_COVTokenSource and m_COVWindowOpen
 * are the state these steps share, and UpdateConfiguration clears them through CleanCOV.
 */
namespace Braretix.Emulator.Device.Configuration.IP.Pid
{
    using System;
    using System.Threading.Tasks;
    using System.Xml.Linq;
    using ControlEngine.IP;
    using DeviceEmulators;
    using DeviceEmulators.IP;
    using ControlEngine.StackBased;
    using Configuration.Common;
    using Configuration.IP.Extensions;
    using Braretix.Emulator.Device.Model.Services.Bacnet;
    using System.Collections.Generic;
    using Braretix.Network.Data.Bacnet;
    using System.Linq;
    using Braretix.Emulator.Device.Model;
    using System.Threading;
    
    [MemoryElementSupport(IPMemoryElement.LoopAction              ,
                          IPMemoryElement.LoopBias                ,
                          IPMemoryElement.LoopControlledVariable  , 
                          IPMemoryElement.LoopDeadBand            , 
                          IPMemoryElement.LoopDerivativeTime      , 
                          IPMemoryElement.LoopEnable              , 
                          IPMemoryElement.LoopEventState          , 
                          IPMemoryElement.LoopFeadback            , 
                          IPMemoryElement.LoopFlag                , 
                          IPMemoryElement.LoopForceCov            , 
                          IPMemoryElement.LoopIntegralTime        , 
                          IPMemoryElement.LoopManipulatedVariable , 
                          IPMemoryElement.LoopProportionalBand    , 
                          IPMemoryElement.LoopRampTime            , 
                          IPMemoryElement.LoopReliability         , 
                          IPMemoryElement.LoopSaturationHighLimitEnable, 
                          IPMemoryElement.LoopSaturationLowLimitEnable , 
                          IPMemoryElement.LoopSaturationStatus    , 
                          IPMemoryElement.LoopSaturationTime      , 
                          IPMemoryElement.LoopSetpoint            , 
                          IPMemoryElement.LoopValue               , 
                          IPMemoryElement.LoopValueTriggerBroadcast)]
    [IPResourceCharacteristics("Pid")]
    [SupportedEmulator(typeof(IPDeviceEmulator))]
    public class IPPidLoopResource : BasePidLoopResource, IMemoryElementReadableResource, IMemoryElementWritableResource, ITrendable
    {
        /// <summary>
        /// The force-COV flag, kept as written and read back as 0 or 1.
        /// </summary>
        private bool m_ForceCov;

        // MonitorCOV checks this gate. It returns false here, so no COV wait is started unless a
        // derived class overrides it to return true.
        protected virtual bool IsCOVEnabled
        {
            get
            {
                return false;
            }
        }

        // Backing field for ActualEffectiveValue; it is null until OnPriorityValueChanged first
        // assigns it.
        private float? m_ActualEffectiveValue;
        /// <summary>
        /// Sets/gets the effective present value considering all priorities
        /// </summary>
        public float? ActualEffectiveValue
        {
            get
            {
                 return this.m_ActualEffectiveValue;
             }
            // Setting the value while the COV window is open cancels the pending wait, which sends
            // WaitForCOVAsync into its cancellation handler and fires the COV early. Outside the
            // window, during the minimum wait or when no wait runs, the value is only stored.
            // OnCOVTriggering receives the previous value and, in this class, accepts every
            // change; the ?. covers the null source left by CleanCOV.
            private set
            {
                float? oldValue = this.m_ActualEffectiveValue;
                this.m_ActualEffectiveValue = value;

                if (this.m_COVWindowOpen && this.OnCOVTriggering(oldValue))
                {
                    this.m_COVTokenSource?.Cancel();
                }
            }
        }

        // Returns the resource itself typed as BacnetObjectResource, for callers that need the
        // BACnet view of it.
        public BacnetObjectResource AsBacnetResource
        {
            get
            {
                return this;
            }
        }

        // TriggerCOV raises this with empty EventArgs, and only when IsConfigured is true.
        public event EventHandler COVTriggered;
        // MonitorCOV replaces this source before each wait, and CleanCOV cancels, disposes and
        // nulls it. Its token drives both the Task.Run start and the delays inside
        // WaitForCOVAsync.
        private CancellationTokenSource m_COVTokenSource = new CancellationTokenSource();
        // True only between the end of the minimum delay and the end of the wait; both the finally
        // block in WaitForCOVAsync and CleanCOV reset it.
        private bool m_COVWindowOpen;

        public IPPidLoopResource(ResourceManager manager)
            : base(manager)
        {
        }

        /// <summary>
        /// READ MemoryElementValue for this object
        /// </summary>
        /// <param name="memoryElementType"></param>
        /// <returns></returns>
        public float ReadMemoryElementValue(int memoryElementType)
        {
            switch ((IPMemoryElement)memoryElementType)
            {
                case IPMemoryElement.LoopAction:
                    return PidLoopEngine.GetValue(PropertyType.Action);
                case IPMemoryElement.LoopBias:
                    return PidLoopEngine.GetValue(PropertyType.Bias);
                case IPMemoryElement.LoopControlledVariable:
                    return PidLoopEngine.GetValue(PropertyType.ControlledVariableValue);
                case IPMemoryElement.LoopDeadBand:
                    return PidLoopEngine.GetValue(PropertyType.Deadband);
                case IPMemoryElement.LoopDerivativeTime:
                    return PidLoopEngine.GetValue(PropertyType.DerivativeTime);
                case IPMemoryElement.LoopEnable:
                    return PidLoopEngine.GetValue(PropertyType.Enable);
                case IPMemoryElement.LoopEventState:
                    return (float)StandardObject.EventState;
                case IPMemoryElement.LoopFeadback:
                    return PidLoopEngine.GetValue(PropertyType.Feedback);
                case IPMemoryElement.LoopFlag:
                    return Convert.ToSingle(
                        Model.Helper.Instance.GetBitMaskValue<StatusFlags>(StandardObject.StatusFlags));
                case IPMemoryElement.LoopForceCov:
                    return Convert.ToSingle(m_ForceCov);
                case IPMemoryElement.LoopIntegralTime:
                    return PidLoopEngine.GetValue(PropertyType.IntegralTime);
                case IPMemoryElement.LoopManipulatedVariable:

                    return float.NaN;

                case IPMemoryElement.LoopProportionalBand:
                    return PidLoopEngine.GetValue(PropertyType.ProportionalBand);

                case IPMemoryElement.LoopRampTime:
                    return PidLoopEngine.GetValue(PropertyType.RampTime);


                case IPMemoryElement.LoopReliability:
                    return (float)StandardObject.Reliability;

                case IPMemoryElement.LoopSaturationHighLimitEnable:
                    return PidLoopEngine.GetValue(PropertyType.SaturationHighLimitEnable);


                case IPMemoryElement.LoopSaturationLowLimitEnable:
                    return PidLoopEngine.GetValue(PropertyType.SaturationLowLimitEnable);


                case IPMemoryElement.LoopSaturationStatus:
                    return PidLoopEngine.GetValue(PropertyType.SaturationState);


                case IPMemoryElement.LoopSaturationTime:
                    return PidLoopEngine.GetValue(PropertyType.SaturationTime);

                case IPMemoryElement.LoopSetpoint:
                    return PidLoopEngine.GetValue(PropertyType.Setpoint);

                case IPMemoryElement.LoopValue:
                    // Only while InService is true is the engine's present value copied into
                    // StandardObject first. Otherwise, the last stored PresentValue is returned
                    // unchanged.
                    if (this.InService)
                    {
                        //In_Service specifies the value of the Present_Value property shall reflect the process data in the physical world. 
                        //BACnet devices do not continuously update the Present_Value property when In_Service is FALSE. 
                        //With the exception of the system mode transitioning to OPERATIONAL, the device updates the Present_Value once on the transition of Out_Of_Service to TRUE.
                        StandardObject.PresentValue = PidLoopEngine.GetValue(PropertyType.PresentValue);
                    }
                    return StandardObject.PresentValue;

                case IPMemoryElement.LoopValueTriggerBroadcast:
                    return float.NaN;

                default:
                    return float.NaN;
            }
        }

        /// <summary>
        /// WRITE MemoryElementValue for this object
        /// </summary>
        /// <param name="memoryElementType"></param>
        /// <param name="value"></param>
        public void WriteMemoryElementValue(int memoryElementType, float value)
        {
            IPMemoryElement memoryElement = (IPMemoryElement)memoryElementType;

            switch (memoryElement)
            {
                case IPMemoryElement.LoopAction:
                    PidLoopEngine.SetValue(PropertyType.Action, value);
                    break;
                case IPMemoryElement.LoopBias:
                    PidLoopEngine.SetValue(PropertyType.Bias, value);
                    break;
                case IPMemoryElement.LoopControlledVariable:
                    PidLoopEngine.SetValue(PropertyType.ControlledVariableValue, value);
                    break;
                case IPMemoryElement.LoopDeadBand:
                    PidLoopEngine.SetValue(PropertyType.Deadband, value);
                    break;
                case IPMemoryElement.LoopDerivativeTime:
                    PidLoopEngine.SetValue(PropertyType.DerivativeTime, value);
                    break;
                case IPMemoryElement.LoopEnable:
                    PidLoopEngine.SetValue(PropertyType.Enable, value);
                    // Enable, setpoint and present value are the only writes followed by
                    // UpdateReliabilityAndFlags.
                    this.UpdateReliabilityAndFlags();
                    break;
                case IPMemoryElement.LoopFeadback:
                    PidLoopEngine.SetValue(PropertyType.Feedback, value);
                    break;
                case IPMemoryElement.LoopForceCov:
                    // Any non-zero float, NaN included, sets the flag; 0 clears it.
                    m_ForceCov = Convert.ToBoolean(value);
                    break;
                case IPMemoryElement.LoopIntegralTime:
                    PidLoopEngine.SetValue(PropertyType.IntegralTime, value);
                    break;
                case IPMemoryElement.LoopProportionalBand:
                    PidLoopEngine.SetValue(PropertyType.ProportionalBand, value);
                    break;
                case IPMemoryElement.LoopRampTime:
                    PidLoopEngine.SetValue(PropertyType.RampTime, value);
                    break;
                case IPMemoryElement.LoopSaturationHighLimitEnable:
                    PidLoopEngine.SetValue(PropertyType.SaturationHighLimitEnable, value);
                    break;
                case IPMemoryElement.LoopSaturationLowLimitEnable:
                    PidLoopEngine.SetValue(PropertyType.SaturationLowLimitEnable, value);
                    break;
                case IPMemoryElement.LoopSaturationStatus:
                    PidLoopEngine.SetValue(PropertyType.SaturationState, value);
                    break;
                case IPMemoryElement.LoopSaturationTime:
                    PidLoopEngine.SetValue(PropertyType.SaturationTime, value);
                    break;
                case IPMemoryElement.LoopSetpoint:
                    PidLoopEngine.SetValue(PropertyType.Setpoint, value);
                    this.UpdateReliabilityAndFlags();
                    break;
                case IPMemoryElement.LoopValue:
                    PidLoopEngine.SetValue(PropertyType.PresentValue, value);
                    this.UpdateReliabilityAndFlags();
                    break;
                case IPMemoryElement.LoopValueTriggerBroadcast:
                    break;

                case IPMemoryElement.LoopManipulatedVariable:
                case IPMemoryElement.LoopFlag:
                    break;
                default:
                    throw new InvalidOperationException("Invalid write request for object PidLoop, element=" + ((IPMemoryElement)memoryElementType).ToString());
            }

        }

        /// <summary>
        /// Configure second chance Instance of BacnetTrendlog related to the standard resource
        /// </summary>
        public void ConfigureSecondChance()
        {
            this.ConfigureTrendLog();
        }

        /// <summary>
        /// Creates a <see cref="TrendLogRecord"/> instance giving a snapshot of the state of this resource.
        /// </summary>
        public TrendLogRecord GetTrendLogSnapshot()
        {
            // The timestamp is taken in UTC, and the value falls back to NaN while
            // ActualEffectiveValue is null. The status flags are the StatusFlags property's bit
            // string turned into a list, and the cast requires that property to hold a
            // BitString<StatusFlags>.
            return new TrendLogRecord
            {
                RecordType = Network.Data.Bacnet.TrendLogRecordType.RealValue,
                TimeStamp = System.DateTime.Now.ToUniversalTime(),
                Value = this.ActualEffectiveValue.GetValueOrDefault(Single.NaN),
                StatusFlags = ((Network.Data.Bacnet.BitString<Network.Data.Bacnet.StatusFlags>)this.StandardObject.Properties.GetPropertyFromIdentifier(Network.Data.Bacnet.PropertyIdentifier.StatusFlags).Value).ToList()
            };
        }

        // Hook that decides whether a changed effective value should end the COV wait, given the
        // previous value. Here it returns true, so any assignment inside the open window cancels
        // the wait.
        protected virtual Boolean OnCOVTriggering(Single? oldEffectiveValue)
        {
            return true;
        }

        // For example, with CovMinSendTime 5 and CovMaxSendTime 30, the window opens after 5 s and
        // stays open 25 s. If no value change cancels it, COV is forced at 30 s. If max is not
        // greater than min, the second delay is infinite and only cancellation ends it.
        private async Task WaitForCOVAsync()
        {
            try
            {
                // Send times are in seconds and Task.Delay takes milliseconds, hence the factor of
                // 1000. A cancellation during this first delay, before the window opens, still
                // goes to the cancellation handler below.
                await Task.Delay(this.CovMinSendTime.Value * 1000, this.m_COVTokenSource.Token);
                this.m_COVWindowOpen = true;

                if (this.CovMaxSendTime.Value <= this.CovMinSendTime.Value)
                {
                    // Just a defensive test, but could never really happen since it's really meant
                    // to wait undefinitely unless aborted. This follows the logic of the reference BACnet
                    // simulator so we just follow that logic and assume max of -1 is undefinitely.
                    LoggingProvider.Bacnet.Trace($"Waiting undefinitely for COV to occur on resource {this.BacnetObjectIdentifier}, Min={this.CovMinSendTime.Value} Max={this.CovMaxSendTime.Value}");

                    await Task.Delay(Timeout.Infinite, this.m_COVTokenSource.Token);
                }
                else
                {
                    // The remaining time is measured from the end of the minimum wait, not from
                    // the start.
                    Int32 timeLeft = this.CovMaxSendTime.Value - this.CovMinSendTime.Value;

                    LoggingProvider.Bacnet.Trace($"Waiting {timeLeft} for COV to occur on resource {this.BacnetObjectIdentifier}");

                    await Task.Delay(timeLeft * 1000, this.m_COVTokenSource.Token);
                }

                LoggingProvider.Bacnet.Debug($"** COV FORCED ** The COV has been forced since it reached the maximum {this.CovMaxSendTime} on resource {this.BacnetObjectIdentifier}");

                // No matter if we time out on min or max since COV will be forced, trigger COV.
                this.TriggerCOV();
            }
            catch (TaskCanceledException)
            {
                LoggingProvider.Bacnet.Debug($"** COV CANCELLED ** The wait for COV has been cancelled on resource {this.BacnetObjectIdentifier}");

                // Cancellation counts as a COV event: both a value change in the window and a
                // CleanCOV call end up here and call TriggerCOV.
                this.TriggerCOV();
            }
            catch (Exception ex)
            {
                // Any other failure, such as a negative delay from the send-time values, is only
                // logged. TriggerCOV is not called, so the cycle is not re-armed.
                LoggingProvider.Bacnet.Error($"An error occured while handling COV on resource {this.BacnetObjectIdentifier}", ex);
            }
            finally
            {
                // Close
                this.m_COVWindowOpen = false;
            }
        }

        // This check skips both the event and the re-arm, so monitoring stays stopped until
        // MonitorCOV is called again, for example from OnResourceConfigured.
        private void TriggerCOV()
        {
            // If resource doesn't seems fully configured ignore the COV since we haven't sent the initial COV.
            if (!IsConfigured)
                return;

            if (this.COVTriggered != null)
            {
                this.COVTriggered(this, new EventArgs());
            }

            // Re-arming here makes the COV wait a repeating cycle: each trigger starts a fresh
            // min/max wait.
            this.MonitorCOV();
        }

        private void MonitorCOV()
        {
            // If properties removed stop monitoring
            if (!IsCOVEnabled)
                return;

            // The previous source is disposed and replaced before the task starts, so the new wait
            // and the ActualEffectiveValue setter both use the new token.
            m_COVTokenSource?.Dispose();
            m_COVTokenSource = new CancellationTokenSource();

            Task.Run(WaitForCOVAsync, this.m_COVTokenSource.Token);
        }

        // Stops any running wait and leaves no token source; the ?. operators turn the cancel and
        // dispose steps into no-ops when no source exists.
        private void CleanCOV()
        {
            this.m_COVWindowOpen = false;
            this.m_COVTokenSource?.Cancel();
            this.m_COVTokenSource?.Dispose();
            this.m_COVTokenSource = null;
        }

        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);

            // The base configuration update runs first, then the COV state is cleared so no wait
            // based on the old send times remains. A new wait only starts through MonitorCOV.
            this.CleanCOV();
        }

        protected override void OnResourceConfigured()
        {
            base.OnResourceConfigured();

            // The base handling has finished before the COV wait is armed.
            this.MonitorCOV();
        }


        /// <summary>
        /// On new HighestEffective value from priority array.
        /// </summary>
        /// <param name="priority"></param>
        protected sealed override void OnPriorityValueChanged(Int32 priority)
        {
            Single? effectiveValue = ActualEffectiveValue;

            // The cached effective value is compared with a fresh read of element 49 and is
            // assigned only when they differ, so the setter and its possible COV cancellation run
            // only on a change. Lifted float equality treats NaN as unequal to itself, so a NaN
            // read is assigned every time, and a null cached value never matches.
            if (effectiveValue == ReadMemoryElementValue(49))
            {
                return;
            }

            // Element 49 is read a second time for the assignment instead of reusing the first
            // result.
            ActualEffectiveValue = ReadMemoryElementValue(49);

        }
    }
}
