using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.Bacnet
{
    /// <summary>
    /// Interface that provides access to Bacnet Object informations
    /// </summary>
    public interface IBacnetResource
    {
        /// <summary>
        /// Reports whether the object is in service.
        /// </summary>
        bool InService { get; }

        /// <summary>
        /// Handler to read a BACnet Property
        /// </summary>
        /// <param name="propertyId">BACnet Property Identifier</param>
        /// <param name="arrayIndex">Array index</param>
        object ReadProperty(PropertyIdentifier propertyId, int arrayIndex);

        /// <summary>
        /// Handler for write property request
        /// </summary>
        /// <param name="propertyId">BACnet</param>
        void WriteProperty(PropertyIdentifier propertyId, int arrayIndex, int priority, byte[] asnValue);

        /// <summary>
        /// Writes an already decoded value rather than raw ASN.1 bytes.
        /// </summary>
        void WriteProperty(PropertyIdentifier propertyId, int arrayIndex, int priority, object value);

        void ClearValuesAndOverrides();

        /// <summary>
        /// Hook run before a memory element is written, with the value and priority to be set.
        /// </summary>
        bool OnWritingProperty(int memoryElementType, int index, object valueToSet, int priority);
    }
}
