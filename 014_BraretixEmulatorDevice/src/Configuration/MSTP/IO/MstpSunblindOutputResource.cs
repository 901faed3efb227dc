/*
 * Presents a sunblind output to the MSTP emulator as numeric memory elements by mapping each MSTP
 * element onto a generic element of the BACnet output base class. Reads of rotation and flag both
 * return the base present value. Function, priority override, rotation feedback and translation
 * read from their base counterparts. Writes to rotation or flag are only latched in a field, and
 * the latched value reaches the present value when a force-execute property write arrives through
 * OnWritingProperty. A latch write must therefore come before the force execute for it to have any
 * effect, while priority override and feedback writes go straight to the base.
 */
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.Model;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Network.Data.Bacnet;
using System;

namespace Braretix.Emulator.Device.Configuration.MSTP.IO
{
    [MemoryElementSupport(
        BacnetMstpMemoryElement.SunblindOutputRuntime, BacnetMstpMemoryElement.SunblindOutputFunction, BacnetMstpMemoryElement.SunblindOutputFlag,
        BacnetMstpMemoryElement.SunblindOutputPriorityOverride, BacnetMstpMemoryElement.SunblindOutputEventState, BacnetMstpMemoryElement.SunblindOutputReliability,
        BacnetMstpMemoryElement.SunblindOutputForceExecute, BacnetMstpMemoryElement.SunblindOutputRotation, BacnetMstpMemoryElement.SunblindOutputRotationFeedback,
        BacnetMstpMemoryElement.SunblindOutputTranslation, BacnetMstpMemoryElement.SunblindOutputTranslationFeedback
    )]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    [MstpResourceCharacteristics("SunblindOutput")]
    public class MstpSunblindOutputResource : BaseBacnetOutputResource
    {
        /// <summary>
        /// Last value written to the rotation or flag element, boxed as a float. It stays null
        /// until such a write happens and is passed unchanged as the present value on force
        /// execute, so a force execute before any latch write passes null.
        /// </summary>
        private object m_LatchedValue = null;

        protected override int MemoryElementResourceValue
        {
            get
            {
                return (int)BacnetMstpObject.SunblindOutput;
            }
        }

        public MstpSunblindOutputResource(ResourceManager manager) : base(manager)
        {
        }

        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch (memoryElementType)
            {
                // Rotation and flag are two views of the same base present value, so once a
                // latched write has been applied, reading either one gives the same number.
                case (int)BacnetMstpMemoryElement.SunblindOutputRotation:
                case (int)BacnetMstpMemoryElement.SunblindOutputFlag:
                    return base.ReadMemoryElementValue((int)BaseBacnetOutputResource.MemoryElement.PresentValue);
                case (int)BacnetMstpMemoryElement.SunblindOutputFunction:
                    return base.ReadMemoryElementValue((int)BaseBacnetOutputResource.MemoryElement.Action);
                case (int)BacnetMstpMemoryElement.SunblindOutputPriorityOverride:
                    return base.ReadMemoryElementValue((int)BaseBacnetOutputResource.MemoryElement.PriorityOverride);
                case (int)BacnetMstpMemoryElement.SunblindOutputRotationFeedback:
                    return base.ReadMemoryElementValue((int)BaseBacnetOutputResource.MemoryElement.Feedback);
                case (int)BacnetMstpMemoryElement.SunblindOutputTranslation:
                    return base.ReadMemoryElementValue((int)BaseBacnetOutputResource.MemoryElement.Translation);
                // Every other element reads as NaN, including event state, reliability, force
                // execute and translation feedback.
                default:
                    return float.NaN;
            }
        }

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch (memoryElementType)
            {
                // The value is held back instead of forwarded, so reading rotation right after
                // this write still returns the old present value until a force execute applies it.
                case (int)BacnetMstpMemoryElement.SunblindOutputRotation:
                case (int)BacnetMstpMemoryElement.SunblindOutputFlag:
                    m_LatchedValue = value; // No translation
                    break;
                #region Writes
                case (int)BacnetMstpMemoryElement.SunblindOutputPriorityOverride:
                    base.WriteMemoryElementValue((int)BaseBacnetOutputResource.MemoryElement.PriorityOverride, value);
                    break;

                case (int)BacnetMstpMemoryElement.SunblindOutputRotationFeedback:
                    base.WriteMemoryElementValue((int)BaseBacnetOutputResource.MemoryElement.Feedback, value);
                    break;
                #endregion
                // Unsupported writes are only traced and then ignored, so the caller gets no
                // exception here, unlike the analog and binary value resources, which throw.
                default:
                    LoggingProvider.Bacnet.Trace(string.Format("** WARNING ** MemoryElement {0} is not supported in emulator context on Sunblind Output Resource {1}",
                                                        memoryElementType, BacnetObjectIdentifier));
                    break;
            }
        }

        /// <summary>
        /// True only for the rotation element and its feedback.
        /// </summary>
        internal static bool IsRotationRelated(BacnetMstpMemoryElement memoryElement)
        {
            return memoryElement == BacnetMstpMemoryElement.SunblindOutputRotation || memoryElement == BacnetMstpMemoryElement.SunblindOutputRotationFeedback;
        }

        /// <summary>
        /// True only for the translation element and its feedback.
        /// </summary>
        internal static bool IsTranslationRelated(BacnetMstpMemoryElement memoryElement)
        {
            return memoryElement == BacnetMstpMemoryElement.SunblindOutputTranslation || memoryElement == BacnetMstpMemoryElement.SunblindOutputTranslationFeedback;
        }

        public override bool OnWritingProperty(int memoryElementType, int index, object valueToSet, int priority)
        {
            if (memoryElementType == (int)BacnetMstpMemoryElement.SunblindOutputForceExecute)
            {
                // Applies the latched value, not valueToSet, to the present value at the incoming
                // priority with index -1.
                WriteProperty(PropertyIdentifier.PresentValue, -1, priority, m_LatchedValue);
                // Returns false without calling the base; every other element is passed to the
                // base handling.
                return false;
            }
            return base.OnWritingProperty(memoryElementType, index, valueToSet, priority);
        }
    }
}
