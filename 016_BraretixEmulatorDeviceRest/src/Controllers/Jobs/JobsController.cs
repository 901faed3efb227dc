/*
 * Serves the job service under api/rest/v1/jobs. Callers poll a job's state with the ids the
 * discovery routes return, and they can ask for it to be cancelled.
 */
using System;
using System.Web.Http;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using Braretix.Emulator.Device.Model.Services.Jobs;

namespace Braretix.Emulator.Device.Rest.Controllers.Jobs
{
    [XmlRoot("Job")]
    public class JobContent : IXmlSerializable
    {
        public Job Job { get; set; }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The bools are written with bool.ToString, so they read True or False, and Progress is
        /// written as a plain integer.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            writer.WriteElementString("Id", Job.Id);
            writer.WriteElementString("Progress", Job.Progress.ToString());
            writer.WriteElementString("Type", Job.Type);
            writer.WriteElementString("Cancelable", Job.Cancelable.ToString());
            writer.WriteElementString("Running", Job.Running.ToString());
        }
    }

    [RoutePrefix("api/rest/v1/jobs")]
    public class JobsController : BaseApiController
    {
        public IJobService Service { get; private set; }

        public JobsController(IJobService service)
        {
            Service = service;
        }

        [HttpGet]
        [Route("{jobId}/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public IHttpActionResult GetJob(string jobId, string encode)
        {
            try
            {
                if (encode != FixedRoutes.Encode.Xml)
                {
                    throw new NotSupportedException();
                }
                Job job = Service.GetJob(jobId);
                // An id the service does not know gives 404 and not an error.
                if (job == null)
                {
                    return NotFound();
                }
                return GetFormattedResult(new JobContent { Job = job }, encode);
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while retreiving job " + jobId, e);
            }
        }

        /// <summary>
        /// This route has no encode segment and reads no body. The service answering false gives
        /// 404, and otherwise the answer is an empty 200.
        /// </summary>
        [HttpPost]
        [Route("{jobId}/cancel")]
        public IHttpActionResult CancelJob(string jobId)
        {
            if (!Service.CancelJob(jobId))
            {
                return NotFound();
            }
            return Ok();
        }
    }
}
