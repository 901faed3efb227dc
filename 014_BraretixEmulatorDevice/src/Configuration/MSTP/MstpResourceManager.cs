/*
 * Maps BACnet object types and instance numbers to MSTP resource classes and converts BACnet-side
 * instance numbers into the base manager's resource indexes. GetResourceType chooses a class from
 * the object type, the instance range and whether the emulator supports the "VAV" requirement.
 * GetResource remaps the index for certain classes and then defers to the base lookup.
 * CreateDefaultTimerResource writes a default timer file when none exists yet. The only state kept
 * here is the static type table; everything else comes from the base ResourceManager and the
 * emulator.
 */
using Braretix.Emulator.Device.Configuration.MSTP.IO;
using Braretix.Emulator.Device.Configuration.MSTP.IO.VAV;
using Braretix.Emulator.Device.Configuration.MSTP.Pid;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Network.Data.Bacnet;
using System.Collections.Generic;
using System.Linq;

namespace Braretix.Emulator.Device.Configuration.MSTP
{
   
    public class MstpResourceManager : ResourceManager
    {

        #region Fields

        /// <summary>
        /// Object types found in this table skip every instance-range check in GetResourceType, so
        /// all instances of these types resolve to the same class.
        /// </summary>
        private static readonly Dictionary<ObjectType, System.Type> m_BacnetTypeResourceTypeMapping = new Dictionary<ObjectType, System.Type>()
        {
            { ObjectType.AnalogValue, typeof(MstpAnalogValueResource) },
            { ObjectType.BinaryValue, typeof(MstpBinaryValueResource) },
            { ObjectType.MultiStateValue, typeof(MstpMultiStateValueResource) },
            { ObjectType.Loop, typeof(MstpPidLoopResource) },
        };

        #endregion

        #region ResourceManager Implementation

        public override System.Type ResourceCharacteristicsAttributeType => typeof(MstpResourceCharacteristicsAttribute);

        #endregion

        #region Constructors

        public MstpResourceManager(DeviceEmulator emulator, string configPath)
            : base(emulator, configPath)
        {
        }

        #endregion

        #region Methods

        public override Resource GetResource(System.Type type, int index)
        {
            // Indexes of 100 or more carry a block in the hundreds and a position in the
            // remainder. The first block starts after 16 slots and each later block adds 12, so
            // 203 becomes 16 + 1*12 + 3 = 31.
            if (type == typeof(MstpHardwareInputResource) && index >= 100)
            {
                index = 16 + ((index / 100) -1) * 12 + index % 100;
            }
            else if (type == typeof(MstpHardwareOutputResource) && index >= 100)
            {
                // Same block scheme with a base of 12, so 105 becomes 12 + 0*12 + 5 = 17.
                index = 12 + ((index / 100) - 1) * 12 + index % 100;
            }
            else if (type == typeof(MstpLightSunblindInputResource) && index >= 2000)
            {
                // Above 65535, the quotient by 65536 gives a zero-based module and the remainder
                // gives a zero-based input. 65538 gives module 2, input 3. A missing match returns
                // null without reaching the base lookup.
                if (index > 65535)
                {
                    int input = (index % 65536) + 1;
                    int module = (index / 65536) + 1;
                    return GetAllResources<MstpLightSunblindInputResource>().FirstOrDefault(lsi => lsi.ModuleNumber == module && lsi.InputNumber == input);
                }
                else
                {
                    // Strips the 2000 offset, so instance 2005 maps to index 5.
                    index -= 2000;
                }
            }
            else if (type == typeof(MstpLightOutputResource) && index >= 2000)
            {
                index -= 2000;
            }else if (type == typeof(MstpDamperPositionFeedbackResource) && index == 6)
            {
                // Only instance 6 is shifted, so it is looked up at index 5.
                index -= 1;
            }
            else if (type == typeof(MstpComSensorInputResource) && index > 65535)
            {
                // The quotient is scaled by the template's maximum SmartVueInput count. With a
                // maximum of 8, index 131075 gives 2*8 + 3 = 19.
                index = (index / 65536) * Emulator.DeviceTemplate.GetComponentMaximumQuantity("SmartVueInput") + (index % 65536);
            }

            return base.GetResource(type, index);
        }

