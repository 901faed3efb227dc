/*
 * Three IP output resources (byte light group, sunblind and light) sit on IPOutputResource and
 * mostly translate codes. Each maps its own memory element codes onto the base class's shared
 * codes (25, 26, 27, 28, 88, 175) before calling the base read or write. Codes 205, 216 and 209 go
 * to IPExtensions.SetAlarmInhibitInput with the value converted to bool. The sunblind and light
 * resources also latch the value written to their command code and only push it to PresentValue
 * when OnWritingProperty later sees a specific second code (141 or 135). Unmapped reads return
 * NaN; unmapped writes are logged by two classes and throw in the light class.
 */
namespace Braretix.Emulator.Device.Configuration.IP.IO
{
    using System;
    using ControlEngine.IP;
    using ControlEngine.StackBased;
    using System.Linq;
    using Configuration.Common;
    using Configuration.Common.IO;
    using Configuration.IP.Extensions;
    using DeviceEmulators;
    using DeviceEmulators.IP;
    using Network.Data.Bacnet;

    [MemoryElementSupport(
        IPMemoryElement.ByteLightGroup,
        IPMemoryElement.ByteLightGroupFlag,
        IPMemoryElement.ByteLightGroupEventState,
        IPMemoryElement.ByteLightGroupReliability,
        IPMemoryElement.ByteLightGroupTriggerBroadcast,
        IPMemoryElement.ByteLightGroupAlarmInhibit,
        IPMemoryElement.ByteLightGroupAlarmSetpoint,
        IPMemoryElement.ByteLightGroupIndicate,
        IPMemoryElement.ByteLightGroupPriorityOverride)]
    [SupportedEmulator(typeof(IPDeviceEmulator))]
    [IPResourceCharacteristics("ByteLightGroup")]
    public class IPByteLightGroupResource : IPOutputResource
    {
        public IPByteLightGroupResource(ResourceManager manager)
            : base(manager) { }

        /// <summary>
        /// This is the resource's own base code, and it is also the first case in both switches
        /// below, where it maps to base code 25.
        /// </summary>
        protected override Int32 MemoryElementResourceValue => 198;

        /// <summary>
        /// Codes 198 to 201 map to base codes 25 to 28 and 202 maps to 88. Any other code returns
        /// NaN, including 205, which the write side accepts.
        /// </summary>
        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch (memoryElementType)
            {
                case 198:
                    return base.ReadMemoryElementValue(25);
                case 199:
                    return base.ReadMemoryElementValue(26);
                case 200:
                    return base.ReadMemoryElementValue(27);
                case 201:
                    return base.ReadMemoryElementValue(28);
                case 202:
                    return base.ReadMemoryElementValue(88);
                default:
                    return Single.NaN;
            }
        }

