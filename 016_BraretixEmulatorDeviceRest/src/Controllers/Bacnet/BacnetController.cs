using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web.Http;
using Braretix.Emulator.Device.Model.IoC;
using Braretix.Emulator.Device.Model.Services.Bacnet;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Emulator.Device.Rest.Controllers.Engine;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus;
using Newtonsoft.Json.Linq;
using Ninject;
using ArgumentException = System.ArgumentException;
using Exception = System.Exception;

namespace Braretix.Emulator.Device.Rest.Controllers.Bacnet
{
    /// <summary>
    /// Every route below is relative to this prefix, so changing it moves all BACnet endpoints at
    /// once.
    /// </summary>
    [RoutePrefix("api/rest/v1/protocols/bacnet/local")]
	public class BacnetController : BaseApiController
    {
        /// <summary>
        /// Injected by the constructor and never reassigned outside it, so each request sees the
        /// same service it was built with.
        /// </summary>
        public IBacnetService Service { get; private set; }

        /// <summary>
        /// Default Constructor
        /// </summary>
        public BacnetController(IBacnetService service)
        {
            Service = service;
        }

        #region service Controller

        /// <summary>
        /// Read a given property
        /// </summary>
        /// <returns>the bacnet property</returns>
        [HttpGet]
        [Route("objects/{objectType:alpha}/{objectInstance:int}/properties/{propertyName:alpha}/{arrayIndex:int=-1}/{encode:alpha=xml}")]
        public async Task<IHttpActionResult> ReadPropertyAsync(string objectType, int objectInstance, string propertyName, int arrayIndex, string encode)
        {
            // Every failure, including a bad enum name or an unsupported encoding, ends in the
            // catch and becomes a 500 rather than a 400.
            try
            {
                // only bin format is accepted currently.
                if (encode != "bin")
		            throw new NotSupportedException();

                ObjectType ot;
                // Parsing ignores case, so "analoginput" and "AnalogInput" name the same type; an
                // unknown name throws and reaches the catch.
                if (!System.Enum.TryParse(objectType, true, out ot))
					throw new ArgumentException();

                PropertyIdentifier pi;
                if (!System.Enum.TryParse(propertyName, true, out pi))
					throw new ArgumentException();

                // The check keeps the message string from being built when trace logging is off.
                if (Logger.IsTraceEnabled)
	            {
		            Logger.Trace("Reading bacnet property " + $"{ot}/{objectInstance}/{pi}/{arrayIndex}");
	            }

	            // An array index of -1, the route default, is passed on unchanged; its meaning is
	            // left to the service.
	            var value = Service.ReadProperty(ot, objectInstance, pi, arrayIndex);
		        return await GetReadStreamResponseAsync(new MemoryStream(value), "value");
            }
            catch (Exception exception)
            {
                // The message uses the raw route values, since the parsed enums may not exist when
                // parsing is what failed.
                return InternalServerError("Error occured while reading bacnet property="
                        + $"{objectType}/{objectInstance}/{propertyName}/{arrayIndex} encode={encode}", exception);
            }
        }

		/// <summary>
		/// Write a given property
		/// </summary>
		/// <returns>the status code indicating the outcome of the request</returns>
		[HttpPost]
		[Route("objects/{objectType:alpha}/{objectInstance:int}/properties/{propertyName:alpha}/{arrayIndex:int=-1}/{priority:int=-1}/{encode:alpha=bin}")]
		public async Task<IHttpActionResult> WritePropertyAsync(string objectType, int objectInstance, string propertyName, int arrayIndex, int priority, string encode)
		{
			// Any thrown error, including a rejected encoding, reaches the catch and is answered
			// as a 500.
			try
			{
				// only bin format is accepted currently.
				if (encode != "bin")
					throw new NotSupportedException();

				ObjectType objectTypeValue;
				if (!System.Enum.TryParse(objectType, true, out objectTypeValue))
					throw new ArgumentException();

				PropertyIdentifier propertyId;
				if (!System.Enum.TryParse(propertyName, true, out propertyId))
					throw new ArgumentException();

				if (Logger.IsTraceEnabled)
				{
					Logger.Trace($"Writing bacnet property {objectTypeValue}/{objectInstance}/{propertyId}/{arrayIndex}/{priority}");
				}
				// Uploaded parts are buffered as files in the temp folder before they are read.
				var multipartProvider = new MultipartFormDataStreamProvider(Helper.Instance.TempFolder);
				await Request.Content.ReadAsMultipartAsync(multipartProvider);
				// Each uploaded file becomes one write, in upload order; a request with no file
				// parts writes nothing and still returns 200.
				foreach (var fileData in multipartProvider.FileData)
				{
					Logger.Debug("Parsing multipart data for file " + fileData.LocalFileName);
					var value = File.ReadAllBytes(fileData.LocalFileName);
					// The temp file is deleted before the write, so it is gone even when the write
					// then throws.
					await IoCKernel.Instance.Get<IFileSystemService>().DeleteFile(fileData.LocalFileName);
					Service.WriteProperty(objectTypeValue, objectInstance, propertyId, arrayIndex, priority, value);
				}
				return StatusCode(HttpStatusCode.OK);
			}
			catch (Exception exception)
			{
				// The message says "reading" though this is the write route; search logs for that
				// wording.
				return InternalServerError("Error occured while reading bacnet property="
						   + $"{objectType}/{objectInstance}/{propertyName}/{arrayIndex}/{priority} encode={encode}",
					exception);
			}
		}

