using System;
using System.Collections.Generic;
using System.Linq;

using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.Services;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;
using Newtonsoft.Json.Linq;
using RestSharp;

namespace Braretix.Network.Data.Rest.Services.V2.Bacnet
{
    /// <summary>
    /// Define the class for device which implement BACnet protocol on top of the REST.
    /// This class implements the standard BACnet device object with the specific hypermedia and
    /// BACnet object collection loader.
    /// </summary>
    public class RestBacnetService : RestService, IBacnetService, IRemoteBacnetService
    {
        private DeviceObject m_DeviceObject = null;
        private DeviceStatus m_CurrentState = DeviceStatus.NotSet;

        /// <summary>
        /// Gets the device status.
        /// </summary>
        public DeviceStatus State { get {
            // The status is read lazily on first access. After that the cached value is returned
            // until RefreshState is called again.
            if (m_CurrentState == DeviceStatus.NotSet)
                RefreshState();

            return m_CurrentState;
        } }

        /// <summary>
        /// Gets the device instance.
        /// </summary>
        public int DeviceInstance { get { return DeviceObject.ObjectIdentifier.InstanceId; } }

        /// <summary>
        /// Gets the device object.
        /// </summary>
        public DeviceObject DeviceObject
        {
            get
            {
                // This is resolved once from the collection and cached. If no DeviceObject exists
                // yet it stays null and the lookup repeats on the next access.
                if (m_DeviceObject == null)
                    m_DeviceObject = Objects.OfType<DeviceObject>().FirstOrDefault();

                return m_DeviceObject;
            }
        }

        /// <summary>
        /// Gets the collection of <see cref="StandardBacnetObject"/>.
        /// </summary>
        public GenericNetworkObjectCollection<StandardBacnetObject> Objects { get; } = null;

        /// <summary>
        /// Gets the device MAC address on the BACNet network.
        /// </summary>
        public byte[] MacAddress { get { return new byte[0]; } }

        /// <summary>
        /// Gets the local device ID.
        /// </summary>
        public int LocalDeviceId { get { return 0; } }
        
        /// <summary>
        /// Initializes a new instance of the <see cref="RestBacnetService"/> class.
        /// </summary>
        /// <param name="owner">The owner of this service.</param>
        public RestBacnetService(INetworkObject owner) : base(owner)
        {
            Objects = new GenericNetworkObjectCollection<StandardBacnetObject>(owner);
            Objects.CollectionLoader = new Services.Common.Bacnet.RestBacnetObjectCollectionLoader();
        }

        /// <summary>
        /// Query the new device status and notify if a change occurred.
        /// </summary>
        public void RefreshState()
        {
            var deviceIdentifier = new ObjectIdentifier(ObjectType.Device, 4194303);

            //Keep the old device status to detect the change.
            DeviceStatus oldStatus = m_CurrentState; 
            Exception exception = null;

            try
            {
                // Instance 4194303 is the BACnet wildcard device instance, so the read targets the
                // controller's own device object whatever its real instance number. The 10000
                // timeout is passed on as NetworkTimeOut.
                m_CurrentState = ReadObjectProperty<DeviceStatus>(deviceIdentifier, PropertyIdentifier.SystemStatus, -1, 10000);
            }
            catch (Exception ex)
            {
                // Any read failure counts as Unreachable, and the exception is kept so the
                // notification can report an error and whether it was a failed login.
                m_CurrentState = DeviceStatus.Unreachable;
                exception = ex;
            }

            var communicationService = Owner.GetService<IRestCommunicationService>();

            // Listeners are notified only on a real change, and only when the owner exposes a
            // communication service. The first refresh from NotSet always counts as a change.
            if (oldStatus != m_CurrentState && communicationService != null)
                communicationService.NotifyConnectionStateChanged(new ConnectionStateChangedEventArgs((m_CurrentState != DeviceStatus.Unreachable), Owner, exception != null, HasAuthenticationFailed(exception)));
        }

