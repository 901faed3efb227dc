/*
 * Base for BACnet device emulators. The constructor points the data directory at a per-model
 * folder, compacts the database there, and builds and registers the common services. It then lets
 * a subclass add its own services through OnInitializing and asks program object 1 to load.
 * Registration order is the order in which DeviceEmulator.Start later starts the services, and
 * IsEngineReady reads readiness from that same program object's state.
 */
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Configuration.Persistency;
using Braretix.Emulator.Device.DatabaseService;
using Braretix.Emulator.Device.Model.IoC;
using Braretix.Emulator.Device.Model.Services;
using Braretix.Emulator.Device.Model.Services.Bacnet;
using Braretix.Emulator.Device.Model.Services.Engine;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.FileSystem;
using Braretix.Emulator.Device.Rest;
using Braretix.Emulator.Device.Rest.Bacnet;
using Braretix.Emulator.Device.Rest.Bacnet.IP;
using Braretix.Emulator.Device.Rest.Engine;
using Braretix.Gpl.Model.Platforms.IP;
using Braretix.Network.Data.Bacnet;
using System;
using System.IO;
using System.Timers;

namespace Braretix.Emulator.Device.DeviceEmulators
{
    public abstract class BacnetDeviceEmulator : DeviceEmulator
    {
        /// <summary>
        /// Called from this class's constructor, before the subclass constructor body runs, with
        /// the per-model files folder.
        /// </summary>
        protected abstract ResourceManager CreateResourceManagerService( string rootFolder );

        public BacnetDeviceEmulator( string modelType ) : base( modelType )
        {
            FileSystemService fileSystemService = new FileSystemService( this );

            // Directory separators in the model name become dashes so the name forms a single
            // folder level, e.g. "A/B" gives the folder "A-B".
            string deviceModelType = DeviceTemplateManager.GetTemplateForModelType( modelType ).ModelName;
            deviceModelType = deviceModelType.Replace( Path.DirectorySeparatorChar, '-' );
            deviceModelType = deviceModelType.Replace( Path.AltDirectorySeparatorChar, '-' );
            fileSystemService.FilesRootFolder = Helper.AppDataDirectory;
            fileSystemService.FilesRootFolder = Path.Combine( fileSystemService.FilesRootFolder, deviceModelType );

            // Must be set before DeviceEmulatorContext is created, since its setup reads
            // DataDirectory to place the SQLite file.
            AppDomain.CurrentDomain.SetData( "DataDirectory", fileSystemService.FilesRootFolder );

            //Setup db
            using ( var context = new DeviceEmulatorContext() )
            {
                // Disposing the context releases the connection that the maintenance call opened.
                context.MaintainDatabase();
            }

            // REST Services
            TimeService timeService = new TimeService( this );
            ResourceManager resourceManager = CreateResourceManagerService( fileSystemService.FilesRootFolder );
            RestService restService = new RestService( this );
            BacnetDatabase bacnetService = new BacnetDatabase( this );
            BacnetService bacnetRestService = new BacnetService( this );
            EngineService engineService = new EngineService( this );
            PersistencyManagementService persistencyManagementService = new PersistencyManagementService( this );

            RegisterService( fileSystemService );
            RegisterService( timeService );
            RegisterService( restService );
            RegisterService( bacnetService );
            RegisterService( resourceManager );
            RegisterService( bacnetRestService );
            RegisterService( engineService );
            RegisterService( persistencyManagementService );

            // These bindings hand out the same instances that were registered, so IoC lookups and
            // GetService share one object per service.
            IoCKernel.Instance.Bind<IFileSystemService>().ToConstant( fileSystemService );
            IoCKernel.Instance.Bind<IBacnetService>().ToConstant( bacnetRestService );
            IoCKernel.Instance.Bind<IEngineService>().ToConstant( engineService );

            // Subclasses register their extra services here, after the common ones, so those
            // services start later.
            OnInitializing();

            // The cast expects program object 1 to be an EmulatorProgram; setting ProgramChange to
            // Load requests the load once all services exist.
            EmulatorProgram program = ( EmulatorProgram ) bacnetService.GetObject( ObjectType.Program, 1, true );
            program.ProgramChange = ProgramRequest.Load;
        }

        protected virtual void OnInitializing()
        {
        }

        internal override bool IsEngineReady()
        {
            BacnetDatabase bacnetService = GetService<BacnetDatabase>();
            EmulatorProgram program = ( EmulatorProgram ) bacnetService.GetObject( ObjectType.Program, 1, true );

            return ( program.ProgramState == ProgramState.Running );
        }
    }
}