		/// <summary>
		///     Execute a bacnet private transfer
		/// </summary>
		/// <returns> the private transfer response</returns>
		[HttpPost]
		[Route("private-services/{privateServiceNumber:int}/{encode:alpha=bin}")]
		public async Task<IHttpActionResult> ExecutePrivateTransfer(int privateServiceNumber, string encode)
		{
			try
			{
				// only bin format is accepted currently.
				if (encode != "bin")
					throw new NotSupportedException();

				if (Logger.IsTraceEnabled)
				{
					Logger.Trace($"Executing private service {privateServiceNumber}");
				}
				var multipartProvider = new MultipartFormDataStreamProvider(Helper.Instance.TempFolder);
				await Request.Content.ReadAsMultipartAsync(multipartProvider);
				// With no uploaded file the reply is an empty body rather than an error.
				var response = new byte[] { };
				foreach (var fileData in multipartProvider.FileData)
				{
					Logger.Debug("Parsing multipart data for file " + fileData.LocalFileName);
					var value = File.ReadAllBytes(fileData.LocalFileName);
					response = Service.ExecutePrivateTransfer(privateServiceNumber, value);
					// Only the first uploaded file is sent to the service; any later parts are
					// ignored, and their temp files are never deleted.
					break;
				}
				return await GetReadStreamResponseAsync(new MemoryStream(response), "value");
			}
			catch (Exception exception)
			{
				return InternalServerError("Error occured private transfer service "
						   + $"{privateServiceNumber} encode={encode}",
						   exception);
			}
		}

		/// <summary>
		/// Executes a ReadPropertyMultiple request.
		/// The result of each property read is either an property value DTO or an error property value DTO
		/// </summary>
		/// <param name="content">the request content</param>
		/// <param name="encode">the request/response format either json, xml, bin</param>
		/// <returns>the request status code indicating the outcome of the request</returns>
		[HttpPost]
        [Route("objects/read-property-multiple/{encode:alpha=xml}")]
        public IHttpActionResult ReadPropertyMultiple([FromBody] ReadPropertyMultipleContent content, [FromUri]string encode)
        {
            try
            {
                // The check on the body's own Encode is separate from the URI encode, which only
                // picks the reply format.
                if (!ModelState.IsValid)
                    return BadRequest(ModelState);

                // only bin format is accepted currently.
                if (content.Encode != "asn")
                    return BadRequest(content.Encode + " is not supported. ASN encoding is the only one supported in read multiple request");

                // The list is built once because results are paired with requests by position.
                var requests = content.PropertyReferences.Select(pr => pr.ToObjectPropertyReference()).ToList();
                // The service must return one result per request, in order; a shorter result list
                // leaves requests unanswered, and a longer one throws out of range. Each result is
                // an ASN byte array or a field bus error, and any other type throws.
                var result = Service.ReadPropertyMultiple(requests).ToList()
                    .Select((v, i) => ObjectPropertyValueDTO.CreateObjectPropertyValueDTO(requests[i], v))
                    .OfType<ObjectPropertyReferenceDTO>().ToList();

                // The reply keeps the request's Encode and swaps in the per-property results.
                return GetFormattedResult(new ReadPropertyMultipleContent { Encode = content.Encode, PropertyReferences = result }, encode);
	        }
            catch (Exception exception)
            {
                return InternalServerError("Error occured while executing read property multiple", exception);
            }
		}


		/// <summary>
		/// Executes a WritePropertyMultiple request.
		/// </summary>
		/// <param name="content">the request content</param>
		/// <param name="encode">the request/response format either json, xml, bin</param>
		/// <returns>the request status code indicating the outcome of the request</returns>
		[HttpPost]
		[Route("objects/write-property-multiple/{encode:alpha=bin}")]
		public IHttpActionResult WritePropertyMultiple([FromBody] WritePropertyMultipleContent content, [FromUri]string encode)
		{
			try
			{
				if (!ModelState.IsValid)
					return BadRequest(ModelState);

				// only asn bin format is accepted currently.
				if (content.Encode != "asn")
					return BadRequest(content.Encode + " is not supported. ASN encoding is the only one supported in read multiple request");

				// Every reference is converted before anything is written, so one bad entry stops
				// the whole batch.
				var data = content.PropertyReferences.Select(pw => pw.ToTuple()).ToList();
				Service.WritePropertyMultiple(data);

				return Ok();
			}
			catch (Exception exception)
			{
				// The message says "read" though this is the write route.
				return InternalServerError("Error occured while executing read property multiple"
					, exception);
			}
		}

