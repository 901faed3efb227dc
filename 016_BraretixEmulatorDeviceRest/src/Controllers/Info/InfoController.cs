/*
 * Serves device information under api/rest/v1/info from the injected IInfoProvider, plus fixed
 * answers for extension discovery: starting it always returns 200 without doing anything, and its
 * state is always reported as stopped.
 */
using System;
using System.Web.Http;
using Braretix.Emulator.Device.Model.Services;

namespace Braretix.Emulator.Device.Rest.Controllers.Info
{
    [RoutePrefix("api/rest/v1/info")]
    public class InfoController : BaseApiController
    {
        public IInfoProvider Service { get; private set; }
        public InfoController(IInfoProvider service)
        {
            Service = service;
        }

        /// <summary>
        /// Both route segments are optional: GET api/rest/v1/info uses the FixedRoutes.Encode.Xml
        /// value and depth 10, and the alpha constraint keeps a number from binding as encode.
        /// </summary>
        [HttpGet]
        [Route("{encode:alpha=" + FixedRoutes.Encode.Xml + "}/{depth:int=10}")]
        public IHttpActionResult GetInfo(string encode, int depth)
        {
            try
            {
                var result = Service.GetInfo(depth);
                return GetFormattedResult(result, encode);
            }
            catch (Exception e)
            {
                return InternalServerError(string.Format("Error occured while retreiving info encode={0} depth={1}", encode, depth), e);
            }
        }

        [HttpPost]
        [Route("extension-management/discovery/start")]
        public IHttpActionResult StartExtensionDiscovery()
        {
            return Ok();
        }

        [HttpGet]
        [Route("extension-management/discovery/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public IHttpActionResult GetExtensionDiscoveryState(string encode)
        {
            // Only the XML encode is served; any other value throws NotSupportedException, which
            // this action does not catch.
            if (encode != FixedRoutes.Encode.Xml)
            {
                throw new NotSupportedException();
            }

            return GetFormattedResult("<ExtensionDiscovery><State>stopped</State></ExtensionDiscovery>", encode);
        }
    }
}
