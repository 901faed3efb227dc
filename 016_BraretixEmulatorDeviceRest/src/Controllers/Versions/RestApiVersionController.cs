/*
 * Answers GET api/rest with the JSON {"versions":[1]}, listing 1 as the only REST API version.
 */
using Newtonsoft.Json;
using System.Web.Http;

namespace Braretix.Emulator.Device.Rest.Controllers.Versions
{
    [Route("api/rest")]
    public class RestApiVersionController : BaseApiController
    {
        [HttpGet]
        public IHttpActionResult RestApiVersions()
        {
            return Json(JsonConvert.DeserializeObject("{\"versions\":[1]}"));
        }
    }
}
