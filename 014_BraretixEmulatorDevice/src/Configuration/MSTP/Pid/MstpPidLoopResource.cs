/*
 * Connects a PID loop to the MSTP emulator's float memory elements, routing most elements one to
 * one onto PidLoopEngine property types for both reads and writes. Event state, reliability and
 * status flags are read from StandardObject, and the force-COV flag is stored only in this class.
 * Reading the loop value copies the engine's present value into StandardObject while the loop is
 * in service. Writing enable, setpoint or value calls UpdateReliabilityAndFlags after the engine
 * has the new number. Flag and manipulated variable writes are ignored, unknown writes throw
 * InvalidOperationException, and unknown reads return NaN.
 */
using System;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.Model;
using Braretix.Emulator.Device.DeviceEmulators;

namespace Braretix.Emulator.Device.Configuration.MSTP.Pid
{
    /// <summary>
    /// See <seealso cref="BasePidLoopResource"/>.<para/>
    /// Represents a PidLoopResource for the MSTP middleware.
    /// </summary>
    [MemoryElementSupport(BacnetMstpMemoryElement.LoopAction, BacnetMstpMemoryElement.LoopBias, BacnetMstpMemoryElement.LoopControlledVariable,
                         BacnetMstpMemoryElement.LoopDeadBand, BacnetMstpMemoryElement.LoopDerivativeTime, BacnetMstpMemoryElement.LoopEnable,
                         BacnetMstpMemoryElement.LoopEventState, BacnetMstpMemoryElement.LoopFeadback, BacnetMstpMemoryElement.LoopFlag,
                         BacnetMstpMemoryElement.LoopForceCov, BacnetMstpMemoryElement.LoopIntegralTime, BacnetMstpMemoryElement.LoopManipulatedVariable,
                         BacnetMstpMemoryElement.LoopProportionalBand, BacnetMstpMemoryElement.LoopRampTime, BacnetMstpMemoryElement.LoopReliability,
                         BacnetMstpMemoryElement.LoopSaturationHighLimitEnable, BacnetMstpMemoryElement.LoopSaturationLowLimitEnable,
                         BacnetMstpMemoryElement.LoopSaturationStatus, BacnetMstpMemoryElement.LoopSaturationTime, BacnetMstpMemoryElement.LoopSetpoint,
                         BacnetMstpMemoryElement.LoopValue)]
    [MstpResourceCharacteristics("PidLoop")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    public class MstpPidLoopResource : BasePidLoopResource, IMemoryElementReadableResource, IMemoryElementWritableResource
    {
        /// <summary>
        /// The force-COV flag, kept as written and read back as 0 or 1.
        /// </summary>
        private bool m_ForceCov;

        /// <summary>
        /// Only passes the manager to the base; the PID engine and the standard object used below
        /// are inherited.
        /// </summary>
        public MstpPidLoopResource(ResourceManager manager) : base(manager)
        {

        }

        /// <summary>
        /// Each case either asks PidLoopEngine for one property or reads StandardObject, and enums
        /// and booleans are returned as their numeric codes.
        /// </summary>
        public float ReadMemoryElementValue(int memoryElementType)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.LoopAction:
                    return PidLoopEngine.GetValue(PropertyType.Action);
                case BacnetMstpMemoryElement.LoopBias:
                    return PidLoopEngine.GetValue(PropertyType.Bias);
                case BacnetMstpMemoryElement.LoopControlledVariable:
                    return PidLoopEngine.GetValue(PropertyType.ControlledVariableValue);
                case BacnetMstpMemoryElement.LoopDeadBand:
                    return PidLoopEngine.GetValue(PropertyType.Deadband);
                case BacnetMstpMemoryElement.LoopDerivativeTime:
                    return PidLoopEngine.GetValue(PropertyType.DerivativeTime);
                case BacnetMstpMemoryElement.LoopEnable:
                    return PidLoopEngine.GetValue(PropertyType.Enable);
                case BacnetMstpMemoryElement.LoopEventState:
                    // Integer event state code, or Normal when StandardObject is null.
                    return (int)(StandardObject?.EventState ?? Network.Data.Bacnet.EventState.Normal);
                case BacnetMstpMemoryElement.LoopFeadback:
                    return PidLoopEngine.GetValue(PropertyType.Feedback);
                case BacnetMstpMemoryElement.LoopFlag:
                    // Packs the status flags bit string into one integer bitmask. Unlike event
                    // state and reliability, this case has no null fallback for StandardObject.
                    return Convert.ToSingle(Helper.Instance.GetBitMaskValue(StandardObject.StatusFlags));
                case BacnetMstpMemoryElement.LoopForceCov:
                    return Convert.ToSingle(m_ForceCov);
                case BacnetMstpMemoryElement.LoopIntegralTime:
                    return PidLoopEngine.GetValue(PropertyType.IntegralTime);
                case BacnetMstpMemoryElement.LoopManipulatedVariable:
                    // It should not be possible to retrieve it from the memory element
                    return float.NaN;
                case BacnetMstpMemoryElement.LoopProportionalBand:
                    return PidLoopEngine.GetValue(PropertyType.ProportionalBand);
                case BacnetMstpMemoryElement.LoopRampTime:
                    return PidLoopEngine.GetValue(PropertyType.RampTime);
                case BacnetMstpMemoryElement.LoopReliability:
                    // Integer reliability code, or NoFaultDetected when StandardObject is null.
                    return (int)(StandardObject?.Reliability ?? Network.Data.Bacnet.Reliability.NoFaultDetected);
                case BacnetMstpMemoryElement.LoopSaturationHighLimitEnable:
                    return PidLoopEngine.GetValue(PropertyType.SaturationHighLimitEnable);
                case BacnetMstpMemoryElement.LoopSaturationLowLimitEnable:
                    return PidLoopEngine.GetValue(PropertyType.SaturationLowLimitEnable);
                case BacnetMstpMemoryElement.LoopSaturationStatus:
                    return PidLoopEngine.GetValue(PropertyType.SaturationState);
                case BacnetMstpMemoryElement.LoopSaturationTime:
                    return PidLoopEngine.GetValue(PropertyType.SaturationTime);
                case BacnetMstpMemoryElement.LoopSetpoint:
                    return PidLoopEngine.GetValue(PropertyType.Setpoint);
                case BacnetMstpMemoryElement.LoopValue:
                    // While in service, the engine's present value is copied into StandardObject
                    // first, so the returned number and the stored property stay equal; out of
                    // service, the stored present value is returned unchanged.
                    if (InService)
                    {
                        StandardObject.PresentValue = PidLoopEngine.GetValue(PropertyType.PresentValue);
                    }
                    return StandardObject.PresentValue;
                default:
                    // Elements outside the switch read as NaN instead of throwing.
                    return float.NaN;
            }
        }