        /// <summary>
        /// Determine if the exception was caused by an authentication request.
        /// </summary>
        /// <param name="exception">The exception to check.</param>
        /// <returns>True if it was caused by authenticatino, false otherwise.</returns>
        private static bool HasAuthenticationFailed(Exception exception)
        {
            if (exception != null)
            {
                // Aggregate exceptions are flattened so that a failed login nested in any task
                // layer is found, not only the first inner exception.
                if (exception is System.AggregateException)
                {
                    foreach (var ex in (exception as System.AggregateException).Flatten().InnerExceptions)
                    {
                        // The match is a lower-cased substring test on the message text, so it
                        // depends on the exact wording "authentication failed.".
                        if (ex.Message.ToLower().Contains("authentication failed."))
                            return true;
                    }
                }
                // Non-aggregate exceptions and the innermost cause of an aggregate are also
                // checked. For a wrapper such as BacnetException this is the original error.
                var baseException = exception.GetBaseException();
                if (baseException != null && baseException.Message.ToLower().Contains("authentication failed."))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Read the specified property of the object using its specified type.
        /// </summary>
        /// <param name="objectIdentifier">The ObjectIdentifier of the object to read.</param>
        /// <param name="prop">The property identifier of the property to read.</param>
        /// <param name="valueType">The type of the property to read.</param>
        /// <returns>Return the value of the property.</returns>
        public object ReadObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, Type valueType)
        {
            return ReadObjectProperty(objectIdentifier, prop, valueType, -1, -1);
        }

        /// <summary>
        /// Read the specified property of the object using its specified type.
        /// </summary>
        /// <param name="objectIdentifier">The ObjectIdentifier of the object to read.</param>
        /// <param name="prop">The property identifier of the property to read.</param>
        /// <param name="valueType">The type of the property to read.</param>
        /// <param name="propertyArrayIndex">The array index of the property to read, or -1.</param>
        /// <param name="timeOut">Read timeout in seconds.</param>
        /// <returns>Return the value of the property.</returns>
        public object ReadObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, Type valueType, int propertyArrayIndex, int timeOut)
        {
            try
            {
                var readHelper = (RestReadPropertyHelper)CreateReadPropertyHelper();
                readHelper.NetworkTimeOut = timeOut;

                var ppRef = new ObjectPropertyReference(objectIdentifier, prop, propertyArrayIndex, valueType);
                return readHelper.ReadProperty(ppRef);
            }
            catch (Exception ex)
            {
                // Every failure, including a null helper when the owner is not an IDevice, is
                // rethrown wrapped in BacnetException with the cause as inner exception.
                throw new BacnetException("Unable to read the specified object property.", ex);
            }
        }

        /// <summary>
        /// Read the specified property of the object and cast the value in the specified type.
        /// </summary>
        /// <typeparam name="T">The type to cast the property value.</typeparam>
        /// <param name="objectIdentifier">The ObjectIdentifier of the object to read.</param>
        /// <param name="prop">The property identifier of the property to read.</param>
        /// <returns>Return the value of the property.</returns>
        public T ReadObjectProperty<T>(ObjectIdentifier objectIdentifier, PropertyIdentifier prop)
        {
            return ReadObjectProperty<T>(objectIdentifier, prop, -1, -1);
        }

        /// <summary>
        /// Read the specified property of the object and cast the value in the specified type.
        /// </summary>
        /// <typeparam name="T">The type to cast the property value.</typeparam>
        /// <param name="objectIdentifier">The ObjectIdentifier of the object to read.</param>
        /// <param name="prop">The property identifier of the property to read.</param>
        /// <param name="propertyArrayIndex">The array index of the property to read, or -1.</param>
        /// <param name="timeOut">Read timeout in seconds.</param>
        /// <returns>Return the value of the property.</returns>
        public T ReadObjectProperty<T>(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, int propertyArrayIndex, int timeOut)
        {
            object result = ReadObjectProperty(objectIdentifier, prop, typeof(T), propertyArrayIndex, timeOut);

            // A null result becomes default(T), so for value types a missing value cannot be told
            // apart from a real zero or false.
            if (result == null)
                return default(T);

            // This is a direct cast, not a conversion, so the decoded object must already be of
            // type T or its boxed form.
            return (T)result;
        }

        /// <summary>
        /// Read the specified properties of the specified object id.
        /// </summary>
        /// <param name="bacnetObjectIdentifier">The object id to read.</param>
        /// <param name="properties">The properties to read.</param>
        /// <returns>A dictionary with the result of the read operation.</returns>
        public Dictionary<PropertyIdentifier, object> ReadObjectProperties(ObjectIdentifier bacnetObjectIdentifier, params PropertyIdentifier[] properties)
        {
            var propertyReferences = new List<ObjectPropertyReference>();
            foreach (var property in properties)
            {
                propertyReferences.Add(new ObjectPropertyReference(bacnetObjectIdentifier, property));
            }

            var values =  ReadObjectProperties(propertyReferences);
            
            var result = new Dictionary<PropertyIdentifier, object>();
            foreach (var item in values)
            {
                // Keys are reduced to the property identifier alone. Two references that differ
                // only by array index would collide, and Add throws on the duplicate.
                result.Add(item.Key.PropertyIdentifier, item.Value);
            }
            return result;
        }

