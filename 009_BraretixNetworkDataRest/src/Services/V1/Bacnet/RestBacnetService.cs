using RestSharp;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.Asn;
using Braretix.Network.Data.Bacnet.Services;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Rest.Services.Common.Bacnet;
using Braretix.Network.Data.Services;
using Braretix.Shared.Tools;
using System;
using DateTime = System.DateTime;
using System.Collections.Generic;
using System.Linq;
using System.Net;

namespace Braretix.Network.Data.Rest.Services.V1.Bacnet
{
   using Braretix.Network.Data.Rest.Requests.V1.Bacnet;
   /// <summary>
   /// Implementation of <see cref="IBacnetService" /> to connect to device through a XML web Service.
   /// </summary>
   public class RestBacnetService : RestService, IBacnetService, IRemoteBacnetService
   {
      /// <summary>
      /// The m_current state.
      /// </summary>
      private DeviceStatus m_CurrentState = DeviceStatus.Unknown;
      /// <summary>
      /// The m_objects.
      /// </summary>
      private GenericNetworkObjectCollection<StandardBacnetObject> m_Objects;
      /// <summary>
      /// The m_device object.
      /// </summary>
      private DeviceObject m_DeviceObject;

      /// <summary>
      /// Gets the device connectivity state.
      /// </summary>
      /// <value>
      /// The state.
      /// </value>
      public DeviceStatus State
      {
         // The first access with an unknown state triggers a blocking device read of up to 10 s.
         get
         {
            if (m_CurrentState == DeviceStatus.Unknown)
               RefreshState();
            return m_CurrentState;
         }
      }

      /// <summary>
      /// Gets the device instance.
      /// </summary>
      /// <value>
      /// The device instance.
      /// </value>
      public int DeviceInstance
      {
         get { return DeviceObject.ObjectIdentifier.InstanceId; }
      }

      /// <summary>
      /// Gets or sets the objects of the network object.
      /// </summary>
      /// <value>
      /// The network objects.
      /// </value>
      public GenericNetworkObjectCollection<StandardBacnetObject> Objects
      {
         get { return m_Objects; }
      }

      /// <summary>
      /// Gets the device object.
      /// </summary>
      /// <value>
      /// The device object.
      /// </value>
      public DeviceObject DeviceObject
      {
         // Caches the first DeviceObject found in Objects; a null result is not cached, so the
         // search repeats until one exists.
         get
         {
            if (m_DeviceObject == null)
            {
               foreach (StandardBacnetObject child in Objects)
               {
                  if (child is DeviceObject)
                  {
                     m_DeviceObject = (DeviceObject)child;
                     break;
                  }
               }
            }
            return m_DeviceObject;
         }
      }

      /// <summary>
      /// Gets the local device id.
      /// </summary>
      /// <value>
      /// The local device id.
      /// </value>
      public int LocalDeviceId
      {
         get { return 0; }
      }