        /// <summary>
        /// The write side accepts fewer codes than the read side: 199 and 202 are not writable and
        /// fall to the default. Code 205 goes through Convert.ToBoolean, so any non-zero value, NaN
        /// included, counts as true.
        /// </summary>
        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch (memoryElementType)
            {
                case 198:
                    base.WriteMemoryElementValue(25, value);
                    break;
                case 200:
                    base.WriteMemoryElementValue(27, value);
                    break;
                case 201:
                    base.WriteMemoryElementValue(28, value);
                    break;
                case 205:
                    IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
                    break;
                default:
                    // An unsupported write is not an error here; it only produces a trace naming
                    // the element code and the resource's BACnet object identifier, and state is
                    // left unchanged.
                    LoggingProvider.Bacnet.Trace($"** WARNING ** MemoryElement {memoryElementType} is not supported in emulator context on ByteLight group Resource {this.BacnetObjectIdentifier}");
                    break;
            }
        }
    }

    [MemoryElementSupport(
        IPMemoryElement.SunblindOutputRuntime,
        IPMemoryElement.SunblindOutputFunction,
        IPMemoryElement.SunblindOutputFlag,
        IPMemoryElement.SunblindOutputPriorityOverride,
        IPMemoryElement.SunblindOutputAlarmInhibit,
        IPMemoryElement.SunblindOutputEventState,
        IPMemoryElement.SunblindOutputReliability,
        IPMemoryElement.SunblindOutputTriggerBroadcast,
        IPMemoryElement.SunblindOutputForceExecute,
        IPMemoryElement.SunblindOutputRotation,
        IPMemoryElement.SunblindOutputRotationFeedback,
        IPMemoryElement.SunblindOutputTranslation, 
        IPMemoryElement.SunblindOutputTranslationFeedback)]
    [SupportedEmulator(typeof(IPDeviceEmulator))]
    [IPResourceCharacteristics("SunblindOutput")]
    public class IPSunblindOutputResource : IPOutputResource
    {
        /// <summary>
        /// Holds the last value written to code 142 or 143, boxed as a float. It stays null until
        /// such a write happens, and that null is what OnWritingProperty would pass to
        /// WriteProperty.
        /// </summary>
        private Object m_LatchedValue;
        public IPSunblindOutputResource(ResourceManager manager)
            : base(manager) { }

        protected override Int32 MemoryElementResourceValue => 142;

        /// <summary>
        /// Codes 142 and 143 both read base code 25, so a read shows the base resource's value, not
        /// the latched one. Code 146 is a constant 0, and 194 maps to base code 175.
        /// </summary>
        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch (memoryElementType)
            {
                case 142:
                case 143:
                    return base.ReadMemoryElementValue(25);
                case 147:
                    return base.ReadMemoryElementValue(26);
                case 149:
                    return base.ReadMemoryElementValue(27);
                case 148:
                    return base.ReadMemoryElementValue(28);
                case 194:
                    return base.ReadMemoryElementValue(175);
                case 150:
                    return base.ReadMemoryElementValue(88);
                case 146:
                    return Convert.ToSingle(0);
                default:
                    return Single.NaN;
            }
        }

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch (memoryElementType)
            {
                // A write to 142 or 143 only latches the value; nothing reaches the base resource
                // until code 141 arrives through OnWritingProperty.
                case 142:
                case 143:
                    this.m_LatchedValue = value;
                    break;
                case 149:
                    base.WriteMemoryElementValue(27, value);
                    break;
                case 148:
                    base.WriteMemoryElementValue(28, value);
                    break;
                case 194:
                    base.WriteMemoryElementValue(175, value);
                    break;
                case 216:
                    IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
                    break;
                default:
                    LoggingProvider.Bacnet.Trace($"** WARNING ** MemoryElement {memoryElementType} is not supported in emulator context on Sunblind Output Resource {this.BacnetObjectIdentifier}");
                    break;
            }
        }

        /// <summary>
        /// Each of these two helpers matches exactly two enum members: the element itself and its
        /// feedback counterpart.
        /// </summary>
        internal static Boolean IsRotationRelated(IPMemoryElement memoryElement)
        {
            return memoryElement == IPMemoryElement.SunblindOutputRotation ||
                    memoryElement == IPMemoryElement.SunblindOutputRotationFeedback;
        }

        internal static Boolean IsTranslationRelated(IPMemoryElement memoryElement)
        {
            return memoryElement == IPMemoryElement.SunblindOutputTranslation ||
                    memoryElement == IPMemoryElement.SunblindOutputTranslationFeedback;
        }

        /// <summary>
        /// When code 141 is written, the incoming valueToSet is ignored and the latched value is
        /// written to PresentValue at the caller's priority, with arrayIndex -1. Returning false
        /// skips the base handling, and every other code goes to the base implementation unchanged.
        /// </summary>
        public override bool OnWritingProperty(int memoryElementType, int index, object valueToSet, int priority)
        {
            // On write from ECP with PresentValue we do what a normal End-Device should do
            // which is latch the value until a blindcommand is given afterward with the value set from present-value.
            if (memoryElementType == 141)
            {
                this.WriteProperty(PropertyIdentifier.PresentValue, arrayIndex: -1, priority: priority, value: this.m_LatchedValue);
                return false;
            }

            return base.OnWritingProperty(memoryElementType, index, valueToSet, priority);
        }
    }

    [MemoryElementSupport(
        IPMemoryElement.LightOutputCommand,
        IPMemoryElement.LightOutputFlag,
        IPMemoryElement.LightOutputEventState,
        IPMemoryElement.LightOutputReliability,
        IPMemoryElement.LightOutputAlarmInhibit,
        IPMemoryElement.LightOutputDimmingEnable,
        IPMemoryElement.LightOutputFeedback,
        IPMemoryElement.LightOutputForceExecute,
        IPMemoryElement.LightOutputFunction,
        IPMemoryElement.LightOutputPriorityOverride,
        IPMemoryElement.LightOutputRuntime,
        IPMemoryElement.LightOutputTriggerBroadcast)]
    [SupportedEmulator(typeof(IPDeviceEmulator))]
    [IPResourceCharacteristics("LightOutput")]
    public class IPLightOutputResource : IPOutputResource
    {
        private Object m_LatchedValue;
        public IPLightOutputResource(ResourceManager manager)
            : base(manager) { }

        /// <summary>
        /// This is the light output's own base code; code 131 is also where the command value is
        /// latched on write.
        /// </summary>
        protected override Int32 MemoryElementResourceValue => 131;

        /// <summary>
        /// Code 132 always reads as 1 and code 133 as 0, without consulting any state. The other
        /// codes map to base codes 25, 26, 27, 28, 175 and 88, and anything else reads as NaN.
        /// </summary>
        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch (memoryElementType)
            {
                case 131:
                    return base.ReadMemoryElementValue(25);
                case 136:
                    return base.ReadMemoryElementValue(26);
                case 138:
                    return base.ReadMemoryElementValue(27);
                case 132:
                    return 1f;
                case 133:
                    return 0f;
                case 137:
                    return base.ReadMemoryElementValue(28);
                case 193:
                    return base.ReadMemoryElementValue(175);
                case 139:
                    return base.ReadMemoryElementValue(88);
                default:
                    return Single.NaN;
            }
        }

        /// <summary>
        /// Unlike the other two resources, an unmapped code here throws NotSupportedException
        /// instead of logging. Codes 134 and 140 are accepted and dropped, and both 137 and 171
        /// write base code 28.
        /// </summary>
        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch (memoryElementType)
            {
                case 131:
                    // On write we simply update the latched value.
                    this.m_LatchedValue = value;
                    break;
                case 138:
                    base.WriteMemoryElementValue(27, value);
                    break;
                case 137:
                case 171:
                    base.WriteMemoryElementValue(28, value);
                    break;
                case 193:
                    base.WriteMemoryElementValue(175, value);
                    break;
                case 209:
                    IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
                    break;
                case 134:
                case 140:
                    break;
                default:
                    throw new NotSupportedException($"IPLightOutputResource::WriteMemoryElementValue::HardwareInputFlag::the MemoryElement {memoryElementType} not supported.");
            }
        }

        /// <summary>
        /// This uses the same latching scheme as the sunblind resource, keyed on code 135. The
        /// value stored by a code 131 write becomes PresentValue at the given priority, or null if
        /// nothing was latched.
        /// </summary>
        public override bool OnWritingProperty(int memoryElementType, int index, object valueToSet, int priority)
        {
            // On write from ECP with PresentValue we do what a normal End-Device should do
            // which is latch the value until a force execute is given afterward with the value set from present-value.
            if (memoryElementType == 135)
            {
                this.WriteProperty(PropertyIdentifier.PresentValue, arrayIndex: -1, priority: priority, value: this.m_LatchedValue);
                return false;
            }

            return base.OnWritingProperty(memoryElementType, index, valueToSet, priority);
        }
    }
}
