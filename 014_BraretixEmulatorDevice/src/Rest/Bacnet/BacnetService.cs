using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services;
using Braretix.Network.Data.Bacnet;
using Ninject;
using Braretix.Network.Data.Bacnet.Asn;
using System;
using System.Collections.Generic;
using System.Linq;
using Braretix.Shared.Tools;
using Braretix.Shared.Properties;
using Braretix.Emulator.Device.Model.Services.Bacnet;
using System.Data.Entity;
using Braretix.Emulator.Device.DatabaseService;
using Braretix.Emulator.Device.DatabaseService.Trending;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using NLog;
using Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus;

namespace Braretix.Emulator.Device.Rest.Bacnet
{
    /// <summary>
    /// Bac service 
    /// </summary>
    public class BacnetService : EmulatorService, IBacnetService
    {
        #region Construction 

        protected virtual Logger Logger { get { return LogManager.GetLogger("BacnetService"); } }

        /// <summary>
        /// Initializes a new instance of the <see cref="BacnetService"/> class.
        /// </summary>
        /// <param name="emulator">The device emulator.</param>
        public BacnetService(DeviceEmulator emulator) :
            base(emulator)
        {
            // By default, automatically send local date/time for the device
            RegisterAutoPropertyRead(ObjectType.Device, PropertyIdentifier.LocalDate, (instance) => DateInfo.FromSystemDate(System.DateTime.Now));
            RegisterAutoPropertyRead(ObjectType.Device, PropertyIdentifier.LocalTime, (instance) => TimeInfo.FromSystemDate(System.DateTime.Now));
        }


        #endregion

        #region FIELDS

        /// <summary>
        /// List the property that are handled automatically
        /// </summary>
        Dictionary<uint, Func<int, object>> m_PropertyAutoReadMethods = new Dictionary<uint, Func<int, object>>();

        #endregion

        #region PROPERTIES

        #endregion

        #region METHODS

        /// <summary>
        /// Registers a method responsible of returning the value of a property. This method will be called when a ReadProperty 
        /// service is requested on the given property.
        /// </summary>
        /// <param name="objectType">The type of object the method will be called for.</param>
        /// <param name="propertyId">The property identifier the method is supposed to return.</param>
        /// <param name="callback">The callback to use to read the value.</param>
        public void RegisterAutoPropertyRead(ObjectType objectType, PropertyIdentifier propertyId, Func<int, object> callback)
        {
            var key = ((uint)objectType << 16) | (uint)propertyId;
            m_PropertyAutoReadMethods.Add(key, callback);
        }

        /// <summary>
        /// Read the value of a property.
        /// </summary>
        /// <param name="objectType">The type of object.</param>
        /// <param name="objectInstance">The instance of the object.</param>
        /// <param name="propertyId">The property identifier.</param>
        /// <param name="arrayIndex">The index in case of array property.</param>
        /// <returns></returns>
        public byte[] ReadProperty(ObjectType objectType, int objectInstance, PropertyIdentifier propertyId, int arrayIndex)
        {
            //check if a special read method was registered for the requested property
            var key = ((uint)objectType << 16) | (uint)propertyId;
            if (m_PropertyAutoReadMethods.ContainsKey(key))
            {
                return AsnEncoder.Encode(m_PropertyAutoReadMethods[key](objectInstance));
            }

            // try to get the resource
            var resource = Emulator.GetService<ResourceManager>().GetResource(objectType, objectInstance);

            // handle general resource
            if (resource != null)
                return AsnEncoder.Encode(resource.ReadProperty(propertyId, arrayIndex));
            var property = Emulator.GetService<BacnetDatabase>()
                            .GetObject(objectType, objectInstance, false)
                            .Properties.GetPropertyFromIdentifier(propertyId);
            return AsnEncoder.Encode(property.Value is IConvertible && !property.ValueType.IsEnum ? Convert.ChangeType(property.Value, property.ValueType, System.Globalization.CultureInfo.InvariantCulture) : property.Value);
        }

        /// <summary>
        /// Write a property
        /// </summary>
        /// <param name="objectType">The type of BACnet object.</param>
        /// <param name="objectInstance">The instance of BACnet object.</param>
        /// <param name="propertyId">The property identifier.</param>
        /// <param name="arrayIndex">Index in case the property is an array.</param>
        /// <param name="priority">The priority in case the property is commandable.</param>
        /// <param name="value">The value to write.</param>
        public void WriteProperty(ObjectType objectType, int objectInstance, PropertyIdentifier propertyId, int arrayIndex, int priority, byte[] value)
        {
            //try to get a resource
			 var resource = Emulator.GetService<ResourceManager>().GetResource(objectType, objectInstance);


            // handle general resource and send this to the resource
            if (resource != null)
            {
                resource.WriteProperty(propertyId, arrayIndex, priority, value);
            }
            else
            {
                var property = (Emulator).GetService<BacnetDatabase>()
                    .GetObject(objectType, objectInstance, true)
                    .Properties.GetPropertyFromIdentifier(propertyId);
                if (priority <= 0)
                {
                    property.Value = AsnDecoder.Decode(property.ValueType, value);
                    return;
                }
                var priorityArray = (PriorityArray)Emulator.GetService<BacnetDatabase>()
                    .GetObject(objectType, objectInstance, true)
                    .Properties.GetPropertyFromIdentifier(PropertyIdentifier.PriorityArray)?
                    .Value;
                var extractedValue = AsnDecoder.Decode(property.ValueType, value);
                if (priorityArray == null)
                {
                    property.Value = AsnDecoder.Decode(property.ValueType, value);
                    return;
                }
                if (extractedValue == null)
                {
                    priorityArray.Priorities[priority - 1].RealProperty.IsNull = true;
                    return;
                }
                priorityArray.Priorities[priority - 1].Real = Convert.ToSingle(extractedValue);
            }
        }