        /// <summary>
        /// Read multiple properties value.
        /// </summary>
        /// <param name="properties">The properties to read.</param>
        /// <returns>A dictionary containing the object property reference (as key) and the associated value.</returns>
        public Dictionary<ObjectPropertyReference, object> ReadObjectProperties(IEnumerable<ObjectPropertyReference> properties)
        {
            return CreateReadPropertyHelper().ReadObjectProperties(properties);
        }

        /// <summary>
        /// Write the specified property value on the device for the specified object.
        /// </summary>
        /// <param name="objectIdentifier">The object to write.</param>
        /// <param name="prop">The property identifier of the specify object.</param>
        /// <param name="value">The value to write.</param>
        public void WriteObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, object value)
        {
            WriteObjectProperty(objectIdentifier, prop, value, -1, -1, -1);
        }

        /// <summary>
        /// Write the specified property value on the device for the specified object.
        /// </summary>
        /// <param name="objectIdentifier">The object to write.</param>
        /// <param name="prop">The property identifier of the specify object.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="priority">The simulation level.</param>
        /// <param name="propertyArrayIndex">The array index of the property to write, or -1.</param>
        /// <param name="timeOut">Writ estimeout in seconds.</param>
        public void WriteObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, object value, int priority, int propertyArrayIndex, int timeOut)
        {
            // This cast throws if the owner is not an IDevice. The read path returns null instead
            // of throwing.
            var writeHelper = new RestWritePropertyHelper((IDevice)Owner)
            {
                NetworkTimeOut = timeOut
            };

            var ppref = new ObjectPropertyReference(objectIdentifier, prop, propertyArrayIndex);
            // -1 for priority, array index or timeout is passed through as "not specified".
            writeHelper.WriteObjectProperties(new Tuple<ObjectPropertyReference, int, object>[] { 
                Tuple.Create(ppref, priority, value)
            });
        }

        /// <summary>
        /// Write the specified property values on the device.
        /// </summary>
        /// <param name="properties">The properties values to write.</param>
        public void WriteObjectProperties(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var writeHelper = new RestWritePropertyHelper((IDevice)Owner);
            writeHelper.WriteObjectProperties(properties);
        }

        /// <summary>
        /// Check if a remote device instance is valid on the netword.
        /// </summary>
        /// <param name="deviceInstance">The remote device instance to check.</param>
        /// <returns>True if the device instance is valid, false otherwise.</returns>
        public bool IsRemoteDeviceInstanceValid(int deviceInstance)
        {
            var request = new GenericGetRequest();
            request.ApiVersions = new uint[] { 2 };
            request.ResourcePath = string.Format("services/bacnet/remote/devices/{0}/connection-status", deviceInstance);

            try
            {
                var response = SendRequest(request);
                // Only an "Online" status, compared case-insensitively, counts as valid. Any
                // request, parse or cast error yields false rather than throwing.
                return string.Equals((string)JObject.Parse(response.Content).SelectToken("$value"), "Online", StringComparison.InvariantCultureIgnoreCase);
            }
            catch (Exception)
            {
                return false;
            }
        }

        #region IBacnetService interface implementation

        /// <summary>
        /// Create a read property helper.
        /// </summary>
        /// <returns>delegate object.</returns>
        public ReadPropertyHelper CreateReadPropertyHelper()
        {
            var device = this.Owner as IDevice;

            // This returns null when the owner is not a device, so callers that dereference the
            // result must handle that.
            if (device == null)
                return null;

            return new RestReadPropertyHelper(device);
        }

        /// <summary>
        /// The v2 API carries no unconfirmed private transfers; only v1 devices are debugged through them.
        /// </summary>
        public IUnconfirmedPrivateTransferManager CreateUnconfirmedPrivateTransferManager()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Gets the BACNet object using the type of the object and his instance id.
        /// </summary>
        /// <typeparam name="T">The type of the BACNet object.</typeparam>
        /// <param name="instanceId">The id of the object.</param>
        /// <returns>The matching BACnet object.</returns>
        public T GetObject<T>(int instanceId) where T : StandardBacnetObject
        {
            // Returns null when no object of type T has that instance id.
            return(T) Objects.FirstOrDefault(sbo => sbo is T && sbo.ObjectIdentifier.InstanceId == instanceId);
        }

        /// <summary>
        /// Gets the BACNet object using his object identifier.
        /// </summary>
        /// <param name="identifier">The object identifier.</param>
        /// <returns>The matching BACnet object.</returns>
        public StandardBacnetObject GetObject(ObjectIdentifier identifier)
        {
            return Objects.FirstOrDefault(sbo => sbo.ObjectIdentifier == identifier);
        }
        #endregion

        #region IRemoteBacnetService interface implementation
        /// <summary>
        /// Write the specified property values on the remote device.
        /// </summary>
        /// <param name="deviceInstance">The remote device to write.</param>
        /// <param name="properties">The properties values to write.</param>
        public void WriteRemoteObjectProperties(int deviceInstance, IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var writeHelper = new RestWritePropertyHelper((IDevice)Owner);
            writeHelper.WriteRemoteObjectProperties(deviceInstance, properties);
        }

        /// <summary>
        /// Write the specified property value on the specified remote device object.
        /// </summary>
        /// <param name="deviceInstance">The remote device to write.</param>
        /// <param name="objectIdentifier">The object to write.</param>
        /// <param name="prop">The property identifier of the specify object.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="priority">The simulation level.</param>
        /// <param name="propertyArrayIndex">The array index of the property to write, or -1.</param>
        /// <param name="timeOut">The write timeout in seconds.</param>
        public void WriteRemoteObjectProperty(int deviceInstance, ObjectIdentifier objectIdentifier, PropertyIdentifier prop, object value, int priority, int propertyArrayIndex, int timeOut)
        {
            var writeHelper = new RestWritePropertyHelper((IDevice)Owner)
            {
                NetworkTimeOut = timeOut
            };

            var ppref = new ObjectPropertyReference(objectIdentifier, prop, propertyArrayIndex);
            writeHelper.WriteRemoteObjectProperties(deviceInstance, new Tuple<ObjectPropertyReference, int, object>[] {
                Tuple.Create(ppref, priority, value)
            });
        }
        #endregion

        #region Services the v2 REST API does not offer
        // The v2 API has no route for private transfers, file objects, program changes or
        // reinitialization: these throw NotSupportedException.
        public byte[] SendPrivateData(int serviceNumber, byte[] data) { throw new NotSupportedException("Private transfers are not offered by the REST API v2."); }

        public byte[] SendPrivateData(int serviceNumber, byte[] data, int retryCount, int retryTimer) { return SendPrivateData(serviceNumber, data); }

        public byte[] ReadDeviceFile(int fileInstanceId, int startPosition, int count, bool streamAccess) { throw new NotSupportedException("File objects are not offered by the REST API v2."); }

        public void WriteDeviceFile(int fileInstanceId, int startPosition, bool streamAccess, byte[] data) { throw new NotSupportedException("File objects are not offered by the REST API v2."); }

        public void SendProgramChangeRequest(int programInstanceId, ProgramRequest request, int pollInterval, int timeOut) { throw new NotSupportedException("Program changes are not offered by the REST API v2."); }

        /// <summary>
        /// The device's own date and time: the Local_Date and Local_Time of its device object.
        /// </summary>
        public System.DateTime GetDateTime()
        {
            var day = (DateInfo)ReadObjectProperty(DeviceObject.ObjectIdentifier, PropertyIdentifier.LocalDate, typeof(DateInfo));
            var time = (TimeInfo)ReadObjectProperty(DeviceObject.ObjectIdentifier, PropertyIdentifier.LocalTime, typeof(TimeInfo));
            return new System.DateTime(day.Year, day.Month, day.Day, time.Hour, time.Minute, time.Second);
        }

        /// <summary>
        /// Writes the host's current time and date to the device, as the v1 service does.
        /// </summary>
        public void SynchronizeDateTime(bool useCurrentTime)
        {
            var now = System.DateTime.Now;
            WriteObjectProperty(DeviceObject.ObjectIdentifier, PropertyIdentifier.LocalTime, TimeInfo.FromSystemDate(now));
            WriteObjectProperty(DeviceObject.ObjectIdentifier, PropertyIdentifier.LocalDate, DateInfo.FromSystemDate(now));
        }

        public void Reinitialize(ReinitializationState state, string password) { throw new NotSupportedException("Reinitialization is not offered by the REST API v2."); }
        #endregion
    }
}
