/*
 * Sets up an emulated BACnet MS/TP controller, supplying the BACnet template manager and an MS/TP
 * resource manager. During initialisation it registers an info service and an MS/TP control
 * engine, binds the info service as IInfoProvider, and creates file objects 1, 2, 5, 6 and 7 plus
 * device object 1 in the BACnet database. It then makes sure each file object's backing file
 * reaches a minimum size filled with 0xFF, creates the system/dbfiles folder, and builds a
 * resource conversion mediator over file object 1's backing file.
 */
#region Imports

using System;
using System.IO;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Configuration.MSTP;
using Braretix.Emulator.Device.Configuration.MSTP.Conversion;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.Model.IoC;
using Braretix.Emulator.Device.Model.Services;
using Braretix.Emulator.Device.Rest.Bacnet.MSTP;
using Braretix.Gpl.Model.Platforms.Bacnet;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;
using Braretix.Network.Data.Bacnet;
using Ninject;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.FileSystem;
#endregion

namespace Braretix.Emulator.Device.DeviceEmulators.MSTP
{
    /// <summary>
    /// Represents a Bacnet MS/TP controller emulator.
    /// </summary>
    public class BacnetMSTPDeviceEmulator : BacnetDeviceEmulator
    {
        #region Member Attributes

        /// <summary>
        /// Created at the end of OnInitializing, so it is null before initialisation runs.
        /// </summary>
        private ResourceConversionMediator m_ResourceConversionMediator;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="modelType">The model type of the device model to instanciate.</param>
        public BacnetMSTPDeviceEmulator(string modelType) :
            base(modelType)
        {
        }

        #endregion

        #region Template Management

        public override DeviceTemplateManager DeviceTemplateManager
        {
            get { return BacnetDeviceTemplateManager.Instance; }
        }

        #endregion

        #region IDeviceEmulator Overrides

        protected override void OnInitializing()
        {
            // Create the services here (can't create them in RegisterServices because the Device instance doesn't exist at that point).
            BacnetMSTPInfoService info = new BacnetMSTPInfoService(this, ModelType);

            BacnetMstpControlEngine controlEngine = new BacnetMstpControlEngine(this);

            // Register services
            RegisterService(info);
            RegisterService(controlEngine);

            // Register IInfoProvider implementation
            IoCKernel.Instance.Bind<IInfoProvider>().ToConstant(info);


            // Initialize BAC file instances
            GetService<BacnetDatabase>().GetObject (ObjectType.File, 1, true);
            GetService<BacnetDatabase>().GetObject (ObjectType.File, 2, true);
            GetService<BacnetDatabase>().GetObject (ObjectType.File, 5, true);
            GetService<BacnetDatabase>().GetObject (ObjectType.File, 6, true);
            GetService<BacnetDatabase>().GetObject (ObjectType.File, 7, true);

            DeviceObject deviceObject = (DeviceObject)GetService<BacnetDatabase>().GetObject(ObjectType.Device, 1, true);
            deviceObject.ApplicationSoftwareVersion = "A:2.0.0.0";

            // Sizes are in bytes: 1024 * 100 gives 102,400 for file 1, and files 2, 5, 6 and 7 get
            // 4,096, 10,240, 20,480 and 20,480.
            InitializeBacnetFile(1, 1024 * 100);

            InitializeBacnetFile(2, 1024 * 4);

            InitializeBacnetFile(5, 1024 * 10);

            InitializeBacnetFile(6, 1024 * 20);

            InitializeBacnetFile(7, 1024 * 20);


            // Make sure the dbfiles directory exists.
            string dbfilesDirectory = System.IO.Path.Combine (GetService<FileSystemService> ().FilesRootFolder, "system", "dbfiles");
            // CreateDirectory also creates missing parent folders, so the system folder need not
            // exist beforehand.
            if (!System.IO.Directory.Exists (dbfilesDirectory))
            {
                System.IO.Directory.CreateDirectory (dbfilesDirectory);
            }

            // The path points at the same file InitializeBacnetFile(1, ...) prepared above.
            m_ResourceConversionMediator = new ResourceConversionMediator(
                this, 
                System.IO.Path.Combine (GetService<FileSystemService> ().FilesRootFolder, System.IO.Path.Combine ("bacnet", "file-objects", "1")));
        }

        private void InitializeBacnetFile(int instance, int size)
        {
            string filepath = Path.Combine (GetService<FileSystemService> ().FilesRootFolder, "bacnet", "file-objects", instance.ToString ());
            // A file shorter than size is written again with size bytes of 0xFF; one already at
            // least that long is left alone. Example: an existing 2,000-byte file 2 (size 4,096)
            // gets 4,096 bytes of 0xFF.
            if (!File.Exists (filepath) || new FileInfo (filepath).Length < size)
            {
                byte[] contents = BuildByteArray0xFF (size, 0xFF);
                this.GetService<FileSystemService>().WriteFile(Path.Combine("bacnet", "file-objects", instance.ToString()), contents);
            }
        }

        private byte[] BuildByteArray0xFF(int length, byte fill)
        {
            // Every byte is set to fill in the loop; the callers here pass 0xFF.
            byte[] buffer = (byte[])Array.CreateInstance(typeof(byte), length);
            for (int i = 0; i < buffer.Length; ++i)
            {
                buffer[i] = fill;
            }

            return buffer;
        }

        protected override ResourceManager CreateResourceManagerService(string rootFolder)
        {
            return new MstpResourceManager(this, rootFolder);
        }

        #endregion

    }
}
