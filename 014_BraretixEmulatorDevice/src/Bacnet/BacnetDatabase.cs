/*
 * Holds the emulated device's BACnet objects in a dictionary keyed by each identifier's 32-bit
 * form, creating an object on its first request. The constructor builds the device object through
 * the same path, sets its vendor and operational status and lists its own identifier. Each later
 * object is appended to the device's object list when it is stored. Device requests are answered
 * from the cached device object whatever their instance number.
 */
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Rest;
using Braretix.Network.Data;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus;
using System.Collections.Generic;

namespace Braretix.Emulator.Device.Bacnet
{
    /// <summary>
    /// Class to hold Bacnet Objects
    /// </summary>
    public class BacnetDatabase : EmulatorService
    {
        /// <summary>
        /// Null only while the constructor's first GetObject call runs, so that call stores the
        /// device like any other object and skips the object-list append.
        /// </summary>
        private DeviceObject m_DeviceObject = null;

        /// <summary>
        /// Also serves as the lock target for every lookup and insert.
        /// </summary>
        private Dictionary<uint, StandardBacnetObject> m_Objects = new Dictionary<uint, StandardBacnetObject>();

        public BacnetDatabase(DeviceEmulator emulator) : base(emulator)
        {
            // Instance 1 is created here; once this field is set, any Device identifier returns
            // this same object.
            m_DeviceObject = (DeviceObject)GetObject(ObjectType.Device, 1, true);
            m_DeviceObject.VendorIdentifier = VendorIdentifier.BraretixControls;
            m_DeviceObject.SystemStatus = DeviceStatus.Operational;
            // Added by hand because GetObject skipped the object-list append while this field was
            // still null.
            m_DeviceObject.ObjectList.Add(m_DeviceObject.ObjectIdentifier);
        }

        public StandardBacnetObject GetObject(ObjectType type, int instanceId, bool autoCreate)
        {
            // Builds the identifier from type and instance and defers to the identifier overload.
            return GetObject(new ObjectIdentifier(type, instanceId), autoCreate);
        }

        /// <summary>
        /// Returns the cached object or creates a new one. The autoCreate flag is never read, so a
        /// missing object is always created. Types not in the switch throw a BACnet
        /// unsupported-object-type error.
        /// </summary>
        public StandardBacnetObject GetObject(ObjectIdentifier identifier, bool autoCreate)
        {
            // Checked before the dictionary, so every Device request, whatever its instance id,
            // gets the single device object.
            if (m_DeviceObject != null && identifier.ObjectType == ObjectType.Device)
            {
                return m_DeviceObject;
            }

            // The lookup and the insert take separate locks, so two threads asking for the same
            // missing object can both build it; the insert keeps whichever was stored first.
            lock (m_Objects)
            {
                if (m_Objects.ContainsKey(identifier.ToUInt32()))
                {
                    return m_Objects[identifier.ToUInt32()];
                }
            }

            // Objects are built outside the lock with a null owner; only Program objects also
            // receive this database, which they use to reach the emulator's services.
            StandardBacnetObject obj = null;

            switch (identifier.ObjectType)
            {
                case ObjectType.AnalogInput:
                    obj = new AnalogInput(null, identifier);
                    break;
                case ObjectType.AnalogOutput:
                    obj = new AnalogOutput(null, identifier);
                    break;
                case ObjectType.AnalogValue:
                    obj = new AnalogValue(null, identifier);
                    break;
                case ObjectType.BinaryInput:
                    obj = new BinaryInput(null, identifier);
                    break;
                case ObjectType.BinaryOutput:
                    obj = new BinaryOutput(null, identifier);
                    break;
                case ObjectType.BinaryValue:
                    obj = new BinaryValue(null, identifier);
                    break;
                case ObjectType.Calendar:
                    obj = new Calendar(null, identifier);
                    break;
                case ObjectType.Device:
                    obj = new DeviceObject(null, identifier);
                    break;
                case ObjectType.Loop:
                    obj = new Loop(null, identifier);
                    break;
                case ObjectType.MultiStateInput:
                    obj = new MultiStateInput(null, identifier);
                    break;
                case ObjectType.MultiStateOutput:
                    obj = new MultiStateOutput(null, identifier);
                    break;
                case ObjectType.MultiStateValue:
                    obj = new MultiStateValue(null, identifier);
                    break;
                case ObjectType.NotificationClass:
                    obj = new NotificationClass(null, identifier);
                    break;
                case ObjectType.Program:
                    obj = new EmulatorProgram(null, identifier, this);
                    break;
                case ObjectType.Schedule:
                    // A new schedule gets an empty weekly schedule with seven daily entries, one
                    // per weekday, an empty exception schedule, and an effective period whose
                    // start and end are default DateInfo values.
                    obj = new Schedule(null, identifier);
                    ((Schedule)obj).WeeklySchedule = new WeekSchedule();
                    for (int i = 0; i < 7; i++)
                    {
                        ((Schedule)obj).WeeklySchedule.DaySchedules.Add(new DailySchedule());
                    }
                    ((Schedule)obj).ExceptionScheduleProperty.Value = new ExceptionSchedule();
                    ((Schedule)obj).EffectivePeriod = new DateRange
                    {
                        StartDate = new DateInfo(),
                        EndDate = new DateInfo()
                    };
                    break;
                case ObjectType.TrendLog:
                    obj = new TrendLog(null, identifier);
                    break;
                case ObjectType.File:
                    obj = new DeviceFile(null, identifier);
                    break;
                default:
                    throw new FieldBusTransactionException($"Object type '{identifier.ObjectType}' is not supported.", ErrorClass.Object, ErrorCode.UnsupportedObjectType);
            }

            // The default name joins the type name and instance number with a space; for example,
            // AnalogInput with instance 3 gives "AnalogInput 3".
            obj.Name = string.Format("{0} {1}", identifier.ObjectType, identifier.InstanceId);
            lock (m_Objects)
            {
                // Returning here keeps the device's object list free of a second entry for the
                // same identifier.
                if (m_Objects.ContainsKey(identifier.ToUInt32()))
                {
                    return m_Objects[identifier.ToUInt32()];
                }
                m_Objects.Add(identifier.ToUInt32(), obj);

                if (m_DeviceObject != null)
                {
                    // Appended under the same lock as the insert, so the list order follows the
                    // order in which objects were stored.
                    m_DeviceObject.ObjectList.Add(obj.ObjectIdentifier);
                }
            }
            return obj;
        }
    }
}
