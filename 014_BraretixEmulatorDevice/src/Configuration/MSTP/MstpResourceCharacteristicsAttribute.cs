/*
 * Tags a resource class with its MSTP resource name and hands the name unchanged to the shared
 * base attribute.
 */
using System;

namespace Braretix.Emulator.Device.Configuration.MSTP
{
    [AttributeUsage(AttributeTargets.Class)]
    public class MstpResourceCharacteristicsAttribute : ResourceCharacteristicsAttribute
    {
        public MstpResourceCharacteristicsAttribute(string resourceName) : base(resourceName)
        {
        }
    }
}