        /// <summary>
        /// Mirrors the read mapping: each engine-backed element is passed to PidLoopEngine.SetValue
        /// with the same property type it is read from, so a write followed by a read of that
        /// element goes through one engine property.
        /// </summary>
        public void WriteMemoryElementValue(int memoryElementType, float value)
        {
            var memoryElement = (BacnetMstpMemoryElement)memoryElementType;

            switch (memoryElement)
            {
                case BacnetMstpMemoryElement.LoopAction:
                    PidLoopEngine.SetValue(PropertyType.Action, value);
                    break;
                case BacnetMstpMemoryElement.LoopBias:
                    PidLoopEngine.SetValue(PropertyType.Bias, value);
                    break;
                case BacnetMstpMemoryElement.LoopControlledVariable:
                    PidLoopEngine.SetValue(PropertyType.ControlledVariableValue, value);
                    break;
                case BacnetMstpMemoryElement.LoopDeadBand:
                    PidLoopEngine.SetValue(PropertyType.Deadband, value);
                    break;
                case BacnetMstpMemoryElement.LoopDerivativeTime:
                    PidLoopEngine.SetValue(PropertyType.DerivativeTime, value);
                    break;
                // Enable, setpoint and value are the writes that refresh reliability and flags,
                // and the engine is updated first so that the refresh sees the new value.
                case BacnetMstpMemoryElement.LoopEnable:
                    PidLoopEngine.SetValue(PropertyType.Enable, value);
                    UpdateReliabilityAndFlags();
                    break;
                case BacnetMstpMemoryElement.LoopFeadback:
                    PidLoopEngine.SetValue(PropertyType.Feedback, value);
                    break;
                case BacnetMstpMemoryElement.LoopForceCov:
                    // Convert.ToBoolean treats any nonzero float as true, NaN included, so 0.5 is
                    // stored as true and read back as 1.
                    m_ForceCov = Convert.ToBoolean(value);
                    break;
                case BacnetMstpMemoryElement.LoopIntegralTime:
                    PidLoopEngine.SetValue(PropertyType.IntegralTime, value);
                    break;
                case BacnetMstpMemoryElement.LoopProportionalBand:
                    PidLoopEngine.SetValue(PropertyType.ProportionalBand, value);
                    break;
                case BacnetMstpMemoryElement.LoopRampTime:
                    PidLoopEngine.SetValue(PropertyType.RampTime, value);
                    break;
                case BacnetMstpMemoryElement.LoopSaturationHighLimitEnable:
                    PidLoopEngine.SetValue(PropertyType.SaturationHighLimitEnable, value);
                    break;
                case BacnetMstpMemoryElement.LoopSaturationLowLimitEnable:
                    PidLoopEngine.SetValue(PropertyType.SaturationLowLimitEnable, value);
                    break;
                case BacnetMstpMemoryElement.LoopSaturationStatus:
                    // The saturation state can be written as well as read, and the write goes
                    // straight to the engine.
                    PidLoopEngine.SetValue(PropertyType.SaturationState, value);
                    break;
                case BacnetMstpMemoryElement.LoopSaturationTime:
                    PidLoopEngine.SetValue(PropertyType.SaturationTime, value);
                    break;
                case BacnetMstpMemoryElement.LoopSetpoint:
                    PidLoopEngine.SetValue(PropertyType.Setpoint, value);
                    UpdateReliabilityAndFlags();
                    break;
                case BacnetMstpMemoryElement.LoopValue:
                    // The value goes to the engine, not to StandardObject;
                    // StandardObject.PresentValue catches up on the next read of LoopValue while
                    // the loop is in service.
                    PidLoopEngine.SetValue(PropertyType.PresentValue, value);
                    UpdateReliabilityAndFlags();
                    break;
                // Both elements are accepted and dropped, so writing them raises no exception and
                // changes nothing.
                case BacnetMstpMemoryElement.LoopFlag:                  // We don't write, instead we compute
                case BacnetMstpMemoryElement.LoopManipulatedVariable:   // We don't write, instead we compute
                    break;
                default:
                    // Any element outside the switch throws with the element name in the message,
                    // including event state and reliability, which can still be read.
                    throw new InvalidOperationException("Invalid write request for object PidLoop, element=" + ((BacnetMstpMemoryElement)memoryElementType));
            }
        }
    }
}
