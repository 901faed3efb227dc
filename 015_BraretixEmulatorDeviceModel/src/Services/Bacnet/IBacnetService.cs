using Braretix.Network.Data.Bacnet;
using System;
using System.Collections.Generic;

namespace Braretix.Emulator.Device.Model.Services.Bacnet
{
    /// <summary>
    /// Bacnet service
    /// </summary>
    public interface IBacnetService
    {
        /// <summary>
        /// Read a BACnet property
        /// </summary>
        /// <param name="objectType">The object type</param>
        /// <param name="objectInstance">Object instance</param>
        /// <param name="propertyId">The property id</param>
        /// <param name="arrayIndex">Optional array index</param>
        /// <returns>The value of the property, formatted according to the BACnet specification</returns>
        byte[] ReadProperty(ObjectType objectType, int objectInstance, PropertyIdentifier propertyId, int arrayIndex);

        /// <summary>
        /// Write to a BACnet property
        /// </summary>
        /// <param name="objectType">The object type</param>
        /// <param name="objectInstance">Object instance</param>
        /// <param name="propertyId">The property id</param>
        /// <param name="arrayIndex">Optional array index. Negative or zero values mean the index is ignored</param>
        void WriteProperty(ObjectType objectType, int objectInstance, PropertyIdentifier propertyId, int arrayIndex, int priority, byte[] value);

        /// <summary>
        /// Private transfer
        /// </summary>
        /// <param name="privateTransferNumber">The private transfer number</param>
        /// <param name="data">The raw data to transfer</param>
        /// <returns>The raw transfered data</returns>
        byte[] ExecutePrivateTransfer(int privateTransferNumber, byte[] data);

        /// <summary>
        /// Read a list of object properties
        /// </summary>
        /// <param name="objectPropertyReferenceList">The list of references to retrieve</param>
        /// <returns>A list of returned objects corresponding to the different queried properties</returns>
        IEnumerable<object> ReadPropertyMultiple(IEnumerable<ObjectPropertyReference> objectPropertyReferenceList);

        /// <summary>
        /// Write a list of object properties
        /// </summary>
        /// <param name="objectPropertyReferenceList">The list of references to write. Index is the target index, or lower or equal to zero if the index is ignored</param>
        void WritePropertyMultiple(IEnumerable<Tuple<ObjectPropertyReference, int, byte[]>> objectPropertyReferenceList);
        
        /// <summary>
        /// Read trend log logs
        /// </summary>
        /// <param name="objectType">Trend log object type</param>
        /// <param name="objectInstance">Trend log instance</param>
        /// <param name="start">Optional start date. The start is not included in the results</param>
        /// <param name="stop">Optional end date. The end is not included in the results</param>
        /// <param name="limit">Optional number of results to return, in case not just all results are wanted</param>
        /// <param name="dataOnly">Optional instruction to return only trend log records with "Data" as the type</param>
        /// <param name="descending">Optional instruction to reverse the order of the results</param>
        /// <returns>List of trend log records</returns>
        IEnumerable<TrendLogRecord> ReadTrendLogs(ObjectType objectType, int objectInstance, System.DateTime? start, System.DateTime? stop, int limit, bool dataOnly, bool descending);

        /// <summary>
        /// Resets all BACnet object values & overrides
        /// </summary>
        void ClearObjectValuesAndOverrides();

        /// <summary>
        /// Gets a list of all the currently overridden resources
        /// </summary>
        /// <returns>List of resource references</returns>
        IEnumerable<object> GetOverriddenResources();
    }
}