        public byte[] ExecutePrivateTransfer(int privateTransferNumber, byte[] data)
        {
            switch (privateTransferNumber)
            {
                case 5: Emulator.GetService<StackBasedControlEngine>().ResetPersistentValues();
                    return new byte[0];
                case  6: return ExecuteReadWriteMemoryElementService(data);
                case 11: ClearObjectValuesAndOverrides(); return new byte[0];
                case 2: Emulator.GetService<Engine.EngineService>().StartDebugger(); break;
                case 3: break;
                case 4: break;
                default:
                    break;
            }

            return new byte[0];
        }

        private byte[] ExecuteReadWriteMemoryElementService(byte[] data)
        {
            var returnValue = new byte[11];
            returnValue[0] = data[0];
            returnValue[6] = data[6];
            //data[0] = memory element type
            var index = BinaryConverter.ToInt32(data, 1, Endianness.LittleEndian);
            //index = memory element index
            if (data[6] == 0)
            {
                //data[6] - read operation flag (0 - read, 1 - write)
                var readBuffer = ReadMemoryElement(data[0], index);
                Array.Copy(readBuffer, 0, returnValue, 1 + 6, readBuffer.Length);
            }
            else
            {
                //data[7] - data to write
                WriteMemoryElement(data[0], index, BinaryConverter.ToSingle(data, 7, Endianness.LittleEndian));
            }
            return returnValue;
        }


        private byte[] ReadMemoryElement(int memoryElementType, int index)
        {
            return BinaryConverter.GetBytes(this.Emulator.GetService<StackBasedControlEngine>().ReadMemoryElementValue(memoryElementType, index));
        }

        private void WriteMemoryElement(int memoryElementType, int index, float value)
        {
            this.Emulator.GetService<StackBasedControlEngine>().WriteMemoryElementValue(memoryElementType, index, value);
        }

        public IEnumerable<object> ReadPropertyMultiple(IEnumerable<ObjectPropertyReference> objectPropertyReferenceList)
        {
            var returnValue = new List<object>();
            foreach (var objectPropertyReference in objectPropertyReferenceList)
            {
                try
                {
                    var propResult =
                        ReadProperty(objectPropertyReference.ObjectIdentifier.ObjectType,
                            objectPropertyReference.ObjectIdentifier.InstanceId,
                            objectPropertyReference.PropertyIdentifier,
                            objectPropertyReference.PropertyArrayIndex);
                    returnValue.Add(propResult);
                }
                catch (FieldBusTransactionException exc)
                {
                    Logger.Error($"An error occured while reading property {objectPropertyReference.PropertyIdentifier} on object {objectPropertyReference.ObjectIdentifier}");
                    returnValue.Add(exc);
                }
            }

            return returnValue;
        }

        public void WritePropertyMultiple(IEnumerable<Tuple<ObjectPropertyReference, int, byte[]>> objectPropertyReferenceList)
        {
            foreach (var objectPropertyReference in objectPropertyReferenceList)
            {

                WriteProperty(objectPropertyReference.Item1.ObjectIdentifier.ObjectType,
                        objectPropertyReference.Item1.ObjectIdentifier.InstanceId,
                        objectPropertyReference.Item1.PropertyIdentifier,
                        objectPropertyReference.Item1.PropertyArrayIndex,
                        objectPropertyReference.Item2,
                        objectPropertyReference.Item3
                        );
            }
        }

        /// <summary>
        /// Reads the trend logs.
        /// </summary>
        /// <param name="objectType">Type of the object.</param>
        /// <param name="objectInstance">The object instance.</param>
        /// <param name="start">The start.</param>
        /// <param name="stop">The stop.</param>
        /// <param name="limit">The records limit.</param>
        /// <param name="dataOnly">if set to <c>true</c> [data only].</param>
        /// <param name="descending">if set to <c>true</c> [descending].</param>
        /// <returns>
        /// The trend logs
        /// </returns>
        public IEnumerable<TrendLogRecord> ReadTrendLogs(ObjectType objectType, int objectInstance, System.DateTime? start, System.DateTime? stop, int limit, bool dataOnly, bool descending)
        {
            using (var ctx = new DeviceEmulatorContext())
            {
                // create query
                var query = ctx.TrendLogRecords.Include(x => x.StatusFlags)
                    .Where(trendLogRecord => ((int)trendLogRecord.BacnetObjectIdentifier.ObjectType) == ((int)objectType) &&
                                                                trendLogRecord.BacnetObjectIdentifier.InstanceId == objectInstance &&
                                                                trendLogRecord.TimeStamp >= (start ?? System.DateTime.MinValue) &&
                                                                trendLogRecord.TimeStamp <= (stop ?? System.DateTime.Now));
                query = (descending) ? query.OrderByDescending(rec => rec.TrendLogId) : query.OrderBy(rec => rec.TrendLogId);
                query = query.Take(limit);

                // send result
                return query.ToList().Select(rec => rec.ToTrendLogRecord());
            }

        }

        /// <summary>
        /// Clears the overrides.
        /// </summary>
        public void ClearObjectValuesAndOverrides()
        {
            var resources = Emulator.GetService<ResourceManager>().GetAllResources<IBacnetResource>();
            foreach (var res in resources)
            {
                res.ClearValuesAndOverrides();
            }
        }

        public IEnumerable<object> GetOverriddenResources()
        {
            return new List<object>();
        }

        #endregion
    }
}
