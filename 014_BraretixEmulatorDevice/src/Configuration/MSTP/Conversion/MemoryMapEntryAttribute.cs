using System;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion
{
    /// <summary>
    /// Marks a converter class with the memory-map entry name it decodes. The mediator finds
    /// converters by this name.
    /// </summary>
    public class MemoryMapEntryAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the name of the memory map entry.
        /// </summary>
        /// <value>
        /// The name of the memory map entry.
        /// </value>
        public string EntryName { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="MemoryMapEntryAttribute"/> class.
        /// </summary>
        public MemoryMapEntryAttribute(string entryName)
        {
            EntryName = entryName;
        }
    }
}
