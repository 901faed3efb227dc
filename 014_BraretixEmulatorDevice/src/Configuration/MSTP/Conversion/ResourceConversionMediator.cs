using Braretix.Emulator.Device.Configuration.MSTP.Conversion;
using Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Gpl.Model.Platforms.Bacnet;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;
using Braretix.Shared.Tools;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion
{
    /// <summary>
    /// Watches one emulated configuration file. Each time bytes are written to it, the changed
    /// region is split into resources using the device template's memory map, and each resource is
    /// decoded by its converter. Dispose must be called to unsubscribe from the file service.
    /// </summary>
    public class ResourceConversionMediator : IDisposable
    {
        /// <summary>
        /// Gets the file to monitor and convert on write.
        /// </summary>
        public FileInfo File { get; private set; }

        protected BacnetDeviceEmulator Emulator { get; private set; }

        private Dictionary<string, Type> m_ResolvedConverterTypes = new Dictionary<string, Type>();

        /// <summary>
        /// Initializes a new instance of the <see cref="ResourceConversionMediator"/> class.
        /// </summary>
        public ResourceConversionMediator(BacnetDeviceEmulator emulator, string filePathToWatch)
        {
            Emulator = emulator;
            File = new FileInfo(filePathToWatch);
            LoggingProvider.BacnetMSTP.Debug("Watching file " + filePathToWatch + " to monitor data written event");
            Emulator.GetService<IFileSystemService>().DataWrittenOnFile += FileService_DataWrittenOnFile;
        }

        private StateTextHelper m_StateTextHelper;

        private void FileService_DataWrittenOnFile(object sender, DataWrittenEventArgs e)
        {
            // Notifications for other files are ignored. The comparison is by full path and is
            // case-sensitive.
            if (e.File.FullName != File.FullName)
                return;

            LoggingProvider.BacnetMSTP.Debug(string.Format("Received data written notification on file {0} at position {1}", File, e.StartPosition));

            int dataPosition = 0;
            int filePosition = e.StartPosition;
            // Each pass consumes one resource element, or the rest of the element the write
            // starts inside, so a write that spans several elements is decoded element by element.
            // The data and file positions move together.
            while (dataPosition < e.Data.Length)
            {
                var numberOfBytesHandled = WriteResourceFromDataAtPosition(dataPosition, filePosition, e.Data);
                dataPosition += numberOfBytesHandled;
                filePosition += numberOfBytesHandled;
                Thread.Sleep(1);
            }
        }

        /// <summary>
        /// Writes the resource represented by the file at the given position.
        /// </summary>
        /// <param name="dataPosition">position of the data in the data buffer</param>
        /// <param name="filePosition">position of the data in the eeprom file</param>
        /// <param name="fullData">the data written on the file</param>
        /// <returns>
        /// The number of data bytes handled.
        /// That is: the size of the resource read from the buffer at the current position. 
        /// </returns>
        private int WriteResourceFromDataAtPosition(int dataPosition, int filePosition, byte[] fullData)
        {
            // Finds the memory-map entry whose byte range [FileOffset, FileOffset + TotalLength)
            // contains the position.
            var resourceMapEntry = BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(Emulator.ModelType).Components
                .OfType<MemoryMapComponent>().FirstOrDefault()?.Entries.Values
                .FirstOrDefault(mapEntry => mapEntry.FileOffset <= filePosition && filePosition < mapEntry.FileOffset + mapEntry.TotalLength);
            if (resourceMapEntry == null)
                return fullData.Length; // not of our business...

            // For example, with FileOffset 100 and ElementLength 20, position 145 gives (45 / 20)
            // + 1 = 3.
            var resourceNumber = ((filePosition - resourceMapEntry.FileOffset) / resourceMapEntry.ElementLength) + 1; // Resources are numbered from 1 to {elementCount}.
            LoggingProvider.BacnetMSTP.Trace(string.Format("Resource of type {0} index={1} has been changed", resourceMapEntry.Name, resourceNumber));

            // A write that starts inside an element is not decoded; the position moves on to the
            // next element start.
            var offsetInElement = (filePosition - resourceMapEntry.FileOffset) % resourceMapEntry.ElementLength;
            if (offsetInElement != 0)
            {
                LoggingProvider.BacnetMSTP.Debug(string.Format("Partial write inside resource type {0} index={1} is not decoded", resourceMapEntry.Name, resourceNumber));
                return Math.Min(resourceMapEntry.ElementLength - offsetInElement, fullData.Length - dataPosition);
            }
            // Near the end of the buffer only the remaining bytes are passed, so converters can
            // get fewer bytes than ElementLength.
            var data = fullData.GetRange(dataPosition, Math.Min(resourceMapEntry.ElementLength, fullData.Length - dataPosition));

            var converter = CreateConverter(resourceMapEntry.Name, resourceNumber, data);
            try
            {
                if (converter != null)
                    converter.WriteResource();
            }
            catch (Exception e)
            {
                LoggingProvider.BacnetMSTP.Error(string.Format("An error occured while converting resource type {0} index={1}", resourceMapEntry.Name, resourceNumber), e);
            }

            // The helper is rebuilt after conversion, so converters created in this pass still get
            // the previous helper.
            if (resourceMapEntry.Name == "StateText")
            {
                LoggingProvider.BacnetMSTP.Debug("Updating " + resourceMapEntry.Name + " helper");
                m_StateTextHelper = new StateTextHelper(data, BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(Emulator.ModelType));
            }

            // The position sits at an element start here, so it advances by a whole element.
            return resourceMapEntry.ElementLength;
        }

        private ResourceConverter CreateConverter(string memoryMapEntryName, int resourceNumber, byte[] data)
        {
            ResourceConverter converter = null;
            try
            {
                var converterType = GetConverterForMemoryMapEntry(memoryMapEntryName);
                if (converterType != null)
                {
                    // Converter types must have a constructor taking emulator, file service, data
                    // and resource number. Construction failures are only logged at debug level,
                    // and the entry is then skipped.
                    converter = (ResourceConverter)Activator.CreateInstance(converterType, Emulator, Emulator.GetService<IFileSystemService>(), data, resourceNumber);
                    if (converter is ISupportStateText)
                        (converter as ISupportStateText).StateTextHelper = m_StateTextHelper;
                }
            }
            catch (Exception e)
            {
                LoggingProvider.BacnetMSTP.Debug("Resource of type " + memoryMapEntryName + " is not implemented", e);
            }
            return converter;
        }

        /// <summary>
        /// Gets the converter type for the specified memory map entry.
        /// The result is cached in a dictionary to improve future queries.
        /// </summary>
        /// <param name="memoryMapEntryName">Name of the memory map entry.</param>
        /// <returns>The converter type, or null if none is found.</returns>
        private Type GetConverterForMemoryMapEntry(string memoryMapEntryName)
        {
            // Negative lookups are cached as null too, so the assembly is scanned only once per
            // entry name.
            if (m_ResolvedConverterTypes.ContainsKey(memoryMapEntryName))
                return m_ResolvedConverterTypes[memoryMapEntryName];

            // The first type in this assembly whose MemoryMapEntry attribute matches the name is
            // used. With duplicate names, which one is picked depends on type order.
            var foundType = Assembly.GetExecutingAssembly().GetTypes().FirstOrDefault(type =>
                type.GetCustomAttributes(typeof(MemoryMapEntryAttribute), true).OfType<MemoryMapEntryAttribute>().FirstOrDefault()?.EntryName == memoryMapEntryName);

            m_ResolvedConverterTypes.Add(memoryMapEntryName, foundType);
            return foundType;
        }

        #region IDisposable Members

        public void Dispose()
        {
            Emulator.GetService<IFileSystemService>().DataWrittenOnFile -= FileService_DataWrittenOnFile;
        }

        #endregion
    }
}
