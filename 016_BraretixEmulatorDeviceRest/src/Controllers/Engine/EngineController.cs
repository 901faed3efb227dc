using System;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Web;
using System.Web.Http;
using System.Xml;
using System.Xml.Serialization;
using Braretix.Emulator.Device.Model.Services.Engine;

namespace Braretix.Emulator.Device.Rest.Controllers.Engine
{
    /// <summary>
    /// Handles the Web API end points for the engine services.
    /// </summary>
    [RoutePrefix("api/rest/v1/engine")]
    public class EngineController
        : BaseApiController
    {
        /// <summary>
        /// Gets the engine service instance.
        /// </summary>
        /// <value>
        /// The engine service instance.
        /// </value>
        public IEngineService Service { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="EngineController" /> class.
        /// </summary>
        public EngineController(IEngineService service)
        {
            Service = service;
        }

        /// <summary>
        /// Handles the get resource list HTTP endpoint.
        /// </summary>
        /// <param name="encode">The encode.</param>
        /// <returns></returns>
        [HttpGet, Route("resources/{encode:alpha=text}")]
        public IHttpActionResult GetResourceList(string encode)
        {
            try
            {
                // The route only defaults to "text"; any other alphabetic value still matches. It
                // throws here so the catch turns it into a 500 rather than a 400.
                if (encode != "text")
                {
                    throw new NotSupportedException();
                }

                if (Logger.IsTraceEnabled)
                {
                    Logger.Trace("Reading resources");
                }

                // Gets the resource list
                var resources = Service.GetResourceList();

                // Write result
                StringBuilder builder = new StringBuilder();
                // Each resource is written as one line of five tab-separated fields ending in
                // CRLF, in the order type, number, BACnet object type, name, CRC. Clients split on
                // these separators, so field order and delimiters must not change.
                foreach (var resource in Service.GetResourceList())
                {
                    builder.Append(resource.ResourceType);
                    builder.Append('\t');
                    builder.Append(resource.Number);
                    builder.Append('\t');
                    builder.Append(resource.BacnetObjectType);
                    builder.Append('\t');
                    builder.Append(resource.Name);
                    builder.Append('\t');
                    builder.Append(resource.Crc);
                    builder.Append("\r\n");
                }

                // Build result
                var result = Request.CreateResponse();
                // The StringContent is created with the default encoding and text/plain. Replacing
                // the ContentType header afterwards drops any charset parameter.
                result.Content = new StringContent(builder.ToString());
                result.Content.Headers.ContentType = new MediaTypeHeaderValue("text/plain");
                result.StatusCode = HttpStatusCode.OK;

                return new System.Web.Http.Results.ResponseMessageResult(result);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while reading resources", ex);
            }
        }

        /// <summary>
        /// Handles the get config manager HTTP endpoint.
        /// </summary>
        /// <param name="encode">The encode.</param>
        /// <returns></returns>
        [HttpGet, Route("config-manager/{encode:alpha=xml}")]
        public IHttpActionResult GetConfigManager(string encode)
        {
            try
            {
                // Only "xml" is accepted. Other values fall into the catch and return a 500 whose
                // message mentions resources.
                if (encode != "xml")
                {
                    throw new NotSupportedException();
                }

                if (Logger.IsTraceEnabled)
                {
                    Logger.Trace("Reading config manager");
                }

                // Gets the busy state
                var isBusy = Service.IsConfigManagerBusy();
                // The busy flag is wrapped in the ConfigManager XML type so GetFormattedResult can
                // serialize it.
                var content = new GetConfigManagerContent { IsBusy = isBusy };

                return GetFormattedResult(content, encode);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while reading resources", ex);
            }
        }

        /// <summary>
        /// Handles the start debugger HTTP endpoint.
        /// </summary>
        /// <param name="encode">The encode.</param>
        /// <returns></returns>
        [HttpPost, Route("debugger/start/{encode:alpha=xml}")]
        public IHttpActionResult StartDebugger(string encode)
        {
            try
            {
                // The encode segment is validated even though no body is returned, so non-xml
                // values fail with a 500.
                if (encode != "xml")
                {
                    throw new NotSupportedException();
                }

                if (Logger.IsTraceEnabled)
                {
                    Logger.Trace("Starting debugger");
                }

                Service.StartDebugger();

                // Builds ok result
                return StatusCode(HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while starting debugger", ex);
            }
        }

        /// <summary>
        /// Handles the stop debugger HTTP endpoint.
        /// </summary>
        /// <param name="encode">The encode.</param>
        /// <returns></returns>
        [HttpPost, Route("debugger/stop/{encode:alpha=xml}")]
        public IHttpActionResult StopDebugger(string encode)
        {
            try
            {
                if (encode != "xml")
                {
                    throw new NotSupportedException();
                }

                if (Logger.IsTraceEnabled)
                {
                    Logger.Trace("Stopping debugger");
                }

                Service.StopDebugger();

                // Builds ok result
                return StatusCode(HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while stopping debugger", ex);
            }
        }

        /// <summary>
        /// Handles the HTTP action to reset all properties in the device.
        /// </summary>
        /// <returns></returns>
        [HttpPost, Route("persistence/reset")]
        public IHttpActionResult ResetPersistency()
        {
            try
            {
                // With no index, every stored property in the device is reset. The overload below
                // limits the reset to one resource.
                Service.ResetPersistency();

                // Builds ok result
                return StatusCode(HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while resetting persistency", ex);
            }
        }

        /// <summary>
        /// Handles the HTTP action to reset all properties in the resource identified by its object index.
        /// </summary>
        /// <param name="objectIndex">The object index.</param>
        /// <returns></returns>
        [HttpPost, Route("persistence/{objectIndex:int}/reset")]
        public IHttpActionResult ResetPersistency(int objectIndex)
        {
            try
            {
                Service.ResetPersistency(objectIndex);

                // Builds ok result
                return StatusCode(HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while resetting persistency", ex);
            }
        }

        /// <summary>
        /// Handles the HTTP action to apply an override on the network value identified by its object index.
        /// </summary>
        /// <param name="objectIndex">The object index.</param>
        /// <returns></returns>
        [HttpPost, Route("network-values/{objectIndex:int}/override")]
        public IHttpActionResult OverrideNetworkValue(int objectIndex)
        {
            try
            {
                XmlDocument doc = new XmlDocument();
                // A null XmlResolver stops the document from resolving external entities or DTDs
                // named in the request body.
                doc.XmlResolver = null;
                // Reading .Result blocks the request thread until the body is fully read. An empty
                // or malformed body throws here and returns a 500.
                doc.LoadXml(Request.Content.ReadAsStringAsync().Result);

                // The root element must be named Value. A missing node gives a null reference, and
                // an unparsable number throws; both become a 500. Convert.ToSingle uses the
                // invariant culture, so "1.5" parses the same under any server culture.
                var newValue = Convert.ToSingle(doc.SelectSingleNode("/Value").InnerText, CultureInfo.InvariantCulture);

                Service.OverrideNetworkValue(objectIndex, newValue);

                // Builds ok result
                return StatusCode(HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while overriding network value", ex);
            }
        }

        /// <summary>
        /// Handles the read resource content HTTP action.
        /// </summary>
        /// <param name="content">The content.</param>
        /// <param name="encode">The encode.</param>
        /// <returns></returns>
        [HttpPost, Route("resources/read-property-multiple/{encode:alpha=xml}")]
        public IHttpActionResult ReadResourcePropertyMultiple([FromBody]ReadResourcePropertyMultipleContent content, string encode)
        {
            try
            {
                if (encode != "xml")
                {
                    // Unlike the other endpoints, an unsupported encoding here returns a 400 with
                    // a message instead of a 500.
                    return BadRequest(encode + " is not supported. XML encoding is the only one supported in read resource multiple request");
                }

                // Read back
                var requestedReferences = content.ResourceReferences.Select(pr => pr.ToResourcePropertyReference()).ToList();
                // A body that fails to bind leaves content null. That throws here and is reported
                // as a 500.
                var propertyReferences = Service.ReadResourceMultiple(requestedReferences);
                // The core results are copied back into DTOs with their Value filled in. The
                // response therefore echoes each reference with its value.
                var result = propertyReferences.ToList().ConvertAll(r => new ResourcePropertyReferenceDTO { Property = r.Property, ModuleIndex = r.ModuleIndex, ResourceIndex = r.ResourceIndex, Value = r.Value });

                //Return response
                var readResultContent = new ReadResourcePropertyMultipleContent { ResourceReferences = result };

                return GetFormattedResult(readResultContent, encode);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while reading resource properties", ex);
            }
        }

        /// <summary>
        /// Handles the HTTP action to apply an override on the timer identified by its number.
        /// </summary>
        /// <param name="content">The timer content.</param>
        /// <param name="timerNumber">The timer number.</param>
        /// <returns></returns>
        [HttpPost, Route("resources/timers/timer/{timerNumber:int}")]
        public IHttpActionResult SetTimer([FromBody]SetTimerContent content, int timerNumber)
        {
            try
            {
                // The route number is 1-based and the service index is 0-based, so timer 1 maps to
                // index 0. Timer 0 is passed on as -1.
                Service.SetTimer((timerNumber - 1), content.Value);

                // Builds ok result
                return StatusCode(HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while setting timer", ex);
            }
        }

        /// <summary>
        /// Handles the HTTP action to apply an override on the internal timer identified by its number.
        /// </summary>
        /// <param name="content">The timer content.</param>
        /// <param name="timerNumber">The timer number.</param>
        /// <returns></returns>
        [HttpPost, Route("resources/timers/internal-timer/{timerNumber:int}")]
        public IHttpActionResult SetInternalTimer([FromBody]SetTimerContent content, int timerNumber)
        {
            try
            {
                // Same 1-based to 0-based shift as SetTimer: internal-timer 3 becomes index 2.
                Service.SetInternalTimer((timerNumber - 1), content.Value);

                // Builds ok result
                return StatusCode(HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                return InternalServerError("Error occured while setting internal timer", ex);
            }
        }
    }
}