        /// <summary>
        /// The checks run in a fixed order: table, VAV instances, then ranges. The VAV checks must
        /// run first, or instances 5, 6 and 7 would resolve to hardware input or output.
        /// </summary>
        protected override System.Type GetResourceType(Network.Data.Bacnet.ObjectType objectType, int objectInstance)
        {
            // Handle mapping-based known resource types
            if (m_BacnetTypeResourceTypeMapping.ContainsKey(objectType))
            {
                return m_BacnetTypeResourceTypeMapping[objectType];
            }

            // VAV specific resource type handling
            if (objectType == ObjectType.AnalogOutput &&
                Emulator.DoesDeviceSupportRequirements("VAV") &&
                objectInstance == 7) // Damper actuator
            {
                return typeof(MstpDamperActuatorResource);
            }

            if (objectType == ObjectType.AnalogInput &&
                Emulator.DoesDeviceSupportRequirements("VAV") &&
                objectInstance == 6) // Damper position feedback
            {
                return typeof(MstpDamperPositionFeedbackResource);
            }

            if (objectType == ObjectType.AnalogInput &&
                Emulator.DoesDeviceSupportRequirements("VAV") &&
                objectInstance == 5) // Differential pressure sensor
            {
                return typeof(MstpPressureSensorResource);
            }

            bool isInputType = objectType == ObjectType.BinaryInput || objectType == ObjectType.MultiStateInput || objectType == ObjectType.AnalogInput;
            // Instance 2000 is still hardware input. Instances 2001 to 5000 are light/sunblind
            // input, and anything above 5000 is a com sensor input.
            if (isInputType && objectInstance <= 2000) // Hardware input
            {
                return typeof(MstpHardwareInputResource);
            }
            else if (isInputType && objectInstance > 2000 && objectInstance <= 5000) // LightSunblind input
            {
                return typeof(MstpLightSunblindInputResource);
            }
            else if (isInputType && objectInstance > 5000) // SmartVue input
            {
                return typeof(MstpComSensorInputResource);
            }

            bool isOutputType = objectType == ObjectType.BinaryOutput || objectType == ObjectType.MultiStateOutput || objectType == ObjectType.AnalogOutput;
            // Output instances up to 2000 fall through to hardware output. Instances 2001 to 3000
            // are light output, and anything above 3000 is sunblind output.
            if (isOutputType && objectInstance > 2000 && objectInstance <= 3000) // Light output
            {
                return typeof(MstpLightOutputResource);
            }
            else if (isOutputType && objectInstance > 3000) // Sunblind output
            {
                return typeof(MstpSunblindOutputResource);
            }
            else if (isOutputType) // Hardware output
            {
                return typeof(MstpHardwareOutputResource);
            }

            // Object types that are neither input nor output and are not in the table get no
            // resource class.
            return null;
        }

        protected override void CreateDefaultTimerResource(int index)
        {
            // File names are one-based, so index 0 writes t1.xml.
            string filePath = string.Format("bacnet/configuration/timers/t{0}.xml", index + 1);
            FileSystem.FileSystemService fileSystemService = Emulator.GetService<FileSystem.FileSystemService>();

            // An existing timer file is never overwritten; only a missing one is created.
            if (!fileSystemService.FileExists(filePath))
            {
                // The default timer counts up in seconds, and its ResourceNumber uses the same
                // one-based number as the file name.
                string content = @"<?xml version=""1.0"" encoding=""utf-8""?>" +
                                 @"<Timer>" +
                                 @"<Configuration>" +
                                 @"<ResourceType>Timer</ResourceType>" +
                                 @"<ResourceNumber>" + (index + 1) + "</ResourceNumber>" +
                                 @"<Direction>CountUp</Direction>" +
                                 @"<TimeBase>Seconds</TimeBase>" +
                                 @"</Configuration>"+
                                 @"</Timer>";
                fileSystemService.WriteFile(filePath, System.Text.Encoding.UTF8.GetBytes(content));
            }
        }

        #endregion
    }
}
