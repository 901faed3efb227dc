using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.Asn;
using Braretix.Network.Data.Bacnet.Services;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;
using RestSharp;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading;

namespace Braretix.Network.Data.Rest.Services
{
    /// <summary>
    /// Service dedicated to BACnet communications.
    /// </summary>
    public class RestBacnetService : IBacnetService
    {
        #region Fields

        private INetworkObject m_Owner;
        private GenericNetworkObjectCollection<StandardBacnetObject> m_Objects;
        private DeviceObject m_DeviceObject;
        private DeviceStatus m_CurrentState = DeviceStatus.Unknown;

        #endregion

        #region Properties

        /// <summary>
        /// Gets the object that owns this service.
        /// </summary>
        public INetworkObject Owner
        {
            get { return m_Owner; }
        }

        /// <summary>
        /// Gets the current state of the device.
        /// </summary>
        public DeviceStatus State
        {
            get
            {
                // Unknown is the initial value and means the state was never refreshed; any other
                // value, including Disconnected, is returned as cached without a new request.
                if (m_CurrentState == DeviceStatus.Unknown)
                    RefreshState();
                return m_CurrentState;
            }
        }

        /// <summary>
        /// Gets all BACnet objects supported by this device.
        /// </summary>
        public GenericNetworkObjectCollection<StandardBacnetObject> Objects
        {
            get { return m_Objects; }
        }

        /// <summary>
        /// Gets the device object.
        /// </summary>
        public DeviceObject DeviceObject
        {
            get
            {
                // The first DeviceObject found in Objects is cached; when none exists the
                // collection is scanned again on every access and null is returned.
                if (m_DeviceObject == null)
                {
                    foreach (StandardBacnetObject bacnetObject in this.Objects)
                    {
                        if (bacnetObject is DeviceObject)
                        {
                            m_DeviceObject = (DeviceObject)bacnetObject;
                            break;
                        }
                    }
                }
                return m_DeviceObject;
            }
        }

        #endregion

        /// <summary>
        /// Initializes a new instance of the RestBacnetService class.
        /// </summary>
        /// <param name="owner">Owner of the service.</param>
        public RestBacnetService(INetworkObject owner)
        {
            m_Owner = owner;
            m_Objects = new GenericNetworkObjectCollection<StandardBacnetObject>(owner);
            m_Objects.CollectionLoader = new RestBacnetObjectCollectionLoader();
        }

        /// <summary>
        /// Reads the value of the given object property.
        /// </summary>
        /// <typeparam name="T">Type of the property value that will be read.</typeparam>
        /// <param name="objectIdentifier">BACnet object identifier of the object on which is the property.</param>
        /// <param name="prop">Property to fetch.</param>
        /// <returns>Value of the property.</returns>
        public T ReadObjectProperty<T>(ObjectIdentifier objectIdentifier, PropertyIdentifier prop)
        {
            // -1 for both the array index and the time out is passed as the value meaning "not
            // given"; the request carries -1 as its default time out.
            return ReadObjectProperty<T>(objectIdentifier, prop, -1, -1);
        }

        /// <summary>
        /// Reads the value of the given object property.
        /// </summary>
        /// <typeparam name="T">Type of the property value that will be read.</typeparam>
        /// <param name="objectIdentifier">BACnet object identifier of the object on which is the property.</param>
        /// <param name="prop">Property to fetch.</param>
        /// <param name="propertyArrayIndex">Optional index of the property value if the property is an array.</param>
        /// <param name="timeOut">Optional time out before aborting the request (in milliseconds).</param>
        /// <returns>Value of the property.</returns>
        public T ReadObjectProperty<T>(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, int propertyArrayIndex, int timeOut)
        {
            var val = ReadObjectProperty(objectIdentifier, prop, typeof(T), propertyArrayIndex, timeOut);
            // A null decode result becomes default(T), so for value types a missing value reads as
            // zero or the first enum member instead of failing.
            if (val == null)
                return default(T);
            return (T)val;
        }

