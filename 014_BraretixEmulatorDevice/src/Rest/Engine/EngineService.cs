/*
 * Exposes the emulator's control engine to callers. Most methods fetch the StackBasedControlEngine
 * from the emulator and read or write memory elements, reset persistent values or set timers on
 * it. GetResourceList builds a summary of every resource held by the ResourceManager.
 * IsConfigManagerBusy reports whether the file system service is still extracting a configuration
 * upload.
 */
using System;
using System.Collections.Generic;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services;
using Braretix.Emulator.Device.Model.Services.Engine;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Ninject;
using System.Threading.Tasks;

namespace Braretix.Emulator.Device.Rest.Engine
{
    /// <summary>
    /// Engine service 
    /// </summary>
    public class EngineService : EmulatorService, IEngineService
    {
        #region Construction 

        /// <summary>
        /// Initializes a new instance of the <see cref="EngineService"/> class.
        /// </summary>
        /// <param name="emulator">The emulator instance</param>
        public EngineService(DeviceEmulator emulator) :
            base(emulator)
        {
        }

        #endregion

        /// <summary>
        /// Blocks the calling thread until the engine reports ready or the polling gives up. The
        /// outcome is not reported to the caller.
        /// </summary>
        public void StartDebugger() {
            // wait for at least one timer cycle
            WaitForReadyState(timeout: 250, retries: 40);
        }
  
        /// <summary>
        /// Polls Emulator.IsEngineReady with a fixed wait after each failed check. With the
        /// defaults of 250 and 40, retry runs from 0 to 40, so it makes 41 checks and 41 waits,
        /// about 10.25 seconds. It then returns without raising an error.
        /// </summary>
        private void WaitForReadyState(int timeout = 250, int retries = 40)
        {
            var retry = 0;
            LoggingProvider.Resource.Trace($"Checking for emulator engine ready [{timeout}::{retries}]");
            while (retry <= retries)
            {
                if (Emulator.IsEngineReady())
                    return;
                retry++;
                LoggingProvider.Resource.Trace($"Waiting for engine service to be ready [{retry}/{retries}]");
                // Blocks synchronously rather than awaiting, so the caller's thread is held for
                // the whole wait.
                Task.Delay(timeout).Wait();
            }
        }
        public void StopDebugger() {
        }

        public IEnumerable<IResourceInfo> GetResourceList()
        {
            var resourceInfoList = new List<ResourceInfo>();
            foreach (var resource in this.Emulator.GetService<ResourceManager>().GetAllResources<Resource>())
            {
                // Takes the first attribute of the ResourceManager's characteristics attribute
                // type, including inherited ones. Indexing [0] throws if the resource class has no
                // such attribute.
                var resourceType = ((ResourceCharacteristicsAttribute)resource.GetType()
                    .GetCustomAttributes(this.Emulator.GetService<ResourceManager>().ResourceCharacteristicsAttributeType, true)[0])
                    .ResourceName;
                // Turns the zero-based Index into a one-based Number. ReadResourceMultiple
                // subtracts 1 to convert back.
                var index = resource.Index  + 1;
                var bacnetObjectType = (resource is BacnetObjectResource)
                    ? (resource as BacnetObjectResource).ObjectType.ToString() : null;
                // Uses the BACnet ObjectName when the resource is a BacnetObjectResource with a
                // non-null name, and otherwise falls back to the resource's own Name value.
                var bacnetObjectName = (resource as BacnetObjectResource)?.ObjectName ?? resource.Name.Value;
                var fileCrc = resource.FileCrc;

                resourceInfoList.Add(new ResourceInfo()
                {
                    ResourceType = resourceType,
                    Number = index,
                    BacnetObjectType = bacnetObjectType,
                    Name = bacnetObjectName,
                    Crc = fileCrc,
                });
            }

            return resourceInfoList;
        }

        public void ResetPersistency()
        {
            this.Emulator.GetService<StackBasedControlEngine>().ResetPersistentValues();
        }

        public void ResetPersistency(int index)
        {
            this.Emulator.GetService<StackBasedControlEngine>().ResetPersistentValue(index);
        }

        public void OverrideNetworkValue(int index, float value)
        {
            // Writes to memory element type 45 at the given index; SetTimer and SetInternalTimer
            // use types 46 and 47.
            this.Emulator.GetService<StackBasedControlEngine>().WriteMemoryElementValue(45, index, value);
        }

        public bool IsConfigManagerBusy()
        {
            // The flag is true from the moment a file is moved into "bacnet/inputConfiguration"
            // until the background extraction of that zip finishes.
            return this.Emulator.GetService<IFileSystemService>().ProcessingFiles;
        }

        public IEnumerable<ResourcePropertyReference> ReadResourceMultiple(IEnumerable<ResourcePropertyReference> references)
        {
            var engine = this.Emulator.GetService<StackBasedControlEngine>();
            foreach (var reference in references)
            {
                // Fills in Value on each passed reference, so the input objects themselves are
                // changed and returned. ResourceIndex is one-based, as in GetResourceList.
                reference.Value = engine.ReadMemoryElementValue(reference.Property, reference.ResourceIndex - 1);
            }
            return references;
        }

        public void SetTimer(int index, int value)
        {
            this.Emulator.GetService<StackBasedControlEngine>().WriteMemoryElementValue(46, index, value);
        }

        public void SetInternalTimer(int index, int value)
        {
            this.Emulator.GetService<StackBasedControlEngine>().WriteMemoryElementValue(47, index, value);
        }
    }

    /// <summary>
    /// A plain data holder for one row of GetResourceList.
    /// </summary>
    public class ResourceInfo : IResourceInfo
    {
        public string BacnetObjectType { get; set; }
        public uint Crc { get; set; }
        public string Name { get; set; }
        public int Number { get; set; }
        public string ResourceType { get; set; }
    }
}
