using System;

namespace Braretix.Emulator.Device.Model.Services
{
    /// <summary>
    /// Base information provider interface
    /// </summary>
    public interface IInfoProvider
    {
        /// <summary>
        /// Get collected information about supported resources, files, modules, etc.
        /// </summary>
        Info GetInfo(int depth);
    }

    /// <summary>
    /// Base interface for all services
    /// </summary>
    public interface IEmulatorService
    {
        /// <summary>
        /// Event handler for when this service has been successfully started
        /// </summary>
        event EventHandler Started;

        /// <summary>
        /// Event handler for when this service has been successfully stopped
        /// </summary>
        event EventHandler Stopped;
        
        /// <summary>
        /// Indicates if this service is running
        /// </summary>
        bool Running { get; }
        
        /// <summary>
        /// Start this service
        /// </summary>
        void Start();
        
        /// <summary>
        /// Stop this service 
        /// </summary>
        void Stop();
    }
}
