using System.Web.Http;

namespace Braretix.Emulator.Device.Rest.Controllers.Challenge
{
    /// <summary>
    /// Handles the challenge response without encryption
    /// </summary>
    [Route("api/rest/challenge")]
    public class ChallengeController : BaseApiController
    {
        /// <summary>
        /// Handles the get challenge HTTP action by sending results.
        /// </summary>
        /// <returns></returns>
        [HttpGet]
        public IHttpActionResult Challenge()
        {
            // The endpoint always returns 200 with no body. The shown code performs no challenge
            // computation.
            return Ok();
        }
    }
}