		/// <summary>
		/// Read the trend logs values for given bacnet object
		/// </summary>
		/// <param name="objectType">The object type </param>
		/// <param name="objectInstance">The object instance</param>
		/// <param name="start">The start timestamp</param>
		/// <param name="stop">The stop timestamp</param>
		/// <param name="limit">The limit for how many values we should fetch</param>
		/// <param name="dataOnly">Flag to indicates the API caller is only interested in trend log values. Defaults true.</param>
		/// <param name="descending">Is the result set should be in descending order. Defaults true</param>
		/// <param name="encode">The format (json, xml) to use in result. Defaults json</param>
		/// <returns>the status code indicating the outcome of the request</returns>
		[HttpGet]
		[Route("objects/{objectType:alpha}/{objectInstance:int}/trend/{start:datetime?}/{stop:datetime?}/{limit:int?}/{dataOnly:bool?}/{descending:bool?}/{encode:alpha?}")]
		public IHttpActionResult ReadTrendLogsAsync(string objectType,
			int objectInstance,
			System.DateTime? start = null,
			System.DateTime? stop = null,
			int limit = int.MaxValue,
			bool dataOnly = true,
			bool descending = true,
			string encode = "json")
		{
			// Only "bin" is refused here; any other encode value is passed on to the formatter.
			try
			{
				// only json, xml formats are accepted currently.
				if (encode == "bin")
					throw new NotSupportedException();

				ObjectType index;
				if (!Enum.TryParse(objectType, true, out index))
					throw new ArgumentException();

				// The stopwatch exists only while debug is on; the second check relies on debug
				// being still on.
				Stopwatch sw = null;
				if (Logger.IsDebugEnabled)
				{
					sw = Stopwatch.StartNew();
					Logger.Debug($"Retreiving trend logs for request on bacnet object ={objectType}/{objectInstance} encode={encode}");
				}

				// ToList runs the query here, so the timing covers the full fetch.
				var logs = Service.ReadTrendLogs(index, objectInstance, start, stop, limit, dataOnly, descending).ToList();

				if (Logger.IsDebugEnabled)
				{
					sw.Stop();
					var elapsed = sw.Elapsed;
					// Elapsed.Milliseconds is only the milliseconds part of the time, so 1.25 s
					// logs as 250.
					Logger.Debug($"{logs.Count} Trend logs retreived on bacnet object ={objectType}/{objectInstance} encode={encode} in {elapsed.Milliseconds}");
				}

				return GetFormattedResult(logs, encode);
			}
			catch (Exception exception)
			{
				return InternalServerError($"Error retreiving trend log records for bacnet object ={objectType}/{objectInstance} encode={encode}", exception);
			}
		}

		/// <summary>
		/// Clear the overriden and values for all the object properties
		/// </summary>
		/// <returns>the status code indicating the outcome of the request</returns>
		[HttpPost]
		[Route("objects/clear-values")]
		public IHttpActionResult ClearObjectValuesAndOverrides()
		{
			try
			{
				if (!ModelState.IsValid)
					return BadRequest(ModelState);

				// Clears every object at once; no body or arguments are taken.
				Service.ClearObjectValuesAndOverrides();

				return Ok();
			}
			catch (Exception exception)
			{
				return InternalServerError("Error occured while executing clear objects values and overrides"
					, exception);
			}
		}

		/// <summary>
		/// Logs a cold start request on the emulator
		/// </summary>
		/// <returns>the status code indicating the outcome of the request</returns>
		[HttpPost]
		[Route("management/coldStart")]
		public IHttpActionResult ColdStart()
		{
			try
			{
				if (!ModelState.IsValid)
					return BadRequest(ModelState);
				// This only logs the request; no restart is performed here.
				Logger.Info("Cold start on emulator has been requested");

				return Ok();
			}
			catch (Exception exception)
			{
				return InternalServerError("Error occured while executing read property multiple"
					, exception);
			}
		}

		/// <summary>
		/// Gets the overridden resources.
		/// </summary>
		/// <param name="encode">the response format either json, xml</param>
		/// <returns>the overridden resources</returns>
		[HttpGet]
		[Route("objects/overrides/{encode:alpha=xml}")]
		public IHttpActionResult GetOverriddenResources([FromUri]string encode)
		{
			try
			{
				if (!ModelState.IsValid)
					return BadRequest(ModelState);
				
				// The list is materialised before the reply content is built from it.
				var overridden = Service.GetOverriddenResources().ToList();
				var response = new GetOverriddenResourcesContent();
				response.CreateOverriddenResourceList(overridden);

				return GetFormattedResult(response, encode);

			}
			catch (Exception exception)
			{
				return InternalServerError("Error occured while executing to get overridden resources."
					, exception);
			}
		}
		#endregion
	}
}
