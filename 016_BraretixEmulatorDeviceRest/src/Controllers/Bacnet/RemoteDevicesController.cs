/*
 * Serves the BACnet remote device service over Web API routes under
 * api/rest/v1/protocols/bacnet/remote, answering in XML. The two POST routes read an optional XML
 * body, start a job on the service and answer with its id in a StartDiscovery element, and the
 * caller then polls that job on the jobs routes. The two GET routes read the device cache, either
 * all devices or one device with its objects. Every route accepts only the xml encode, and any
 * other value or any exception ends in InternalServerError.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Web.Http;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;
using System.Xml.Serialization;
using Braretix.Emulator.Device.Model.Services.Bacnet;

namespace Braretix.Emulator.Device.Rest.Controllers.Bacnet
{
    /// <summary>
    /// Wraps the job id a discovery route answers with, and WriteXml writes only the JobId child
    /// inside the root element.
    /// </summary>
    [XmlRoot("StartDiscovery")]
    public class StartDiscoveryContent : IXmlSerializable
    {
        public string JobId { get; set; }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            throw new NotImplementedException();
        }

        public void WriteXml(XmlWriter writer)
        {
            writer.WriteElementString("JobId", JobId);
        }
    }

    /// <summary>
    /// A remote device with the objects known of it
    /// </summary>
    [XmlRoot("Device")]
    public class RemoteDeviceContent : IXmlSerializable
    {
        public RemoteDevice Device { get; set; }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Writes the device fields, then one BacnetObject per object, in which the name and
        /// description go out as generic Name/Value pairs under BacnetProperties.
        /// </summary>
        public virtual void WriteXml(XmlWriter writer)
        {
            writer.WriteElementString("Name", Device.Name);
            writer.WriteElementString("InstanceNumber", Device.InstanceNumber.ToString());
            writer.WriteElementString("NetworkNumber", Device.NetworkNumber.ToString());
            writer.WriteElementString("IpAddress", Device.IpAddress);
            writer.WriteElementString("IpPort", Device.IpPort);
            writer.WriteElementString("Description", Device.Description);
            writer.WriteElementString("Location", Device.Location);
            writer.WriteElementString("ModelType", Device.ModelType);
            writer.WriteElementString("ModelName", Device.ModelName);
            // Objects stays empty until an objects discovery has read them, so a device that was
            // only just found gives an empty BacnetObjects element.
            writer.WriteStartElement("BacnetObjects");
            foreach (RemoteObject obj in Device.Objects)
            {
                writer.WriteStartElement("BacnetObject");
                writer.WriteElementString("ObjectType", obj.ObjectType);
                writer.WriteElementString("ObjectInstance", obj.ObjectInstance.ToString());
                writer.WriteStartElement("BacnetProperties");
                WriteProperty(writer, "ObjectName", obj.ObjectName);
                WriteProperty(writer, "Description", obj.Description);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes one BacnetProperty element holding a Name and a Value child.
        /// </summary>
        private static void WriteProperty(XmlWriter writer, string name, string value)
        {
            writer.WriteStartElement("BacnetProperty");
            writer.WriteElementString("Name", name);
            writer.WriteElementString("Value", value);
            writer.WriteEndElement();
        }
    }

    [XmlRoot("Devices")]
    public class RemoteDevicesContent : IXmlSerializable
    {
        public IList<RemoteDevice> Devices { get; set; }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Wraps every device in RemoteDevices, and an empty list gives an empty RemoteDevices
        /// element.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            writer.WriteStartElement("RemoteDevices");
            foreach (RemoteDevice device in Devices)
            {
                // The Device element is opened here because RemoteDeviceContent.WriteXml writes
                // only the children, so without it the fields of consecutive devices would run
                // together.
                writer.WriteStartElement("Device");
                new RemoteDeviceContent { Device = device }.WriteXml(writer);
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }
    }

    /// <summary>
    /// The remote BACnet/IP devices the controller sees; discoveries run as jobs (see the jobs routes)
    /// </summary>
    [RoutePrefix("api/rest/v1/protocols/bacnet/remote")]
    public class RemoteDevicesController : BaseApiController
    {
        /// <summary>
        /// Set only by the constructor, from the injected service.
        /// </summary>
        public IRemoteDeviceService Service { get; private set; }

        public RemoteDevicesController(IRemoteDeviceService service)
        {
            Service = service;
        }

        /// <summary>
        /// Starts a devices discovery; the body is a Discovery element (clearCache,
        /// deviceInstanceRangeLowLimit, deviceInstanceRangeHighLimit, networkAddress, timeout), each optional
        /// </summary>
        [HttpPost]
        [Route("devices/start-discovery/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public async Task<IHttpActionResult> StartDevicesDiscovery(string encode)
        {
            try
            {
                // Any encode other than xml is thrown inside the try, so the caller gets
                // InternalServerError and not NotFound.
                if (encode != FixedRoutes.Encode.Xml)
                {
                    throw new NotSupportedException();
                }
                // Null when the request body is empty or whitespace, so every parameter below
                // keeps its default.
                XElement body = await ReadBodyAsync();
                var parameters = new RemoteDeviceDiscovery();
                // The cast to a nullable type gives null when the element or the body is missing,
                // and the value then falls back to the RemoteDeviceDiscovery default. For example,
                // a body of Discovery with only timeout 5000 gives ClearCache false, a range of 0
                // to 4194302, network 65535 and a timeout of 5000. A value that cannot be parsed
                // throws a FormatException. The element names are case sensitive and are looked up
                // only as direct children of the root.
                parameters.ClearCache = (bool?)body?.Element("clearCache") ?? parameters.ClearCache;
                parameters.DeviceInstanceRangeLowLimit = (int?)body?.Element("deviceInstanceRangeLowLimit") ?? parameters.DeviceInstanceRangeLowLimit;
                parameters.DeviceInstanceRangeHighLimit = (int?)body?.Element("deviceInstanceRangeHighLimit") ?? parameters.DeviceInstanceRangeHighLimit;
                parameters.NetworkAddress = (int?)body?.Element("networkAddress") ?? parameters.NetworkAddress;
                parameters.Timeout = (int?)body?.Element("timeout") ?? parameters.Timeout;
                // The service returns the job id at once, and the discovery results reach the
                // cache later through GetDevices.
                return GetFormattedResult(new StartDiscoveryContent { JobId = Service.StartDevicesDiscovery(parameters) }, encode);
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while starting the remote devices discovery", e);
            }
        }

        [HttpGet]
        [Route("devices/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public IHttpActionResult GetDevices(string encode)
        {
            try
            {
                if (encode != FixedRoutes.Encode.Xml)
                {
                    throw new NotSupportedException();
                }
                return GetFormattedResult(new RemoteDevicesContent { Devices = Service.GetDevices() }, encode);
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while retreiving the remote devices", e);
            }
        }

        /// <summary>
        /// Starts reading a known device's objects; the body is a Discovery element with ForceUpdate
        /// </summary>
        [HttpPost]
        [Route("devices/{deviceInstance:int}/objects/start-discovery/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public async Task<IHttpActionResult> StartObjectsDiscovery(int deviceInstance, string encode)
        {
            try
            {
                if (encode != FixedRoutes.Encode.Xml)
                {
                    throw new NotSupportedException();
                }
                XElement body = await ReadBodyAsync();
                // ForceUpdate defaults to false. A null id means the device instance is not in the
                // cache, which the service reports before any job starts.
                string jobId = Service.StartObjectsDiscovery(deviceInstance, (bool?)body?.Element("ForceUpdate") ?? false);
                if (jobId == null)
                {
                    return NotFound();
                }
                return GetFormattedResult(new StartDiscoveryContent { JobId = jobId }, encode);
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while starting the objects discovery of remote device " + deviceInstance, e);
            }
        }

        [HttpGet]
        [Route("devices/{deviceInstance:int}/objects/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public IHttpActionResult GetDeviceObjects(int deviceInstance, string encode)
        {
            try
            {
                if (encode != FixedRoutes.Encode.Xml)
                {
                    throw new NotSupportedException();
                }
                // Reads the device from the cache, with whatever objects the last objects
                // discovery stored in it.
                RemoteDevice device = Service.GetDevice(deviceInstance);
                if (device == null)
                {
                    return NotFound();
                }
                return GetFormattedResult(new RemoteDeviceContent { Device = device }, encode);
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while retreiving the objects of remote device " + deviceInstance, e);
            }
        }

        /// <summary>
        /// Malformed XML makes XElement.Parse throw an XmlException, which the calling route turns
        /// into InternalServerError.
        /// </summary>
        private async Task<XElement> ReadBodyAsync()
        {
            string body = await Request.Content.ReadAsStringAsync();
            return string.IsNullOrWhiteSpace(body) ? null : XElement.Parse(body);
        }
    }
}