      /// <summary>
      /// Gets the mac address.
      /// </summary>
      /// <value>
      /// The mac address.
      /// </value>
      public byte[] MacAddress
      {
         get { return new byte[0]; }
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="RestBacnetService"/> class.
      /// </summary>
      /// <param name="owner">The owner of the service.</param>
      public RestBacnetService(INetworkObject owner)
         : base(owner)
      {
         m_Objects = new GenericNetworkObjectCollection<StandardBacnetObject>(owner);
         m_Objects.CollectionLoader = new RestBacnetObjectCollectionLoader();
      }

      /// <summary>
      /// Reads the given object property of an object as a specific type.
      /// </summary>
      /// <typeparam name="T">The type of the requested value.</typeparam>
      /// <param name="objectIdentifier">The object identifier.</param>
      /// <param name="prop">The property to read.</param>
      /// <returns>
      /// The property value that has been read.
      /// </returns>
      /// <exception cref="T:Braretix.Network.Data.Bacnet.BacnetException">Unable to read the specified object property.</exception>
      public T ReadObjectProperty<T>(ObjectIdentifier objectIdentifier, PropertyIdentifier prop)
      {
         return this.ReadObjectProperty<T>(objectIdentifier, prop, -1, -1);
      }

      /// <summary>
      /// Reads the given object property of an object as a specific type.
      /// </summary>
      /// <typeparam name="T">The type of the requested value.</typeparam>
      /// <param name="objectIdentifier">The object identifier.</param>
      /// <param name="prop">The property to read.</param>
      /// <param name="propertyArrayIndex">The optional property array index.</param>
      /// <param name="timeOut">The optional time out duration in ms to send the request to the device.</param>
      /// <returns>
      /// The property value that has been read.
      /// </returns>
      /// <exception cref="BacnetException">Unable to read the specified object property.</exception>
      public T ReadObjectProperty<T>(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, int propertyArrayIndex, int timeOut)
      {
         // A null decode yields default(T), e.g. 0 for value types, so callers cannot tell it
         // apart from a real zero.
         object value = ReadObjectProperty(objectIdentifier, prop, typeof(T), propertyArrayIndex, timeOut);

         if (value == null)
         {
            return default(T);
         }

         return (T)value;
      }

      /// <summary>
      /// Reads the given object property of an object as a specific type.
      /// </summary>
      /// <param name="objectIdentifier">The object identifier.</param>
      /// <param name="prop">The property to read.</param>
      /// <param name="valueType">The type of the result value.</param>
      /// <returns>
      /// The property value that has been read.
      /// </returns>
      /// <exception cref="Braretix.Network.Data.Bacnet.BacnetException">Unable to read the specified object property.</exception>
      public object ReadObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, Type valueType)
      {
         return ReadObjectProperty(objectIdentifier, prop, valueType, -1, -1);
      }

      /// <summary>
      /// Reads the given object property of an object as a specific type.
      /// </summary>
      /// <param name="objectIdentifier">The object identifier.</param>
      /// <param name="prop">The property to read.</param>
      /// <param name="propertyArrayIndex">The optional property array index.</param>
      /// <param name="valueType">The type of the result value.</param>
      /// <param name="timeOut">The optional timeout duration in ms, to send the request to the device.</param>
      /// <returns>
      /// The property value that has been read.
      /// </returns>
      /// <exception cref="Braretix.Network.Data.Bacnet.BacnetException">Unable to read the specified object property.</exception>
      public object ReadObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, Type valueType, int propertyArrayIndex, int timeOut)
      {
         RestReadObjectPropertyRequest request = new RestReadObjectPropertyRequest();

         // Set the ObjectType and the ObjectInstance URI params.
         request.ObjectInstance = objectIdentifier.InstanceId;
         request.ObjectType = objectIdentifier.ObjectType;

         // Set the property URI params.
         request.Property = prop;
         request.PropArrayIndex = propertyArrayIndex;

         // Set the timeout.
         request.TimeOut = timeOut;

         try
         {
            IRestResponse response = SendRequest(request);

            // Only 404 gets this specific message; it is then rewrapped by the generic catch below
            // like any other failure.
            if (response.StatusCode == HttpStatusCode.NotFound)
            {
               throw new BacnetException("The specified object property does not exist.");
            }

            return AsnDecoder.Decode(valueType, response.RawBytes);
         }
         catch (RestRequestException ex)
         {
            throw new BacnetException("Unable to read the specified object property.", ex);
         }
         catch (Exception ex)
         {
            throw new BacnetException("Unable to read the specified object property.", ex);
         }
      }

      /// <summary>
      /// Results are keyed by property only, which works because all references target the same
      /// object.
      /// </summary>
      public Dictionary<PropertyIdentifier, object> ReadObjectProperties(ObjectIdentifier bacnetObjectIdentifier, params PropertyIdentifier[] properties)
      {
         List<ObjectPropertyReference> references = new List<ObjectPropertyReference>();
         foreach (PropertyIdentifier property in properties)
         {
            references.Add(new ObjectPropertyReference(bacnetObjectIdentifier, property));
         }

         Dictionary<ObjectPropertyReference, object> responses = ReadObjectProperties(references);

         Dictionary<PropertyIdentifier, object> datas = new Dictionary<PropertyIdentifier, object>();

         foreach (KeyValuePair<ObjectPropertyReference, object> response in responses)
         {
            datas.Add(response.Key.PropertyIdentifier, response.Value);
         }

         return datas;
      }

