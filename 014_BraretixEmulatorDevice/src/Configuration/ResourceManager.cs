/*
 * Keeps the emulator's configuration resources. Each resource is built from an XML file in a
 * configuration folder and indexed both by runtime type and index and by lower-cased filename.
 * Starting scans the folder through a file monitor, creates or updates a resource for each file,
 * and then runs second-chance configuration once every file has loaded. Later change and delete
 * events run on thread-pool tasks, which wait for file access, skip files whose CRC is unchanged,
 * and remove resources. Subclasses supply the attribute type that maps resource names to types,
 * the BACnet object lookup and the default timer creation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections.ObjectModel;
using Braretix.Emulator.Device.DeviceEmulators;
using System.Reflection;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Rest;
using System.IO;
using System.Security.Cryptography;
using Braretix.Shared.Encryption;
using Braretix.Shared.Tools;
using System.Threading;
using System.Threading.Tasks;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.Configuration
{
    public abstract class ResourceManager : EmulatorService
    {
        #region [Constructor]
        public ResourceManager( DeviceEmulator emulator ) : base(emulator)
        {
            m_Resources = new Dictionary<Type, Dictionary<Int32, Resource>>();

            // This calls the abstract ResourceCharacteristicsAttributeType from the base
            // constructor, so the subclass override runs before the subclass constructor body and
            // must not depend on fields set there.
            ConfigurationBacnetResourceMapping = BuildConfigurationBacnetResourceMapping();

            // Initiale the system file event component
            m_FileSystemMonitor = new FileSystemMonitor();
            // Handlers are attached now, but no events come until InternalStart sets
            // EnableRaisingEvents.
            m_FileSystemMonitor.FileChanged += OnFileChanged;
            m_FileSystemMonitor.FileDeleted += OnFileDeleted;
        }

        private ReadOnlyDictionary<string, Type> BuildConfigurationBacnetResourceMapping()
        {
            Dictionary<string, Type> configurationBacnetMapping = new Dictionary<string, Type>();

            // Simple browsing on the executing assembly to build mapping list
            foreach (Type resourceType in Assembly.GetExecutingAssembly().GetTypes())
            {
                // Inherited attributes count, and only the first matching attribute is used. Two
                // types with the same ResourceName make Add throw, which fails construction.
                if (resourceType.IsDefined(this.ResourceCharacteristicsAttributeType, true))
                {
                    ResourceCharacteristicsAttribute attribute = resourceType.GetCustomAttributes(this.ResourceCharacteristicsAttributeType, true)[0] as ResourceCharacteristicsAttribute;
                    configurationBacnetMapping.Add(attribute.ResourceName, resourceType);
                }
            }

            return new ReadOnlyDictionary<string, Type>(configurationBacnetMapping);
        }
        #endregion

        #region [Public methods]
        /// <summary>
        /// Only this constructor sets the configuration path; the single-argument one leaves it
        /// null for Initialize.
        /// </summary>
        public ResourceManager(DeviceEmulator emulator, string configPath) : this(emulator)
        {
            m_ConfigurationPath = configPath;
        }

        #region [Logic managemnet]
        protected override void InternalStart()
        {
            // Prepare 'Second Chance' configuration mechanism for resources
            List<IResourceConfigureSecondChance> resourcesToConfigureSecondChance = new List<IResourceConfigureSecondChance>();

            // Errors are caught per file, so one bad file is logged and the others still load. A
            // resource is queued for second chance only when its configuration was applied (Item2
            // true).
            Action<Object, FileSystemMonitorFileEventArgs> onResourceFileDiscovered = (sender, e) =>
            {
                try
                {
                    Tuple<Resource, bool> createResult = CreateOrUpdateResource(e.FilePath);

                    // Manage 'Second Chance' configuration for the resource if needed
                    IResourceConfigureSecondChance resourceSecondChanceConfigure = createResult.Item1 as IResourceConfigureSecondChance;
                    if (createResult.Item2 && resourceSecondChanceConfigure != null)
                    {
                        resourcesToConfigureSecondChance.Add(resourceSecondChanceConfigure);
                    }
                }
                catch (Exception ex)
                {
                    LoggingProvider.Resource.Error(@"An error occurred while loading existing resource " + e.FilePath, ex);
                }
            };

            // Discover and initialize existing resources
            m_FileSystemMonitor.FileDiscovered += onResourceFileDiscovered;
            m_FileSystemMonitor.EnableRaisingEvents = true; // First enable raising file change events before lauching the discovery process,
                                                            // in case some files are deleted or changed during resource discovery from file system.
            m_FileSystemMonitor.Initialize(m_ConfigurationPath, @"^.+\.xml$");
            // The handler is detached once Initialize returns, so the second-chance list only
            // gathers files reported during that call.
            m_FileSystemMonitor.FileDiscovered -= onResourceFileDiscovered;

            // Finish the initialization by launching 'Second Chance' configurations
            foreach (IResourceConfigureSecondChance resource in resourcesToConfigureSecondChance)
            {
                try
                {
                    resource.ConfigureSecondChance();
                }
                catch (Exception ex)
                {
                    LoggingProvider.Resource.Error(@"An error occurs during second resource configuration for " + (resource as Resource)?.Filename, ex);
                }
            }
        }
        
        protected override void InternalStop()
        {
            // Only event raising stops; loaded resources stay registered.
            m_FileSystemMonitor.EnableRaisingEvents = false;
        }
        #endregion

        #region [Resource managemnet] 
        /// <summary>
        /// Returns the resource and whether its configuration was applied. The resource is null
        /// when Resource.Create returns null, and in that case the flag is still true; callers cast
        /// the null to the interface and skip second chance.
        /// </summary>
        public Tuple<Resource, bool> CreateOrUpdateResource(string filename)
        {
            Resource resource = null;
            bool doSecondPhaseConfigureIfNeeded = true;

            // Check file's CRC before look-up mappings, as we want to be assure to do this operation
            // before file is maybe changed due to an external effector.
            byte[] fileContent = File.ReadAllBytes(filename);
            uint newFileCRC;
            // The whole file is hashed with CRC32 in little-endian output. fileContent is reused
            // to hold the 4 hash bytes, which are then read as a uint.
            using (CRC32 crc = new CRC32())
            {
                crc.OutputEndianness = Endianness.LittleEndian;
                fileContent = crc.ComputeHash(fileContent);
            }
            newFileCRC = BinaryConverter.ToUInt32(fileContent);

            lock (m_FilenameToResourceMappings)
            {
                // Keys are lower-cased, so the same path in another letter case maps to the same
                // resource.
                if (m_FilenameToResourceMappings.ContainsKey(filename.ToLower()))
                {
                    resource = m_FilenameToResourceMappings[filename.ToLower()];

                    LoggingProvider.Resource.Debug(string.Format("{0} is mapped to resource {1}", filename, resource.Name));

                    // An equal CRC means the content is unchanged. The resource is left as it is
                    // and the flag is set to false, so no second chance runs.
                    if (resource.FileCrc == newFileCRC)
                    {
                        LoggingProvider.Resource.Debug(string.Format("** WARNING ** No need to update resource since file's CRC {0} remains the same for file {1}", newFileCRC, filename));
                        doSecondPhaseConfigureIfNeeded = false; // No need to configure resource, as it has already being configured correctly
                    }
                    else
                    {
                        resource.UpdateConfiguration(newFileCRC);
                    }
                }
                else
                {
                    // A new resource is configured before AddResource, so if UpdateConfiguration
                    // throws it is never registered.
                    resource = Resource.Create(this, filename);
                    if (resource != null)
                    {
                        resource.UpdateConfiguration(newFileCRC);
                        AddResource(resource);
                    }
                }
            }

            return Tuple.Create(resource, doSecondPhaseConfigureIfNeeded);
        }
        #endregion

        #region [Configuration resource managemnet] 
        /// <summary>
        /// When this is called from CreateOrUpdateResource, the filename lock is already held,
        /// which gives the same order as RemoveResource: filename lock, then m_Resources.
        /// </summary>
        public void AddResource(Resource resource)
        {
            lock (m_Resources)
            {
                if (!m_Resources.ContainsKey(resource.GetType()))
                {
                    m_Resources.Add(resource.GetType(), new Dictionary<Int32, Resource>());
                }

                // A resource with the same type and index replaces the old entry without that
                // entry being deleted.
                m_Resources[resource.GetType()][resource.Index] = resource;
                // A resource with no filename can only be found by type and index.
                if (!string.IsNullOrEmpty(resource.Filename))
                {
                    m_FilenameToResourceMappings[resource.Filename.ToLower()] = resource;
                }
            }
        }
        #endregion

        #region [Resource managemnet] 
        public void RemoveResource(Resource resource)
        {
            // Both locks are taken in the same order as in the create path, filename map first, to
            // avoid lock-order deadlocks.
            lock (m_FilenameToResourceMappings)
            lock (m_Resources)
            {
                Type type = resource.GetType();
                if (m_Resources.ContainsKey(type))
                {
                    // Delete the resource and its entry in case of valid situation
                    if (m_Resources[type].ContainsKey(resource.Index))
                    {
                        m_Resources[type].Remove(resource.Index);
                        if (m_FilenameToResourceMappings.ContainsKey(resource.Filename.ToLower()))
                        {
                            m_FilenameToResourceMappings.Remove(resource.Filename.ToLower());
                        }

                        // Delete the resource and its bacnet object.
                        resource.Delete();

                        // Empty type buckets are dropped, so m_Resources only keeps types that
                        // have at least one resource.
                        if (m_Resources[type].Count == 0)
                        {
                            m_Resources.Remove(type);
                        }
                    }
                }
            }
        }

        public void RemoveResource(String filename)
        {
            // Read under the filename map lock, taken before m_Resources as in the other paths.
            lock (m_FilenameToResourceMappings)
            if (m_FilenameToResourceMappings.ContainsKey(filename.ToLower()))
            {
                // The nested RemoveResource takes the same lock again, which Monitor allows on the
                // same thread.
                RemoveResource(m_FilenameToResourceMappings[filename.ToLower()]);
            }
        }

        public T GetResource<T>(int index) where T : Resource
        {
            return (T)this.GetResource(typeof(T), index);
        }

        public virtual Resource GetResource(Type type, int index)
        {
            return GetResource(type, index, true);
        }

        /// <summary>
        /// Asking for a base type such as BaseTimerResource has no exact bucket, so the scan takes
        /// the first registered type assignable to it. The scan stops there even if that bucket
        /// lacks the index, and which type comes first depends on dictionary order.
        /// </summary>
        public virtual Resource GetResource(Type type, int index, bool autoCreateDynamic)
        {
            Resource resource = null;
            lock (m_Resources)
            {
                // Special case here, if we can't find by type, traverse resources to see if we find one by ascending
                if (!m_Resources.ContainsKey(type))
                {
                    foreach (var pair in m_Resources)
                    {
                        if (type.IsAssignableFrom(pair.Key))
                        {
                            pair.Value.TryGetValue(index, out resource);
                            break;
                        }
                    }
                }
                else
                {
                    m_Resources[type].TryGetValue(index, out resource);
                }
            }

            // We have some special cases with timer resource to simplify implementation by hacking lazy instanciation.
            if (autoCreateDynamic && resource == null && typeof(BaseTimerResource).IsAssignableFrom(type))
            {
                // When a timer is missing, a default one is created through the subclass, and the
                // lookup is tried once more after 10 ms.
                CreateDefaultTimerResource(index);

                Thread.Sleep(10); // We nearly have to wait a bit to let system create the object !

                // Passing false stops a second auto-create, so if the timer still does not exist
                // this returns null.
                resource = GetResource( typeof(BaseTimerResource), index, false ); // Reentrance, but no recusivity !!!
            }

            return resource;
        }

        public IBacnetResource GetResource(ObjectType objectType, int objectInstance)
        {
            Type resourceType = this.GetResourceType(objectType, objectInstance);
            IBacnetResource resource = null;

            if (resourceType != null)
            {
                // BACnet instances are one-based and indexes are zero-based: instance 1 maps to
                // index 0. An unknown object type returns null.
                resource = (IBacnetResource)this.GetResource(resourceType, objectInstance - 1);
            }

            return resource;
        }

        /// <summary>
        /// Builds a new list under the lock, so callers can enumerate it while resources change. It
        /// includes every resource whose runtime type is assignable to T.
        /// </summary>
        public IEnumerable<T> GetAllResources<T>()
        {
            List<T> resources = new List<T>();
            lock (m_Resources)
            {
                foreach (var pair in m_Resources)
                {
                    foreach (var resource in pair.Value)
                    {
                        if (typeof(T).IsAssignableFrom(resource.Value.GetType()))
                        {
                            resources.Add((T)(Object)resource.Value);
                        }
                    }
                }
            }

            return resources;
        }

        protected abstract void CreateDefaultTimerResource(int index);

        private void OnFileDeleted(object sender, FileSystemMonitorFileEventArgs e)
        {
            LoggingProvider.Resource.Debug("File system monitor file delete on " + e.FilePath);
            // Removal runs on a thread-pool task that nobody awaits, so an exception it throws is
            // not observed here.
            Task t = Task.Run(() => this.RemoveResource(e.FilePath));
            
        }

        private void OnFileChanged(object sender, FileSystemMonitorFileEventArgs e)
        {
            LoggingProvider.Resource.Debug("File system monitor detected change on " + e.FilePath);
            // Change handling runs on its own task; ManageFileChangeEvent catches and logs its own
            // errors.
            Task t = Task.Run(() => this.ManageFileChangeEvent(e.FilePath));
        }

        private void ManageFileChangeEvent(string filePath)
        {
            try
            {
                // We need to assure we have a second try in case file is locked for something or someone else.
                UnlockFile(filePath);

                // Unlike discovery at start, second chance runs right away for each changed file.
                Tuple<Resource, bool> updateResult = this.CreateOrUpdateResource(filePath);

                // Manage 'Second Chance' configuration for the resource if needed
                IResourceConfigureSecondChance resourceSecondChanceConfigure = updateResult.Item1 as IResourceConfigureSecondChance;
                if (updateResult.Item2 && resourceSecondChanceConfigure != null)
                {
                    resourceSecondChanceConfigure.ConfigureSecondChance();
                }
            }
            catch (Exception ex)
            {
                LoggingProvider.Resource.Error("An error occurs while handling file system change on " + filePath, ex);
            }
        }
        #endregion

        private void UnlockFile(string path)
        {
            UnlockFile(path, 40);
        }

        /// <summary>
        /// The loop makes retries + 1 attempts, 41 by default, each after a 250 ms wait, so it
        /// blocks for about 10.25 s at most. File.Open with only a mode asks for read/write access
        /// with no sharing. When every attempt fails it logs a warning and returns normally, and
        /// the caller then reads the file anyway.
        /// </summary>
        private void UnlockFile(string path, int retries)
        {
            int currentTry = 0;
            while (currentTry <= retries)
            {
                Task.Delay(250).Wait();
                try
                {
                    using (FileStream stream = File.Open(path, FileMode.Open))
                    {
                        return;
                    }
                }
                catch (Exception ex)
                {
                    currentTry++;

                    if (LoggingProvider.Resource.IsTraceEnabled)
                    {
                        LoggingProvider.Resource.Trace(string.Format("Failing to gain access on file {0} for iteration {1}", path, currentTry), ex);
                    }

                    continue;
                }
            }

            // currentTry is retries + 1 when this line runs, so the default case logs 41.
            LoggingProvider.Resource.Warn(string.Format("Could not gain access on file {0} after {1} retrues", path, currentTry));
        }

        #region [Data management]
        /// <summary>
        /// Read from the base constructor to build the name-to-type mapping, so it must work before
        /// the subclass is fully constructed.
        /// </summary>
        public abstract Type ResourceCharacteristicsAttributeType { get; }
        /// <summary>
        /// Returning null means no resource backs that BACnet object, and GetResource then returns
        /// null.
        /// </summary>
        protected abstract Type GetResourceType(ObjectType objectType, int objectInstance);

        // Mapping configuration Filename <=> Resource type (this enable dynamic resource management)
        public ReadOnlyDictionary<string, Type> ConfigurationBacnetResourceMapping { get; private set; }

        /// <summary>
        /// The outer key is each resource's runtime type and the inner key is its index. Both this
        /// and the filename map are guarded by locking on the dictionaries themselves.
        /// </summary>
        private Dictionary<Type, Dictionary<Int32, Resource>> m_Resources;
        // Allow quick look-up on resource by filename
        private Dictionary<String, Resource> m_FilenameToResourceMappings = new Dictionary<string, Resource>();

        private FileSystemMonitor m_FileSystemMonitor;

        // Keep configuration path as the base directory for configuration data/files
        private string m_ConfigurationPath;
        #endregion
    }

    // This must be inherited, but add ResourceCharacteristics support
    [AttributeUsage(AttributeTargets.Class)]
    public abstract class ResourceCharacteristicsAttribute : Attribute
    {
        /// <summary>
        /// ResourceName is the key under which BuildConfigurationBacnetResourceMapping stores the
        /// decorated type.
        /// </summary>
        public ResourceCharacteristicsAttribute(string resourceName)
        {
            ResourceName = resourceName;
        }

        public string ResourceName { get; private set; }
    }
    #endregion
}
