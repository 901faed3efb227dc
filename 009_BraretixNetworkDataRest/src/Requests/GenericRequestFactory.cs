using System;
using System.Collections.Generic;
using System.Text;
using Braretix.Network.Data.Rest.Requests.V2;

namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// Creates generic requests.
    /// </summary>
    public static class GenericRequestFactory
    {
        /// <summary>
        /// Creates a generic request.
        /// </summary>
        /// <param name="creationInfo">The information to create the request.</param>
        /// <returns>The newly created request object.</returns>
        /// <exception cref="InvalidOperationException">Method not supported, see message.</exception>
        public static object CreateRequest(GenericRequestCreationInfo creationInfo)
        {
            // Only GET, POST and DELETE are supported; any other method throws.
            switch (creationInfo.Method)
            {
                case RestSharp.Method.GET:
                    return CreateGetRequest(creationInfo.ApiVersion, creationInfo.Uri, creationInfo.Headers, creationInfo.SupportedHttpStatusCodes, creationInfo.Timeout);
                case RestSharp.Method.POST:
                    return CreatePostRequest(creationInfo.ApiVersion, creationInfo.Uri, creationInfo.Body, creationInfo.Headers, creationInfo.SupportedHttpStatusCodes, creationInfo.Timeout);
                case RestSharp.Method.DELETE:
                    return CreateDeleteRequest(creationInfo.ApiVersion, creationInfo.Uri, creationInfo.Headers, creationInfo.SupportedHttpStatusCodes, creationInfo.Timeout);
                default:
                    throw new InvalidOperationException("HTTP " + creationInfo.Method + " method cannot be used with generic requests.");
            }
        }

        /// <summary>
        /// Creates a <see cref="GenericGetRequest"/> object.
        /// </summary>
        /// <param name="apiVersion">The API version the operation supports.</param>
        /// <param name="uri">The URI of the request.</param>
        /// <param name="headers">Header values.</param>
        /// <param name="supportedHttpStatusCodes">The supported HTTP status codes.</param>
        /// <param name="timeout">Optional timeout value in ms.</param>
        /// <returns>A <see cref="GenericGetRequest"/> object.</returns>
        private static GenericGetRequest CreateGetRequest(uint apiVersion, string uri, Dictionary<string, string> headers, List<System.Net.HttpStatusCode> supportedHttpStatusCodes, int timeout)
        {
            // The single ApiVersion becomes a one-element array. The headers and status-code list
            // are shared with the creation info, not copied.
            GenericGetRequest result = new GenericGetRequest();
            result.ApiVersions = new[] { apiVersion };
            result.ResourcePath = uri;
            result.Headers = headers;
            result.SupportedHttpStatusCodes = supportedHttpStatusCodes;
            result.TimeOut = timeout;

            return result;
        }

        /// <summary>
        /// Creates a <see cref="GenericPostRequest"/> object.
        /// </summary>
        /// <param name="apiVersion">The API version the operation supports.</param>
        /// <param name="uri">The URI of the request.</param>
        /// <param name="body">Contains information about the body to be created or
        /// <c>null</c> if no body is to be created.</param>
        /// <param name="headers">Header values.</param>
        /// <param name="supportedHttpStatusCodes">The supported HTTP status codes.</param>
        /// <param name="timeout">Optional timeout value in ms.</param>
        /// <returns>A <see cref="GenericPostRequest"/> or <see cref="GenericJsonBodyPostRequest"/>
        /// object.</returns>
        private static object CreatePostRequest(uint apiVersion, string uri, IRequestBodyCreationInfo body, Dictionary<string, string> headers, List<System.Net.HttpStatusCode> supportedHttpStatusCodes, int timeout)
        {
            // A null body produces a POST with no body.
            if (body == null)
            {
                return CreateBodyLessPostRequest(apiVersion, uri, headers, supportedHttpStatusCodes, timeout);
            }

            // Multipart is checked before simple. Any other IRequestBodyCreationInfo type throws.
            MultiPartBodyCreationInfo multipartBody = body as MultiPartBodyCreationInfo;
            if (multipartBody != null)
            {
                return CreateMultiPartPostRequest(apiVersion, uri, multipartBody, headers, supportedHttpStatusCodes, timeout);
            }

            SimpleBodyCreationInfo simpleBody = body as SimpleBodyCreationInfo;
            if (simpleBody != null)
            {
                return CreateBodyPostRequest(apiVersion, uri, simpleBody, headers, supportedHttpStatusCodes, timeout);
            }

            throw new InvalidOperationException(body.GetType().FullName + " is not a supported body type by generic requests.");
        }

        /// <summary>
        /// Creates a <see cref="GenericMultiPartPostRequest"/> object.
        /// </summary>
        /// <param name="apiVersion">The API version the operation supports.</param>
        /// <param name="uri">The URI of the request.</param>
        /// <param name="body">The body to be created.</param>
        /// <param name="headers">Header values.</param>
        /// <param name="supportedHttpStatusCodes">The supported HTTP status codes.</param>
        /// <param name="timeout">Optional timeout value in ms.</param>
        /// <returns>A <see cref="GenericMultiPartPostRequest"/> object.</returns>
        private static GenericMultiPartPostRequest CreateMultiPartPostRequest(uint apiVersion, string uri, MultiPartBodyCreationInfo body, Dictionary<string, string> headers, List<System.Net.HttpStatusCode> supportedHttpStatusCodes, int timeout)
        {
            GenericMultiPartPostRequest result = new GenericMultiPartPostRequest()
            {
                ApiVersions = new[] { apiVersion },
                ResourcePath = uri,
                Headers = headers,
                SupportedHttpStatusCodes = supportedHttpStatusCodes,
                TimeOut = timeout
            };

            // Only the name, file name, data and content type are copied; a part's Encoding is not
            // carried over.
            foreach (BodyPartCreationInfo part in body.Parts)
            {
                result.Parts.Add(new RequestPart()
                {
                    Name = part.Name,
                    FileName = part.FileName,
                    Data = part.Data,
                    ContentType = part.ContentType
                });
            }

            return result;
        }

        /// <summary>
        /// Creates a <see cref="GenericJsonBodyPostRequest"/> or <see cref="GenericXmlBodyPostRequest"/> object.
        /// </summary>
        /// <param name="apiVersion">The API version the operation supports.</param>
        /// <param name="uri">The URI of the request.</param>
        /// <param name="body">The body to be created.</param>
        /// <param name="headers">Header values.</param>
        /// <param name="supportedHttpStatusCodes">The supported HTTP status codes.</param>
        /// <param name="timeout">Optional timeout value in ms.</param>
        /// <returns>A <see cref="GenericJsonBodyPostRequest"/> or <see cref="GenericXmlBodyPostRequest"/> object.</returns>
        private static object CreateBodyPostRequest(uint apiVersion, string uri, SimpleBodyCreationInfo body, Dictionary<string, string> headers, List<System.Net.HttpStatusCode> supportedHttpStatusCodes, int timeout)
        {
            // Only XML and JSON string bodies are supported. Non-string Data throws
            // InvalidCastException, and null Data becomes an empty body.
            switch (body.Encoding)
            {
                case Enumerations.BodyType.XmlString:
                    return new GenericXmlBodyPostRequest()
                    {
                        ApiVersions = new[] { apiVersion },
                        Headers = headers,
                        ResourcePath = uri,
                        BodyXml = (string)body.Data ?? string.Empty,
                        SupportedHttpStatusCodes = supportedHttpStatusCodes,
                        TimeOut = timeout
                    };
                case Enumerations.BodyType.JsonString:
                    return new GenericJsonBodyPostRequest()
                    {
                        ApiVersions = new[] { apiVersion },
                        Headers = headers,
                        ResourcePath = uri,
                        BodyJson = (string)body.Data ?? string.Empty,
                        SupportedHttpStatusCodes = supportedHttpStatusCodes,
                        TimeOut = timeout
                    };
                default:
                    throw new InvalidOperationException(string.Format("{0} is not a supported encoding by generic requests.", body.Encoding));
            }
        }

        /// <summary>
        /// Creates a <see cref="GenericPostRequest"/> object.
        /// </summary>
        /// <param name="apiVersion">The API version the operation supports.</param>
        /// <param name="uri">The URI of the request.</param>
        /// <param name="headers">Header values.</param>
        /// <param name="supportedHttpStatusCodes">The supported HTTP status codes.</param>
        /// <param name="timeout">Optional timeout value in ms.</param>
        /// <returns>A <see cref="GenericPostRequest"/> object.</returns>
        private static GenericPostRequest CreateBodyLessPostRequest(uint apiVersion, string uri, Dictionary<string, string> headers, List<System.Net.HttpStatusCode> supportedHttpStatusCodes, int timeout)
        {
            GenericPostRequest result = new GenericPostRequest();
            result.ApiVersions = new[] { apiVersion };
            result.ResourcePath = uri;
            result.Headers = headers;
            result.SupportedHttpStatusCodes = supportedHttpStatusCodes;
            result.TimeOut = timeout;

            return result;
        }

        /// <summary>
        /// Creates a <see cref="GenericDeleteRequest"/> object.
        /// </summary>
        /// <param name="apiVersion">The API version the operation supports.</param>
        /// <param name="uri">The URI of the request.</param>
        /// <param name="headers">Header values.</param>
        /// <param name="supportedHttpStatusCodes">The supported HTTP status codes.</param>
        /// <param name="timeout">Optional timeout value in ms.</param>
        /// <returns>A <see cref="GenericDeleteRequest"/> object.</returns>
        private static GenericDeleteRequest CreateDeleteRequest(uint apiVersion, string uri, Dictionary<string, string> headers, List<System.Net.HttpStatusCode> supportedHttpStatusCodes, int timeout)
        {
            // Built the same way as the GET request, with the same shared collections and timeout.
            GenericDeleteRequest result = new GenericDeleteRequest();
            result.ApiVersions = new[] { apiVersion };
            result.ResourcePath = uri;
            result.Headers = headers;
            result.SupportedHttpStatusCodes = supportedHttpStatusCodes;
            result.TimeOut = timeout;

            return result;
        }
    }
}