      /// <summary>
      /// Reads the multiple object properties.
      /// </summary>
      /// <param name="properties">The references of properties to read.</param>
      /// <returns>A dictionary of properties values.</returns>
      public Dictionary<ObjectPropertyReference, object> ReadObjectProperties(IEnumerable<ObjectPropertyReference> properties)
      {
         RestReadPropertyHelper helper = new RestReadPropertyHelper((IDevice)Owner);
         return helper.ReadObjectProperties(properties);
      }

      /// <summary>
      /// Writes the given value to the given object property, using the default priority and array index.
      /// </summary>
      /// <param name="objectIdentifier">The object identifier.</param>
      /// <param name="prop">The property to write.</param>
      /// <param name="value">The value to write.</param>
      /// <exception cref="Braretix.Network.Data.Bacnet.BacnetException">Unable to write to the specified object property.</exception>
      public void WriteObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, object value)
      {
         WriteObjectProperty(objectIdentifier, prop, value, -1, -1, -1);
      }

      /// <summary>
      /// Writes the given value to the given object property.
      /// </summary>
      /// <param name="objectIdentifier">The object identifier.</param>
      /// <param name="prop">The property to write.</param>
      /// <param name="value">The value to write.</param>
      /// <param name="priority">The priority level.</param>
      /// <param name="propertyArrayIndex">The property array index.</param>
      /// <param name="timeOut">The optional timeout in ms, to send the request to the device.</param>
      /// <exception cref="BacnetException">Unable to write to the specified object property.</exception>
      public void WriteObjectProperty(ObjectIdentifier objectIdentifier, PropertyIdentifier prop, object value, int priority, int propertyArrayIndex, int timeOut)
      {
         // Encoding happens before the try, so an encoding failure escapes without being wrapped
         // in a BacnetException.
         byte[] data = AsnEncoder.Encode(value);
         RestWriteObjectPropertyRequest request = new RestWriteObjectPropertyRequest();

         // Set the ObjectType and the ObjectInstance URI params.
         request.ObjectInstance = objectIdentifier.InstanceId;
         request.ObjectType = objectIdentifier.ObjectType;

         // Set the property URI params.
         request.Property = prop;
         request.Priority = priority;
         request.PropArrayIndex = propertyArrayIndex;

         // set the property value.
         request.Data = data;

         // Set the timeout.
         request.TimeOut = timeOut;

         try
         {
            IRestResponse response = SendRequest(request);

            if (response.StatusCode == HttpStatusCode.NotFound)
            {
               throw new BacnetException("The specified object property does not exist.");
            }
         }
         catch (RestRequestException ex)
         {
            throw new BacnetException("Unable to write to the specified object property.", ex);
         }
         catch (Exception ex)
         {
            throw new BacnetException("Unable to write to the specified object property.", ex);
         }
      }

      /// <summary>
      /// Writes a set of properties.
      /// </summary>
      /// <param name="properties">The references of the properties to write.</param>
      public void WriteObjectProperties(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
      {
         RestWritePropertyHelper helper = new RestWritePropertyHelper((IDevice)Owner);
         helper.WriteProperties(properties);
      }

      #region Connection management

      /// <summary>
      /// Refreshes the current state of the device.
      /// </summary>
      public void RefreshState()
      {
         // 4194303 is the BACnet wildcard device instance, which addresses whatever device
         // receives the request.
         ObjectIdentifier deviceIdentifier = new ObjectIdentifier(ObjectType.Device, 4194303);
         DeviceStatus oldState = this.m_CurrentState;
         Exception innerException = null;

         try
         {
            // Uses a fixed 10 s timeout so a state probe against an unreachable device cannot hang
            // indefinitely.
            m_CurrentState = ReadObjectProperty<DeviceStatus>(deviceIdentifier, PropertyIdentifier.SystemStatus, -1, 10000);
         }
         catch (Exception e)
         {
            // Any read failure counts as non-operational; the exception is kept so the
            // notification can report whether it was an authentication failure.
            m_CurrentState = DeviceStatus.NonOperational;
            innerException = e;
         }

         IRestCommunicationService communicationService = Owner.GetService<IRestCommunicationService>();
         // Listeners are notified only on a state transition, not on every refresh.
         if (oldState != this.m_CurrentState && communicationService != null)
         {
            communicationService.NotifyConnectionStateChanged(new ConnectionStateChangedEventArgs(this.m_CurrentState != DeviceStatus.NonOperational, Owner, innerException != null, HasAuthenticationFailed(innerException)));
         }
      }

      /// <summary>
      /// Matched by a case-insensitive substring of the message, checking both flattened aggregate
      /// members and the innermost base exception.
      /// </summary>
      private static bool HasAuthenticationFailed(Exception exception)
      {
         if (exception != null)
         {
            AggregateException aggregateException = exception as AggregateException;
            if (aggregateException != null)
            {
               foreach (Exception innerException in aggregateException.Flatten().InnerExceptions)
               {
                  if (innerException.Message.ToLower().Contains("authentication failed."))
                     return true;
               }
            }

            Exception baseException = exception.GetBaseException();
            if (baseException != null && baseException.Message.ToLower().Contains("authentication failed."))
               return true;
         }

         return false;
      }

      #endregion

      #region Private data

      /// <summary>
      /// Sends a private data to the BACnet device.
      /// </summary>
      /// <param name="serviceNumber">The Service Number to use to send private data.</param>
      /// <param name="data">The private data to send.</param>
      /// <param name="retryCount">Max Number of retry required when unable to communicate with IP stack during SendPrivateData pass-through.</param>
      /// <param name="retryTimer">Time (ms) to wait between two send attempt.</param>
      public byte[] SendPrivateData(int serviceNumber, byte[] data, int retryCount, int retryTimer)
      {
         byte[] response = null;

         // Makes up to retryCount attempts, sleeping only between them: retryCount 3 gives at most
         // 3 sends and 2 sleeps. A retryCount of 0 or less makes a single attempt.
         for (int idx = 0; idx <= retryCount - 1 || idx == 0; idx++)
         {
            try
            {
               response = SendPrivateData(serviceNumber, data);
            }
            catch (Exception ex)
            {
               // The last failure is rethrown instead of sleeping again.
               if (idx < retryCount - 1)
                  System.Threading.Thread.Sleep(retryTimer);
               else
                  throw ex;

               continue;
            }
            break;
         }
         return response;
      }

      /// <summary>
      /// Sends a private data to the BACnet device.
      /// </summary>
      /// <param name="serviceNumber">The Service Number to use to send private data.</param>
      /// <param name="data">The private data to send.</param>
      public byte[] SendPrivateData(int serviceNumber, byte[] data)
      {
         RestSendPrivateDataRequest request = new RestSendPrivateDataRequest();

         request.Data = data;
         request.PrivateService = serviceNumber;

         try
         {
            IRestResponse response = SendRequest(request);

            return response.RawBytes;
         }
         catch (RestRequestException ex)
         {
            throw new BacnetException("Unable to send the given private data to the device.", ex);
         }
         catch (Exception ex)
         {
            throw new BacnetException("Unable to send the given private data to the device.", ex);
         }
      }
      #endregion

      #region File
      public byte[] ReadDeviceFile(int fileInstanceId, int startPosition, int count, bool streamAccess)
      {
         IFileService fileService = Owner.GetService<IFileService>();
         if (fileService != null)
         {
            try
            {
               // Skip and Take clamp to the file length, so a start past the end returns an empty
               // array. Any failure here is reported as a missing file.
               return fileService.ReadFile("bacnet/file-objects/" + fileInstanceId).Skip(startPosition).Take(count).ToArray();
            }
            catch (Exception)
            {
               throw new ArgumentException("The file " + fileInstanceId + " does not exist.");
            }
         }
         throw new ArgumentException("The file service is not available.");
      }

      public void WriteDeviceFile(int fileInstanceId, int startPosition, bool streamAccess, byte[] data)
      {
         IFileService fileService = Owner.GetService<IFileService>();
         if (fileService != null)
         {
            // The write is delegated to the file service at the given offset; there is no fallback
            // to the database file service here.
            fileService.WriteFile("bacnet/file-objects/" + fileInstanceId, data, startPosition);
            return;
         }

         throw new ArgumentException("The file service is not available.");
      }
      #endregion

      /// <summary>
      /// Sends the given program change request to a program objec.
      /// </summary>
      /// <remarks>
      /// This method is blocking until the target program has applied the requested program change, or the time out is reached.
      /// </remarks>
      /// <param name="programInstanceId">The instance id of the target program.</param>
      /// <param name="request">The change request.</param>
      /// <param name="pollInterval">The interval in ms to check if the target program has processed the request.</param>
      /// <param name="timeOut">The acceptable delay in ms to wait for the target program to process the request.</param>
      /// <exception cref="ArgumentException">The timeout must be greater than the poll interval.;timeOut or The poll interval must be greater than 0.;pollInterval</exception>
      /// <exception cref="BacnetException">The device is not ready to process the requested program change. or The device had not completed the requested program change in the expected delay.</exception>
      public void SendProgramChangeRequest(int programInstanceId, ProgramRequest request, int pollInterval, int timeOut)
      {
         // Both checks run before any device I/O so a bad argument never leaves a half-sent
         // change.
         if (pollInterval <= 0)
         {
            throw new ArgumentException("The poll interval must be greater than 0.", "pollInterval");
         }
         if (timeOut < pollInterval)
         {
            throw new ArgumentException("The time out must be greater or equal to the poll interval.", "timeOut");
         }

         ObjectIdentifier objectIdentifier = new ObjectIdentifier(ObjectType.Program, programInstanceId);

         // If the target state is already set, the request is pointless.
         if (GetTargetStatesForProgramRequest(request).Contains(ReadObjectProperty<ProgramState>(objectIdentifier, PropertyIdentifier.ProgramState)))
         {
            return;
         }

         // Check if the previous request has been processed.
         if (ReadObjectProperty<ProgramRequest>(objectIdentifier, PropertyIdentifier.ProgramChange) != ProgramRequest.Ready)
         {
            // Gives a pending earlier request one grace period of two poll intervals before giving
            // up.
            System.Threading.Thread.Sleep(2 * pollInterval);
         }

         if (ReadObjectProperty<ProgramRequest>(objectIdentifier, PropertyIdentifier.ProgramChange) != ProgramRequest.Ready)
         {
            throw new ProgramChangeFailedException("The device is not ready to process the requested program change.");
         }

         // Written only after ProgramChange reads Ready, so an unprocessed earlier request is
         // never overwritten.
         WriteObjectProperty(objectIdentifier, PropertyIdentifier.ProgramChange, request);

         // Wait for the device to process the request.
         DateTime startDate = DateTime.Now;
         TimeSpan timeOutDuration = TimeSpan.FromMilliseconds(timeOut);
         bool isReady = false;
         ProgramRequest currentRequest = ProgramRequest.Unknown;
         ProgramState currentState = ProgramState.Unknown;
         string reason = string.Empty;
         // The last read may start just before the deadline, so total wait can exceed timeOut by
         // one poll plus the read times.
         while (DateTime.Now.Subtract(startDate) < timeOutDuration)
         {
            currentRequest = ReadObjectProperty<ProgramRequest>(objectIdentifier, PropertyIdentifier.ProgramChange);
            currentState = ReadObjectProperty<ProgramState>(objectIdentifier, PropertyIdentifier.ProgramState);
            // The halt description is kept only so it can be included in the timeout message.
            reason = ReadObjectProperty<string>(objectIdentifier, PropertyIdentifier.DescriptionOfHalt);

            // The app is ready (the request has been processed) if the program change attribute is ready,
            // and the program state is equal to the expected state in regards of the requested program change.
            if (currentRequest == ProgramRequest.Ready && GetTargetStatesForProgramRequest(request).Contains(currentState))
            {
               isReady = true;
               break;
            }

            System.Threading.Thread.Sleep(pollInterval);
         }

         // On timeout, the last values read are put in the exception, e.g. "[ProgramChange=Run,
         // ProgramState=Halted, DescriptionOfHalt=...]".
         if (!isReady)
         {
            System.Text.StringBuilder context = new System.Text.StringBuilder();
            context.Append("[");
            context.Append(string.Format("ProgramChange={0}, ", currentRequest));
            context.Append(string.Format("ProgramState={0}", currentState));
            if (!string.IsNullOrEmpty(reason))
            {
               context.Append(", ");
               context.Append("DescriptionOfHalt=" + reason);
            }
            context.Append("]");

            throw new ProgramChangeFailedException(string.Format("The device had not completed the requested program change ({0}) in the expected delay ({1}s). {2}", request, timeOutDuration.TotalSeconds, context));
         }
      }

      /// <summary>
      /// Maps a request to the states that count as done; Halt accepts Halted or Idle, Unload
      /// accepts Idle, and every other value expects Running.
      /// </summary>
      public List<ProgramState> GetTargetStatesForProgramRequest(ProgramRequest request)
      {
         List<ProgramState> expectedState = new List<ProgramState>();

         switch (request)
         {
            case ProgramRequest.Halt:
               expectedState.AddRange(new ProgramState[] { ProgramState.Halted, ProgramState.Idle });
               break;
            case ProgramRequest.Load:
               expectedState.Add(ProgramState.Running);
               break;
            case ProgramRequest.Ready:
               expectedState.Add(ProgramState.Running);
               break;
            case ProgramRequest.Restart:
               expectedState.Add(ProgramState.Running);
               break;
            case ProgramRequest.Run:
               expectedState.Add(ProgramState.Running);
               break;
            case ProgramRequest.Unload:
               expectedState.Add(ProgramState.Idle);
               break;
            default:
               expectedState.Add(ProgramState.Running);
               break;
         }

         return expectedState;
      }

      /// <summary>
      /// Initializes the device to a specific state, using the BACnet protocol.
      /// </summary>
      /// <param name="state">The expected state after the initialization. If this state is not supported by the device, it is ignored.</param>
      /// <param name="password">The password credential of the device, required to initialize it.</param>
      /// <exception cref="BacnetException">Unable to reinitialize the device.</exception>
      public void Reinitialize(ReinitializationState state, string password)
      {
         RestDeviceManagementRequest request = new RestDeviceManagementRequest();

         request.State = state;
         request.Password = password;

         try
         {
            SendRequest(request);
         }
         catch (RestRequestException ex)
         {
            throw new BacnetException("Unable to reinitialize the device.", ex);
         }
         catch (Exception ex)
         {
            throw new BacnetException("Unable to reinitialize the device.", ex);
         }
      }

      /// <summary>
      /// Creates a read property helper on the service owner.
      /// </summary>
      /// <returns>The helper or <c>null</c> if the owner is not an <see cref="IDevice"/>.</returns>
      public ReadPropertyHelper CreateReadPropertyHelper()
      {
         if (Owner is IDevice)
         {
            return new RestReadPropertyHelper((IDevice)Owner);
         }
         return null;
      }

      /// <summary>
      /// Retrieves the object with the specified instance id and the type T.
      /// </summary>
      /// <typeparam name="T"></typeparam>
      /// <param name="instanceId">Instance id of the object to retrieve.</param>
      /// <returns></returns>
      public T GetObject<T>(int instanceId)
          where T : StandardBacnetObject
      {
         foreach (StandardBacnetObject obj in this.Objects)
         {
            if (obj is T && obj.ObjectIdentifier.InstanceId == instanceId)
            {
               return (T)obj;
            }
         }
         return null;
      }
      /// <summary>
      /// Gets the object using the identifier given.
      /// </summary>
      /// <param name="identifier"></param>
      /// <returns></returns>
      public StandardBacnetObject GetObject(ObjectIdentifier identifier)
      {
         foreach (StandardBacnetObject obj in this.Objects)
         {
            if (obj.ObjectIdentifier == identifier)
               return obj;
         }
         return null;
      }

      /// <summary>
      /// Gets the date time of the object.
      /// </summary>
      /// <returns></returns>
      public DateTime GetDateTime()
      {
         Dictionary<PropertyIdentifier, object> datas = DeviceObject.ReadMultipleObjectProperties(new PropertyIdentifier[] { PropertyIdentifier.LocalDate, PropertyIdentifier.LocalTime });
         DateInfo dateInfo = (DateInfo)datas[PropertyIdentifier.LocalDate];
         TimeInfo timeInfo = (TimeInfo)datas[PropertyIdentifier.LocalTime];

         // Precision is whole seconds, and the result uses the device's local date and time with
         // no time zone.
         return new DateTime(dateInfo.Year, dateInfo.Month, dateInfo.Day, timeInfo.Hour, timeInfo.Minute, timeInfo.Second);
      }

      /// <summary>
      /// Synchronizes the date time.
      /// </summary>
      /// <param name="useCurrentTime">if set to <c>true</c> [use current time].</param>
      public void SynchronizeDateTime(bool useCurrentTime)
      {
         // Takes the host's local clock; the useCurrentTime argument does not change what is
         // written.
         DeviceObject.LocalTime = TimeInfo.FromSystemDate(DateTime.Now);
         DeviceObject.LocalDate = DateInfo.FromSystemDate(DateTime.Now);
         // Time is saved before date, as two separate writes.
         DeviceObject.LocalTimeProperty.Save();
         DeviceObject.LocalDateProperty.Save();
      }

      public IUnconfirmedPrivateTransferManager CreateUnconfirmedPrivateTransferManager()
      {
         return new RestUnconfirmedPrivateTransferManager(this.Owner);
      }

      /// <summary>
      /// Any failure of the GET, including network or authentication errors, is reported as an
      /// invalid instance.
      /// </summary>
      public bool IsRemoteDeviceInstanceValid(int deviceInstance)
      {
         // Try to get the remote device.
         GenericGetRequest request = new GenericGetRequest();
         request.ApiVersions = new uint[] { 1 };
         request.ResourcePath = string.Format("protocols/bacnet/remote/devices/{0}", deviceInstance);

         try
         {
            SendRequest(request);
            return true;
         }
         catch
         {
            return false;
         }
      }

      public void WriteRemoteObjectProperties(int deviceInstance, IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
      {
         RestWritePropertyHelper helper = new RestWritePropertyHelper((IDevice)Owner);
         helper.WriteRemoteProperties(deviceInstance, properties);
      }

      public void WriteRemoteObjectProperty(int deviceInstance, ObjectIdentifier objectIdentifier, PropertyIdentifier prop, object value, int priority, int propertyArrayIndex, int timeOut)
      {
         // Encoded outside the try, so encoding errors propagate unwrapped.
         byte[] data = AsnEncoder.Encode(value);
         RestWriteRemoteObjectPropertyRequest request = new RestWriteRemoteObjectPropertyRequest();

         // Set the remote DeviceInstance URI param.
         request.DeviceInstance = deviceInstance;

         // Set the remote ObjectType and the remote ObjectInstance URI params.
         request.ObjectInstance = objectIdentifier.InstanceId;
         request.ObjectType = objectIdentifier.ObjectType;

         // Set the remote property URI params.
         request.Property = prop;
         request.Priority = priority;
         request.PropArrayIndex = propertyArrayIndex;

         // set the property value.
         request.Data = data;

         // Set the timeout.
         request.TimeOut = timeOut;

         try
         {
            IRestResponse response = SendRequest(request);

            if (response.StatusCode == HttpStatusCode.NotFound)
            {
               throw new BacnetException("The specified object property does not exist.");
            }
         }
         catch (RestRequestException ex)
         {
            throw new BacnetException("Unable to write to the specified object property.", ex);
         }
         catch (Exception ex)
         {
            throw new BacnetException("Unable to write to the specified object property.", ex);
         }
      }
   }
}
