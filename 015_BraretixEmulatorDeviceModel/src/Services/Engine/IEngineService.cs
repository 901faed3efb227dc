using System;
using System.Collections.Generic;
using System.Linq;

namespace Braretix.Emulator.Device.Model.Services.Engine
{
    /// <summary>
    /// Engine interface
    /// </summary>
    public interface IEngineService
    {
        /// <summary>
        /// Starts the debugger
        /// </summary>
        void StartDebugger();

        /// <summary>
        /// Stops the debugger
        /// </summary>
        void StopDebugger();

        /// <summary>
        /// Gets the list of resources from the debugger
        /// </summary>
        /// <returns>List of <see cref="IResourceInfo"/></returns>
        IEnumerable<IResourceInfo> GetResourceList();

        /// <summary>
        /// Resets all the persistent variables in the application
        /// </summary>
        void ResetPersistency();

        /// <summary>
        /// Resets a persistent variable
        /// </summary>
        /// <param name="index">Index to reset</param>
        void ResetPersistency(int index);

        /// <summary>
        /// Override a resource value
        /// </summary>
        /// <param name="index">Index of the resource</param>
        /// <param name="value">Value to write</param>
        void OverrideNetworkValue(int index, float value);
        
        /// <summary>
        /// Indicates if the config manager is busy
        /// </summary>
        /// <returns>Busy or not</returns>
        bool IsConfigManagerBusy();

        /// <summary>
        /// Read a list of resource properties
        /// </summary>
        /// <param name="references">List of references to read</param>
        /// <returns>List of read values</returns>
        IEnumerable<ResourcePropertyReference> ReadResourceMultiple(IEnumerable<ResourcePropertyReference> references);

        /// <summary>
        /// Sets an net resource value
        /// </summary>
        /// <param name="index">Index of resource</param>
        /// <param name="value">Value to set</param>
        void SetTimer(int index, int value);

        /// <summary>
        /// Sets an internal timer value
        /// </summary>
        /// <param name="index">Index of resource</param>
        /// <param name="value">Time to set</param>
        void SetInternalTimer(int index, int value);
    }
}
