/*
 * A fixed-value output point of a generic extension: the constructor reads its display name and
 * default value from the point's XML attributes. Every read returns that default whatever memory
 * element is asked for, and every write is discarded.
 */
using System;
using System.Xml;
using Braretix.Shared.Xml;

namespace Braretix.Emulator.Device.Configuration.Common.Extensions
{
    public class BaseGenericExtensionOutputResource : Resource, IMemoryElementReadableResource, IMemoryElementWritableResource
    {
        /// <summary>
        /// Contains the DefaultValue.
        /// </summary>
        public float DefaultValue { get; private set; }

        /// <summary>
        /// Contains the display name.
        /// </summary>
        public string DisplayName { get; private set; }

        public BaseGenericExtensionOutputResource(ResourceManager manager, XmlNode node, int index)
            : base(manager, index)
        {
            ReadPropertiesFromXml(node);
        }

        protected void ReadPropertiesFromXml(XmlNode node)
        {
            DisplayName = XmlTools.GetAttributeValue("name", node);
            // Convert.ToSingle parses the attribute text with the current culture, and 0 is passed
            // as the fallback for a missing defaultValue.
            DefaultValue = Convert.ToSingle(XmlTools.GetAttributeValue("defaultValue", node, 0));
        }

        public float ReadMemoryElementValue(int memoryElementType)
        {
            return DefaultValue;
        }

        public void WriteMemoryElementValue(int memoryElementType, float value)
        {
        }
    }
}
