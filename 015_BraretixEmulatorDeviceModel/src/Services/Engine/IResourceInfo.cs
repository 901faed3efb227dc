namespace Braretix.Emulator.Device.Model.Services.Engine
{
    /// <summary>
    /// Information about a resource of the engine
    /// </summary>
    public interface IResourceInfo
    {
        /// <summary>
        /// Resource type
        /// </summary>
        string ResourceType { get; }

        /// <summary>
        /// BACnet object type of the resource
        /// </summary>
        string BacnetObjectType { get; }

        /// <summary>
        /// Resource name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Resource number
        /// </summary>
        int Number { get; }

        /// <summary>
        /// Resource CRC
        /// </summary>
        uint Crc { get; }
    }
}
