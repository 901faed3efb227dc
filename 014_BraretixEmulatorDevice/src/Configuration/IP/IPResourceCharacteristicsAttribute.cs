using Braretix.Emulator.Device.Configuration.Common;
using System;

namespace Braretix.Emulator.Device.Configuration.IP
{
	/// <summary>
	/// Attribute that gives info about the type of config being manipulated.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class)]
	public class IPResourceCharacteristicsAttribute : ResourceCharacteristicsAttribute
	{
		/// <summary>
		/// The resource name goes unchanged to the shared base attribute.
		/// </summary>
		public IPResourceCharacteristicsAttribute(String resourceName)
			: base(resourceName)
		{
		}
	}
}
