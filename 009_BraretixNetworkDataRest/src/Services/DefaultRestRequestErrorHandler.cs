/*
 * Decides whether a failed REST response becomes an exception. HandleRequestError asks
 * IsStatusCodeSupported whether the resource object's type accepts the returned status code, and
 * calls GenerateException only when it does not. GenerateException throws a RestRequestException
 * whose text comes from FormatException. A type accepts a code either through a
 * SupportedHttpStatusCodeAttribute naming that code, or through a
 * SupportedHttpStatusCodesAttribute naming one of its properties that holds the accepted codes.
 * Subclasses can override GenerateException and FormatException to change the exception or its
 * message.
 */
using System;
using System.Linq;
using System.Net;
using System.Text;
using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Requests;

namespace Braretix.Network.Data.Rest.Services
{
    public class DefaultRestRequestErrorHandler : IRestRequestErrorHandler
    {
        public void HandleRequestError(RestRequestError error)
        {
            if (!IsStatusCodeSupported(error))
            {
                GenerateException(error);
            }
        }

        private bool IsStatusCodeSupported(RestRequestError error)
        {
            // Passing true includes attributes inherited from base classes; any single attribute
            // whose code equals the response code is enough.
            if (error.Resource.GetType().GetCustomAttributes(typeof(SupportedHttpStatusCodeAttribute), true).OfType<SupportedHttpStatusCodeAttribute>().ToArray().Any(
                    attr => attr.StatusCode == error.Response.StatusCode))
            {
                return true;
            }

            // Only the first SupportedHttpStatusCodesAttribute is consulted, even if several are
            // present.
            var propertyContainerAttributes = error.Resource.GetType().GetCustomAttributes(typeof(SupportedHttpStatusCodesAttribute), true).OfType<SupportedHttpStatusCodesAttribute>().FirstOrDefault();

            if (propertyContainerAttributes != null)
            {
                // The attribute text has braces trimmed and is used as a property name on the
                // resource, e.g. "{Codes}" reads property Codes from this instance; a value that
                // is not an IEnumerable<HttpStatusCode> becomes null and the check fails.
                var supportedHttpStatusCodes = error.Resource.GetType().GetProperty(propertyContainerAttributes.SupportedHttpStatusCodes.Trim(new[] { '{', '}' })).GetValue(error.Resource) as System.Collections.Generic.IEnumerable<HttpStatusCode>;
                if (supportedHttpStatusCodes?.Contains(error.Response.StatusCode) == true)
                    return true;
            }

            return false;
        }

        protected virtual void GenerateException(RestRequestError error)
        {
            throw new RestRequestException(FormatException(error), error.Response, error.Response.ErrorException);
        }

        protected virtual string FormatException(RestRequestError error)
        {
            string msg = "Returned status code is " + FormatStatusCode(error.Response.StatusCode) + ".";
            return "An error occurred while processing the request " + error.RequestMehodAsString + " " + error.RequestUriAsString + ". " + msg;
        }

        protected string FormatStatusCode(HttpStatusCode code)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append((int)code);
            builder.Append("-");
            // Code 0 has no enum name, so it gets a fixed label: 0 gives "0-CommunicationFailure",
            // while 404 gives "404-NotFound".
            if ((int)code == 0)
            {
                builder.Append("CommunicationFailure");
            }
            else
            {
                builder.Append(code.ToString());
            }
            return builder.ToString();
        }
    }
}