        /// <summary>
        /// Reads the value of the given object property.
        /// </summary>
        /// <param name="objectIdentifier">BACnet object identifier of the object on which is the property.</param>
        /// <param name="prop">Property to fetch.</param>
        /// <param name="valueType">Type of the property value that will be read.</param>
        /// <returns>Value of the property.</returns>
        public object ReadObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, Type valueType)
        {
            return ReadObjectProperty(objectIdentifier, prop, valueType, -1, -1);
        }

        /// <summary>
        /// Reads the value of the given object property.
        /// </summary>
        /// <param name="objectIdentifier">BACnet object identifier of the object on which is the property.</param>
        /// <param name="prop">Property to fetch.</param>
        /// <param name="valueType">Type of the property value that will be read.</param>
        /// <param name="propertyArrayIndex">Optional index of the property value if the property is an array.</param>
        /// <param name="timeOut">Optional time out before aborting the request (in milliseconds).</param>
        /// <returns>Value of the property.</returns>
        public object ReadObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, Type valueType, int propertyArrayIndex, int timeOut)
        {
            RestReadObjectPropertyRequest request = new RestReadObjectPropertyRequest();
            request.ObjectInstance = objectIdentifier.InstanceId;
            request.ObjectType = objectIdentifier.ObjectType;
            request.Property = prop;
            request.PropArrayIndex = propertyArrayIndex;
            request.TimeOut = timeOut;
            try
            {
                IRestCommunicationService communicationService = m_Owner.GetService<IRestCommunicationService>();
                if (communicationService == null)
                    throw new BacnetException("RestCommunicationService not registered.");
                IRestResponse response = communicationService.SendRequest((object)request);
                // A 404 is the only status checked here; other error codes are left to the
                // communication service or to the decoder.
                if (response.StatusCode == System.Net.HttpStatusCode.NotFound)
                {
                    throw new BacnetException("The specified object property does not exist.");
                }
                return AsnDecoder.Decode(valueType, response.RawBytes);
            }
            catch (RestRequestException ex)
            {
                throw new BacnetException("Unable to read the specified object property.", ex);
            }
            catch (System.Exception ex)
            {
                throw new BacnetException("Unable to read the specified object property.", ex);
            }
        }

        /// <summary>
        /// Reads the value of the given object properties.
        /// </summary>
        /// <param name="bacnetObjectIdentifier">BACnet object identifier of the object on which are the properties.</param>
        /// <param name="properties">Properties to fetch.</param>
        /// <returns>Values of the properties.</returns>
        public Dictionary<PropertyIdentifier, object> ReadObjectProperties(ObjectIdentifier bacnetObjectIdentifier, params PropertyIdentifier[] properties)
        {
            List<ObjectPropertyReference> references = new List<ObjectPropertyReference>();
            foreach (PropertyIdentifier prop in properties)
                references.Add(new ObjectPropertyReference(bacnetObjectIdentifier, prop));
            // Keys are reduced to their property identifier below, so a property listed twice
            // makes Dictionary.Add throw ArgumentException.
            Dictionary<ObjectPropertyReference, object> result = ReadObjectProperties(references);
            Dictionary<PropertyIdentifier, object> ret = new Dictionary<PropertyIdentifier, object>();
            foreach (KeyValuePair<ObjectPropertyReference, object> kvp in result)
            {
                ret.Add(kvp.Key.PropertyIdentifier, kvp.Value);
            }
            return ret;
        }

        /// <summary>
        /// Reads the value of the given object properties.
        /// </summary>
        /// <param name="properties">References to the properties to read.</param>
        /// <returns>Dictionary of the read properties and their values.</returns>
        public Dictionary<ObjectPropertyReference, object> ReadObjectProperties(IEnumerable<ObjectPropertyReference> properties)
        {
            // The cast assumes the owner is an IDevice and throws InvalidCastException otherwise,
            // unlike CreateReadPropertyHelper which returns null.
            RestReadPropertyHelper helper = new RestReadPropertyHelper((IDevice)this.Owner);
            return helper.ReadObjectProperties(properties);
        }

        /// <summary>
        /// Writes the value to the given object property.
        /// </summary>
        /// <param name="objectIdentifier">BACnet object identifier of the object on which is the property.</param>
        /// <param name="prop">Property to write.</param>
        /// <param name="value">Value to set.</param>
        public void WriteObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, object value)
        {
            WriteObjectProperty(objectIdentifier, prop, value, -1, -1, -1);
        }

        /// <summary>
        /// Writes the value to the given object property.
        /// </summary>
        /// <param name="objectIdentifier">BACnet object identifier of the object on which is the property.</param>
        /// <param name="prop">Property to write.</param>
        /// <param name="value">Value to set.</param>
        /// <param name="priority">Optional priority number (between 1 and 16) if the property supports commandable levels.</param>
        /// <param name="propertyArrayIndex">Optional index of the property value if the property is an array.</param>
        /// <param name="timeOut">Optional time out before aborting the request (in milliseconds).</param>
        public void WriteObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, object value, int priority, int propertyArrayIndex, int timeOut)
        {
            // Encoding happens before the try block, so an encoder failure reaches the caller
            // unwrapped rather than as a BacnetException.
            byte[] data = AsnEncoder.Encode(value);

            WriteObjectPropertyRequest request = new WriteObjectPropertyRequest();
            request.ObjectInstance = objectIdentifier.InstanceId;
            request.ObjectType = objectIdentifier.ObjectType;
            request.Property = prop;
            request.Priority = priority;
            request.PropArrayIndex = propertyArrayIndex;
            request.Data = data;
            request.TimeOut = timeOut;
            try
            {
                IRestCommunicationService communicationService = m_Owner.GetService<IRestCommunicationService>();
                if (communicationService == null)
                    throw new BacnetException("RestCommunicationService not registered.");
                IRestResponse response = communicationService.SendRequest((object)request);
                if (response.StatusCode == System.Net.HttpStatusCode.NotFound)
                {
                    throw new BacnetException("The specified object property does not exist.");
                }
            }
            catch (RestRequestException ex)
            {
                throw new BacnetException("Unable to write to the specified object property.", ex);
            }
            catch (System.Exception ex)
            {
                throw new BacnetException("Unable to write to the specified object property.", ex);
            }
        }

        /// <summary>
        /// Writes the value to the given object property.
        /// </summary>
        /// <param name="properties">References to the properties to write.</param>
        public void WriteObjectProperties(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            RestWritePropertyHelper helper = new RestWritePropertyHelper((IDevice)this.Owner);
            helper.WriteProperties(properties);
        }

        /// <summary>
        /// Updates connection state on this service.
        /// The current state can be read using Service.State.
        /// </summary>
        public void RefreshState()
        {
            // Read the device object status.
            ObjectIdentifier deviceIdentifier = new ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.Device, 4194303);
            DeviceStatus previousState = m_CurrentState;
            try
            {
                // A fixed 10-second time out keeps a state poll from hanging on an unreachable
                // device.
                m_CurrentState = this.ReadObjectProperty<DeviceStatus>(deviceIdentifier, PropertyIdentifier.SystemStatus, -1, 10000);
            }
            catch
            {
                // Any read failure, not only a network error, is reported as Disconnected.
                m_CurrentState = DeviceStatus.Disconnected;
            }

            // Notify that the state has changed.
            IRestCommunicationService communicationService = Owner.GetService<IRestCommunicationService>();
            // Only a change is reported, so repeated polls of the same state raise no event;
            // "connected" means any state other than Disconnected.
            if (previousState != m_CurrentState && communicationService != null)
            {
                communicationService.NotifyConnectionStateChanged(new ConnectionStateChangedEventArgs(m_CurrentState != DeviceStatus.Disconnected, Owner));
            }
        }

        /// <summary>
        /// Sends the given private data to the device.
        /// null data are not supported by this service and will be interpreted as empty data.
        /// </summary>
        /// <param name="serviceNumber">BACnet proprietary service number.</param>
        /// <param name="data">Data that will be sent to the device.</param>
        /// <param name="retryCount">Number of retries when the operation fails.</param>
        /// <param name="retryTimer">Time to wait (in ms) between retries.</param>
        /// <returns>Data returned by the device.</returns>
        public byte[] SendPrivateData(int serviceNumber, byte[] data, int retryCount, int retryTimer)
        {
            byte[] response = null;
            // The loop runs retryCount times in total, so retryCount is the number of attempts,
            // not extra retries; with 0 or less a single attempt is made.
            for (int retry = 0; retry <= retryCount - 1 || retry == 0; retry++)
            {
                try
                {
                    response = SendPrivateData(serviceNumber, data);
                }
                catch (System.Exception ex)
                {
                    // No sleep follows the last attempt, e.g. 3 attempts with retryTimer 500 wait
                    // at most 1000 ms in total.
                    if (retry < retryCount - 1)
                        Thread.Sleep(retryTimer);
                    else
                        throw ex;
                    continue;
                }
                break;
            }

            return response;
        }

        /// <summary>
        /// Sends the given private data to the device.
        /// null data are not supported by this service and will be interpreted as empty data.
        /// </summary>
        /// <param name="serviceNumber">BACnet proprietary service number.</param>
        /// <param name="data">Data that will be sent to the device.</param>
        /// <returns>Data returned by the device.</returns>
        public byte[] SendPrivateData(int serviceNumber, byte[] data)
        {
            SendPrivateDataRequest request = new SendPrivateDataRequest();
            request.Data = data;
            request.PrivateService = serviceNumber;
            try
            {
                IRestCommunicationService communicationService = m_Owner.GetService<IRestCommunicationService>();
                if (communicationService == null)
                    throw new BacnetException("RestCommunicationService not registered.");
                IRestResponse response = communicationService.SendRequest((object)request);
                return response.RawBytes;
            }
            catch (RestRequestException ex)
            {
                throw new BacnetException("Unable to send the given private data to the device.", ex);
            }
            catch (System.Exception ex)
            {
                throw new BacnetException("Unable to send the given private data to the device.", ex);
            }
        }

        /// <summary>
        /// Writes a program change request.
        /// </summary>
        /// <param name="programInstanceId">Instance of the program for which the change is requested.</param>
        /// <param name="request">Program change request to send.</param>
        /// <param name="pollInterval">Interval in milliseconds between the status reading attempts.</param>
        /// <param name="timeOut">Time out in milliseconds before considering the command execution failing.</param>
        public void SendProgramChangeRequest(int programInstanceId, ProgramRequest request, int pollInterval, int timeOut)
        {
            if (pollInterval <= 0)
                throw new ArgumentException("The poll interval must be greater than 0.", "pollInterval");
            // Requiring timeOut >= pollInterval guarantees at least one poll happens inside the
            // wait loop.
            if (timeOut < pollInterval)
                throw new ArgumentException("The time out must be greater or equal to the poll interval.", "timeOut");

            // Check device state.
            ObjectIdentifier objId = new ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.Program, programInstanceId);
            var state = ReadObjectProperty<ProgramState>(objId, PropertyIdentifier.ProgramState);
            List<ProgramState> states = GetTargetStatesForProgramRequest(request);
            // Returning early avoids writing a change the program already reflects, e.g. Stop
            // while Halted or Idle.
            if (states.Contains(state))
                return;    // Program request already matching the target state.

            // Is the program ready to receive new requests? Wait if not.
            var reqValue = ReadObjectProperty<ProgramRequest>(objId, PropertyIdentifier.ProgramChange);
            if (reqValue != ProgramRequest.Ready)
            {
                // A single grace period of two poll intervals is allowed before the device is
                // declared not ready.
                Thread.Sleep(2 * pollInterval);
            }
            reqValue = ReadObjectProperty<ProgramRequest>(objId, PropertyIdentifier.ProgramChange);
            if (reqValue != ProgramRequest.Ready)
            {
                throw new ProgramChangeFailedException("The device is not ready to process the requested program change.");
            }

            // Apply requested program change.
            this.WriteObjectProperty(objId, PropertyIdentifier.ProgramChange, request);

            // Wait for response from the controller.
            bool success = false;
            ProgramRequest progReq = (ProgramRequest)(-1);
            ProgramState progState = (ProgramState)(-1);
            DateTime start = DateTime.Now;
            TimeSpan to = TimeSpan.FromMilliseconds(timeOut);
            while (DateTime.Now.Subtract(start) < to)
            {
                progReq = ReadObjectProperty<ProgramRequest>(objId, PropertyIdentifier.ProgramChange);
                progState = ReadObjectProperty<ProgramState>(objId, PropertyIdentifier.ProgramState);
                // ProgramStateReason is read on each poll, but its value is not used in the
                // result.
                string progErr = ReadObjectProperty<string>(objId, PropertyIdentifier.ProgramStateReason);
                // Success needs both the change request back at Ready, meaning the device consumed
                // it, and the state matching one of the targets.
                if (progReq == ProgramRequest.Ready && states.Contains(progState))
                {
                    success = true;
                    break;
                }
                progReq = (ProgramRequest)(-1);
                progState = (ProgramState)(-1);
                Thread.Sleep(pollInterval);
            }
            if (!success)
            {
                // Timed-out: throw an exception.
                throw new ProgramChangeFailedException(string.Format("The device had not completed the requested program change ({0}) in the expected delay.", request.ToString()));
            }
        }

        /// <summary>
        /// Gets possible target states for the given request.
        /// </summary>
        /// <param name="request">Requested program change.</param>
        /// <returns>List of possible target states.</returns>
        public List<ProgramState> GetTargetStatesForProgramRequest(ProgramRequest request)
        {
            List<ProgramState> progTarget = new List<ProgramState>();
            switch (request)
            {
                case ProgramRequest.Stop:
                    progTarget.AddRange(new ProgramState[] { ProgramState.Halted, ProgramState.Idle });
                    break;
                case ProgramRequest.Load:
                    progTarget.Add(ProgramState.Running);
                    break;
                case ProgramRequest.Ready:
                    progTarget.Add(ProgramState.Running);
                    break;
                case ProgramRequest.Restart:
                    progTarget.Add(ProgramState.Running);
                    break;
                case ProgramRequest.Run:
                    progTarget.Add(ProgramState.Running);
                    break;
                case ProgramRequest.Unload:
                    progTarget.Add(ProgramState.Idle);
                    break;
                default:
                    progTarget.Add(ProgramState.Running);
                    break;
            }
            return progTarget;
        }

        /// <summary>
        /// Reinitializes the device.
        /// </summary>
        /// <param name="state">Wanted reinitialization state.</param>
        /// <param name="password">Service password if required.</param>
        public void Reinitialize(ReinitializationState state, string password)
        {
            DeviceManagementRequest request = new DeviceManagementRequest();
            request.State = state;
            request.Password = password;
            try
            {
                IRestCommunicationService communicationService = m_Owner.GetService<IRestCommunicationService>();
                if (communicationService == null)
                    throw new BacnetException("RestCommunicationService not registered.");
                // The response is not inspected, so only exceptions from the communication service
                // signal failure.
                communicationService.SendRequest((object)request);
            }
            catch (RestRequestException ex)
            {
                throw new BacnetException("Unable to reinitialize the device.", ex);
            }
            catch (System.Exception ex)
            {
                throw new BacnetException("Unable to reinitialize the device.", ex);
            }
        }

        /// <summary>
        /// Creates a helper instance capable of efficiently reading multiple properties at once.
        /// </summary>
        /// <returns>Helper instance for efficient reads.</returns>
        public ReadPropertyHelper CreateReadPropertyHelper()
        {
            // Returns null rather than throwing when the owner is not a device.
            if (Owner is IDevice)
                return new RestReadPropertyHelper(Owner as IDevice);
            return null;
        }
    }
}
