/*
 * BACnet/IP variant of the emulator: it supplies the IP template manager and resource manager, and
 * through OnInitializing adds IP information, the IP control engine, a job service and a remote
 * device service to the common set.
 */
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Configuration.IP;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.Model.IoC;
using Braretix.Emulator.Device.Model.Services;
using Braretix.Emulator.Device.Model.Services.Bacnet;
using Braretix.Emulator.Device.Model.Services.Jobs;
using Braretix.Emulator.Device.Rest.Bacnet;
using Braretix.Emulator.Device.Rest.Bacnet.IP;
using Braretix.Emulator.Device.Rest.Jobs;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;
using Braretix.Gpl.Model.Platforms.IP;

namespace Braretix.Emulator.Device.DeviceEmulators.IP
{
    public class IPDeviceEmulator : BacnetDeviceEmulator
    {
        /// <summary>
        /// Returns a static instance, so it works even when read from the DeviceEmulator
        /// constructor before this class is constructed.
        /// </summary>
        public override DeviceTemplateManager DeviceTemplateManager
        {
            get
            {
                return IPDeviceTemplateManager.Instance;
            }
        }

        public IPDeviceEmulator( string modelType ) : base( modelType )
        {
        }

        /// <summary>
        /// Runs inside the BacnetDeviceEmulator constructor after the common services are
        /// registered, so these four start after them, and ModelType is already set.
        /// </summary>
        protected override void OnInitializing()
        {
            //Start specific IP services
            IPInfoService iPInfoService = new IPInfoService( this, ModelType );
            IPControlEngine ipControlEngine = new IPControlEngine( this );

            RegisterService( iPInfoService );
            RegisterService( ipControlEngine );

            // Each IoC binding hands out the same instance that was registered for start-up.
            IoCKernel.Instance.Bind<IInfoProvider>().ToConstant( iPInfoService );

            // The remote BACnet/IP devices this controller sees, discovered as jobs.
            JobService jobService = new JobService( this );
            RemoteDeviceService remoteDeviceService = new RemoteDeviceService( this );

            RegisterService( jobService );
            RegisterService( remoteDeviceService );

            IoCKernel.Instance.Bind<IJobService>().ToConstant( jobService );
            IoCKernel.Instance.Bind<IRemoteDeviceService>().ToConstant( remoteDeviceService );
        }

        protected override ResourceManager CreateResourceManagerService( string rootFolder )
        {
            return new IPResourceManager( this, rootFolder );
        }
    }
}
