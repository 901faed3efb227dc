/*
 * Chooses which resource class represents each BACnet object on an emulated IP device, and writes
 * a default timer configuration file when one is missing. GetResourceType decides by object type,
 * by instance number, and by whether the emulator reports VAV support. CreateDefaultTimerResource
 * writes through the emulator's FileSystemService.
 */
using System;
using System.Collections.Generic;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Configuration.IP.IO;
using Braretix.Emulator.Device.Configuration.IP.IO.VAV;
using Braretix.Emulator.Device.Configuration.IP.Pid;
using Braretix.Emulator.Device.Configuration.IP.Trending;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.FileSystem;
using Braretix.Network.Data.Bacnet;
using ObjectType = Braretix.Network.Data.Bacnet.ObjectType;

namespace Braretix.Emulator.Device.Configuration.IP
{
	public class IPResourceManager : ResourceManager
	{
		/// <summary>
		/// These five object types map to one class each, whatever the instance number or device
		/// capabilities, because this lookup is checked first.
		/// </summary>
		private static readonly Dictionary<Network.Data.Bacnet.ObjectType, Type> m_BacnetTypeResourceTypeMapping = new Dictionary<Network.Data.Bacnet.ObjectType, Type>()
		{
			{ ObjectType.AnalogValue, typeof(IPAnalogValueResource) },
			{ ObjectType.BinaryValue, typeof(IPBinaryValueResource) },
			{ ObjectType.MultiStateValue, typeof(IPMultiStateValueResource) },
			{ ObjectType.Loop, typeof(IPPidLoopResource) },
			{ ObjectType.TrendLog, typeof(IPTrendLogResource) },
		};

		public override Type ResourceCharacteristicsAttributeType => typeof(IPResourceCharacteristicsAttribute);

		public IPResourceManager(DeviceEmulator emulator, string configPath) : base(emulator, configPath)
		{
		}

		/// <summary>
		/// The order of checks matters. The VAV cases must come before the instance ranges, or
		/// AnalogOutput 107 and AnalogInput 105 or 106 would fall into the hardware ranges. For
		/// example, AnalogInput 106 on a device without VAV support returns
		/// IPHardwareInputResource, since 106 &lt;= 5000.
		/// </summary>
		protected override Type GetResourceType(Network.Data.Bacnet.ObjectType objectType, int objectInstance)
		{
			// Ancestor types.
			if (m_BacnetTypeResourceTypeMapping.ContainsKey(objectType))
			{
				return m_BacnetTypeResourceTypeMapping[objectType];
			}

			// VAV virtual devices.
			if (objectType == ObjectType.AnalogOutput && Emulator.DoesDeviceSupportRequirements("VAV") && objectInstance == 107)
			{
				return typeof(IPDamperActuatorResource);
			}
			if (objectType == ObjectType.AnalogInput && Emulator.DoesDeviceSupportRequirements("VAV") && objectInstance == 106)
			{
				return typeof(IPDamperPositionFeedbackResource);
			}
			if (objectType == ObjectType.AnalogInput && Emulator.DoesDeviceSupportRequirements("VAV") && objectInstance == 105)
			{
				return typeof(IPPressureSensorResource);
			}

			// Hardware inputs details.
			if ((objectType == ObjectType.AnalogInput || objectType == ObjectType.BinaryInput || objectType == ObjectType.MultiStateInput) && objectInstance <= 5000)
			{
				return typeof(IPHardwareInputResource);
			}
			else if ((objectType == ObjectType.AnalogInput || objectType == ObjectType.BinaryInput || objectType == ObjectType.MultiStateInput) && objectInstance > 5000 && objectInstance <= 8000)
			{
				return typeof(IPComSensorInputResource);
			}
			else if ((objectType == ObjectType.AnalogInput || objectType == ObjectType.BinaryInput || objectType == ObjectType.MultiStateInput) && objectInstance > 8000)
			{
				return typeof(IPLightSunblindInputResource);
			}
			
			// Output details.
			if ((objectType == ObjectType.AnalogOutput || objectType == ObjectType.BinaryOutput || objectType == ObjectType.MultiStateOutput) && objectInstance > 8000)
			{
				return typeof(IPLightOutputResource);
			}
			else if (objectType == ObjectType.AnalogOutput || objectType == ObjectType.BinaryOutput || objectType == ObjectType.MultiStateOutput)
			{
				return typeof(IPHardwareOutputResource);
			}

            // Any object type not handled above yields null.
            return default(Type);
		}

		protected override void CreateDefaultTimerResource(int index)
		{
			// Timer files are numbered from one, so index 0 maps to t1.xml.
			var filePath = $"bacnet/configuration/timers/t{index + 1}.xml";
			// An existing file is left untouched. Only a missing file gets the default count-up
			// timer with a seconds time base.
			if (!Emulator.GetService<FileSystemService>().FileExists(filePath))
			{
				var content = "<?xml version=\"1.0\" encoding=\"utf-8\"?><Timer><Configuration><ResourceType>Timer</ResourceType><ResourceNumber>" + (index + 1) + "</ResourceNumber><Direction>CountUp</Direction><TimeBase>Seconds</TimeBase></Configuration></Timer>";
				Emulator.GetService<FileSystemService>().WriteFile(filePath, System.Text.Encoding.UTF8.GetBytes(content));
			}
		}
	}
}
