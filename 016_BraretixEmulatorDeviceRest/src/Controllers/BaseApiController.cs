/*
 * Base for the emulator's Web API controllers, supplying shared logging and response builders.
 * Actions pass a value and an encode string to GetFormattedResult, which narrows the formatters
 * used for content negotiation to the one chosen by that string. File downloads go through
 * GetReadStreamResponseAsync, which wraps a stream as an attachment. The InternalServerError and
 * BadRequest variants write the error to the shared default logger before returning the standard
 * result.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Formatting;
using System.Threading.Tasks;
using System.Web.Http;
using System.Web.Http.ModelBinding;
using System.Web.Http.Results;
using System.Xml.Serialization;
using NLog;
using System;

namespace Braretix.Emulator.Device.Rest.Controllers
{
    public abstract class BaseApiController : ApiController
    {
        /// <summary>
        /// Logger is used to log the information or errors 
        /// </summary>
        protected virtual Logger Logger
        {
            get
            {
                return Helper.Instance.DefaultLogger;
            }
        }
        protected NegotiatedContentResult<T> GetFormattedResult<T>(T value, string encode)
        {
            return GetFormattedResult(value, encode, HttpStatusCode.OK);
        }

        protected NegotiatedContentResult<T> GetFormattedResult<T>(T value, string encode, HttpStatusCode statusCode)
        {
            List<MediaTypeFormatter> formaters = GetRightFormatters<T>(encode);
            // Negotiation runs against the narrowed list, so when only one formatter is left, that
            // formatter normally writes the response.
            return new NegotiatedContentResult<T>(statusCode, value, Configuration.Services.GetContentNegotiator(), Request, formaters);
        }

        protected List<MediaTypeFormatter> GetRightFormatters<T>(string encode)
        {
            // The list starts as all configured formatters, so an encode value that matches none
            // of the cases below (for example "bin" or null) leaves ordinary negotiation over the
            // full set. The comparisons ignore case, so "XML" and "xml" both take the XML branch.
            List<MediaTypeFormatter> formaters = Configuration.Formatters.ToList();
            if (string.Equals(encode, "xml", System.StringComparison.InvariantCultureIgnoreCase))
            {
                XmlMediaTypeFormatter formater = new XmlMediaTypeFormatter();
                // A serializer registered for T makes the XML formatter use XmlSerializer, which
                // honours the XmlRoot and IXmlSerializable types the controllers return, instead
                // of its default data contract serializer.
                formater.SetSerializer<T>(new XmlSerializer(typeof(T)));
                formaters = new List<MediaTypeFormatter>() { formater };
            }
            else if (string.Equals(encode, "json", System.StringComparison.InvariantCultureIgnoreCase))
            {
                formaters = new List<MediaTypeFormatter>() { Configuration.Formatters.JsonFormatter };
            }
            else if (string.Equals(encode, "text", System.StringComparison.InvariantCultureIgnoreCase))
            {
                formaters = new List<MediaTypeFormatter>() { Configuration.Formatters.JsonFormatter };
            }
            return formaters;
        }

        protected async Task<IHttpActionResult> GetReadStreamResponseAsync(System.IO.Stream stream, string name)
        {
            Logger.Trace("Reading stream " + name);

            var content = new StreamContent(stream);
            // The stream obtained here is only used for its Length, which sets Content-Length
            // below; the response body is the StreamContent itself.
            stream = await content.ReadAsStreamAsync();

            Logger.Trace("Building response for downloading the stream " + name);
            StatusCode(HttpStatusCode.OK);
            HttpResponseMessage message = Request.CreateResponse();
            message.Content = content;
            // An attachment disposition with FileName set to name makes clients save the body as a
            // file; name is used as given, for example a path such as logs/a.txt.
            message.Content.Headers.ContentDisposition = new System.Net.Http.Headers.ContentDispositionHeaderValue("attachment");
            message.Content.Headers.ContentDisposition.FileName = name;
            message.Content.Headers.ContentType = new System.Net.Http.Headers.MediaTypeHeaderValue("application/octet-stream");
            message.Content.Headers.ContentLength = stream.Length;
            message.StatusCode = HttpStatusCode.OK;
            return new ResponseMessageResult(message);
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        protected ExceptionResult InternalServerError(string message, Exception exception)
        {
            Logger.Error(message, exception);
            // The client receives a new exception carrying only message, while the original
            // exception goes only to the log.
            return base.InternalServerError(new Exception(message));
        }

        protected override InvalidModelStateResult BadRequest(ModelStateDictionary modelState)
        {
            // Only the first model-state entry with errors is logged, and only its first message;
            // the full model state is still returned to the client.
            var errorModel = ModelState.Values.FirstOrDefault(v => v.Errors.Count != 0);
            if (errorModel != null)
            {
                var message = errorModel.Errors.First().ErrorMessage;
                Helper.Instance.DefaultLogger.Error(message);
            }
            return base.BadRequest(modelState);
        }
    }
}
