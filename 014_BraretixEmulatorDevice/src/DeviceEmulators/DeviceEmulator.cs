/*
 * Holds a device emulator's model type, its device template and an ordered list of services that
 * Start starts in registration order; subclasses supply the template manager. CreateEmulator picks
 * the concrete emulator by asking the IP template manager first and the BACnet one second.
 * SupportedEmulatorAttribute lets a class be tagged with one or more emulator types.
 */
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Emulator.Device.Model.Services;
using Braretix.Gpl.Model.Platforms.Bacnet;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;
using Braretix.Gpl.Model.Platforms.IP;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Braretix.Emulator.Device.DeviceEmulators
{
    [AttributeUsage( AttributeTargets.Class, AllowMultiple = true )]
    public class SupportedEmulatorAttribute : Attribute
    {
        public Type SupportedEmulatorType
        {
            get;
        }

        public SupportedEmulatorAttribute( Type supportedEmulatorType )
        {
            SupportedEmulatorType = supportedEmulatorType;
        }
    }

    public abstract class DeviceEmulator
    {
        #region Properties

        public string ModelType { get; private set; }

        public DeviceTemplate DeviceTemplate { get; private set; }

        public abstract DeviceTemplateManager DeviceTemplateManager { get; }
        #endregion

        #region Members

        private List<IEmulatorService> m_Services = new List<IEmulatorService>();

        #endregion

        public DeviceEmulator( string modelType )
        {
            ModelType = modelType;
            // DeviceTemplateManager is abstract and read in this base constructor, so overrides
            // must not depend on fields set in a subclass constructor.
            DeviceTemplate = DeviceTemplateManager.GetTemplateForModelType( ModelType );
        }

        public void RegisterService( IEmulatorService service )
        {
            m_Services.Add( service );
        }

        internal abstract bool IsEngineReady();

        public T GetService<T>() where T : IEmulatorService
        {
            // Returns the first registered service assignable to T, or default (null) when none
            // matches.
            return ( T ) m_Services.FirstOrDefault( service => service is T );
        }

        public void Start()
        {
            foreach ( IEmulatorService service in m_Services )
            {
                service.Start();
            }
        }

        /// <summary>
        /// A model type known to both managers becomes an IPDeviceEmulator because the IP check
        /// runs first; an unknown type throws NotSupportedException.
        /// </summary>
        public static DeviceEmulator CreateEmulator( string deviceModelType )
        {
            //Search is it an IP device ?
            if ( IPDeviceTemplateManager.Instance.GetTemplateForModelType( deviceModelType ) != null )
            {
                return new IPDeviceEmulator( deviceModelType );
            }

            if ( BacnetDeviceTemplateManager.Instance.GetTemplateForModelType( deviceModelType ) != null )
            {
                return new BacnetMSTPDeviceEmulator( deviceModelType );
            }

            throw new NotSupportedException( "The device model type " + deviceModelType + " is not supported" );
        }

        /// <summary>
        /// Returns false when the template has no requirements component; otherwise the requirement
        /// is matched without regard to case.
        /// </summary>
        public bool DoesDeviceSupportRequirements( string requirement )
        {
            RequirementsComponent component = ( RequirementsComponent ) DeviceTemplate.GetComponent( typeof( RequirementsComponent ) );
            if ( component == null )
            {
                return false;
            }

            return component.Requirements.Contains( requirement, StringComparer.InvariantCultureIgnoreCase );
        }
    }
}
