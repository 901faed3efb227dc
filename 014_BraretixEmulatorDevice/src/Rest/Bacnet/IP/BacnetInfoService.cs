/*
 * Answers an information request for an emulated BACnet device. It names the three REST endpoints
 * the emulator offers and takes its controller and model names from the device template for the
 * model type given at construction.
 */
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Rest;
using Braretix.Emulator.Device.Model.Services;
using System.Collections.Generic;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;

namespace Braretix.Emulator.Device.Rest.Bacnet.IP
{
    /// <summary>
    /// Information device service. 
    /// </summary>
    public abstract class BacnetInfoService : EmulatorService, IInfoProvider
    {
        #region Properties

        /// <summary>
        /// Gets the device template manager.
        /// </summary>
        public abstract DeviceTemplateManager DeviceTemplateManager { get; }

        /// <summary>
        /// Set once by the constructor; it is the key used to look up the device template.
        /// </summary>
        public string ModelType { get; private set; }
        #endregion

        #region Construction and Initialization

        public BacnetInfoService(DeviceEmulator emulator, string modelType) : base(emulator)
        {
            ModelType = modelType;
        }

        #endregion

        #region METHODS

        /// <summary>
        /// Looks up the template for ModelType twice, once per name field. If the template's model
        /// name were "X", ControllerName would be "X" and ModelName "X (Emulator)". DeviceVersion
        /// is fixed at "2.0".
        /// </summary>
        public Model.Services.Info GetInfo(int depth)
        {
            // Each call builds a new Info object.
            return new Model.Services.Info
            {
                SupportedServices = new List<SupportedService>
                {
                    new SupportedService {ServiceType = "BacnetDevice", ServiceName = "/info/bacnet"},
                    new SupportedService {ServiceType = "DeviceInfo", ServiceName = "/info/device"},
                    new SupportedService {ServiceType = "FileRepository", ServiceName = "/files"}
                },
                ControllerName = DeviceTemplateManager.GetTemplateForModelType(ModelType).ModelName,
                ModelType = ModelType,
                ModelName = DeviceTemplateManager.GetTemplateForModelType(ModelType).ModelName + " (Emulator)",
                DeviceVersion = "2.0",
            };
        }

        #endregion
    }
}
