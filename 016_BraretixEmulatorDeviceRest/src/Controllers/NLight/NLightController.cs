/*
 * Answers the nLight protocol endpoints with empty lists: devices, profiles and channels each
 * return just an empty root element in XML. The three content classes write nothing inside the
 * root named by their XmlRoot attribute, and they are write-only, since reading them throws. The
 * controller has no service behind it and rejects every encode other than the XML one.
 */
using System;
using System.Web.Http;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using Braretix.Emulator.Device.Model.Services;

namespace Braretix.Emulator.Device.Rest.Controllers.NLight
{
    /// <summary>
    /// Serializes as an empty NLightProfiles element, because WriteXml adds no children and the
    /// root name comes from XmlRoot through the XmlSerializer that GetRightFormatters sets up.
    /// </summary>
    [XmlRoot("NLightProfiles")]
    public class NoProfilesContent : IXmlSerializable
    {
        public XmlSchema GetSchema()
        {
            return null;
        }
        public virtual void ReadXml(XmlReader reader)
        {
            throw new NotImplementedException();
        }
        public virtual void WriteXml(XmlWriter writer)
        {
            // Nothing to do. 
        }
    }

    /// <summary>
    /// Same pattern as NoProfilesContent, producing an empty NLightDevices element.
    /// </summary>
    [XmlRoot("NLightDevices")]
    public class NoDevicesContent : IXmlSerializable
    {
        public XmlSchema GetSchema()
        {
            return null;
        }
        public virtual void ReadXml(XmlReader reader)
        {
            throw new NotImplementedException();
        }
        public virtual void WriteXml(XmlWriter writer)
        {
            // Nothing to do. 
        }
    }

    /// <summary>
    /// Same pattern again, producing an empty NLightChannels element.
    /// </summary>
    [XmlRoot("NLightChannels")]
    public class NoChannelsContent : IXmlSerializable
    {
        public XmlSchema GetSchema()
        {
            return null;
        }
        public virtual void ReadXml(XmlReader reader)
        {
            throw new NotImplementedException();
        }
        public virtual void WriteXml(XmlWriter writer)
        {
            // Nothing to do. 
        }
    }

    [RoutePrefix("api/rest/v1/protocols/nlight")]
    public class NLightController : BaseApiController
    {
        /// <summary>
        /// The route is the FixedRoutes.Nlight.Devices segment followed by an optional alphabetic
        /// encode that defaults to the XML value; the profiles and channels actions below follow
        /// the same shape.
        /// </summary>
        [HttpGet]
        [Route(FixedRoutes.Nlight.Devices + "/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public IHttpActionResult GetDevices(string encode)
        {
            try
            {
                // A non-XML encode throws inside the try block, so the caller gets a logged 500
                // rather than a 4xx status.
                if (encode != FixedRoutes.Encode.Xml)
                {
                    throw new NotSupportedException();
                }
                return GetFormattedResult(new NoDevicesContent(), encode);
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while retreiving nLight devices encode=" + encode, e);
            }
        }

        [HttpGet]
        [Route(FixedRoutes.Nlight.Profiles + "/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public IHttpActionResult GetProfiles(string encode)
        {
            try
            {
                if (encode != FixedRoutes.Encode.Xml)
                {
                    throw new NotSupportedException();
                }
                return GetFormattedResult(new NoProfilesContent(), encode);
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while retreiving nLight profiles encode=" + encode, e);
            }
        }

        [HttpGet]
        [Route(FixedRoutes.Nlight.Channels + "/{encode:alpha=" + FixedRoutes.Encode.Xml + "}")]
        public IHttpActionResult GetChannels(string encode)
        {
            try
            {
                if (encode != FixedRoutes.Encode.Xml)
                {
                    throw new NotSupportedException();
                }
                return GetFormattedResult(new NoChannelsContent(), encode);
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while retreiving nLight channels encode=" + encode, e);
            }
        }
    }
}
