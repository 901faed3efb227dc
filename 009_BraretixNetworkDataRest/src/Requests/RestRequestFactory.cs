/*
 * Builds a RestSharp request from a plain request object by reading the attributes on its class.
 * CreateRequest walks each attribute and hands it to a helper that sets the method, resource,
 * body, headers, query parameters, file, timeout, API versions or multipart parts. Attribute
 * strings may hold {Property} placeholders, which ExpandAttributeString fills from the object's
 * public properties by reflection. The optional authorization header is added before any
 * attribute, so a Header attribute of that name replaces it.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Net;
using System.Text.RegularExpressions;
using System.Globalization;


namespace Braretix.Network.Data.Rest.Requests
{
    public static class RestRequestFactory
    {
        public static RestRequest CreateRequest(object resourceRequest)
        {
            return CreateRequest(null, resourceRequest);
        }

        /// <summary>
        /// Returns a RestRequestWithVersions so SetApiVersions can store versions; resourceRequest
        /// must not be null, since GetType is called on it.
        /// </summary>
        public static RestRequest CreateRequest(string authorization, object resourceRequest)
        {
            RestRequestWithVersions request = new RestRequestWithVersions();

            // Null or empty authorization adds no header; the class's own Header attributes can
            // still set one.
            if (!string.IsNullOrEmpty(authorization))
            {
                request.AddHeader("Authorization", authorization);
            }

            // Iterate over the attributes of the resource request object and build the rest request.
            IEnumerable<Attribute> attributes = resourceRequest.GetType().GetCustomAttributes();
            // Attributes of types not tested below are ignored; every branch mutates the same
            // request.
            foreach (var attr in attributes)
            {
                if (attr is MethodAttribute)
                {
                    SetMethod((MethodAttribute)attr, request);
                }
                else if (attr is ResourcePathAttribute)
                {
                    SetResourcePath((ResourcePathAttribute)attr, resourceRequest, request);
                }
                else if (attr is BodyAttribute)
                {
                    AddBody((BodyAttribute)attr, resourceRequest, request);
                }
                else if (attr is HeaderAttribute)
                {
                    AddHeader((HeaderAttribute)attr, resourceRequest, request);
                }
                else if (attr is ParameterAttribute)
                {
                    AddParameter((ParameterAttribute)attr, resourceRequest, request);
                }
                else if (attr is FileAttribute)
                {
                    AddFile((FileAttribute)attr, resourceRequest, request);
                }
                else if (attr is TimeOutAttribute)
                {
                    SetTimeout((TimeOutAttribute)attr, resourceRequest, request);
                }
                else if (attr is ApiVersionAttribute)
                {
                    SetApiVersions((ApiVersionAttribute)attr, resourceRequest, request);
                }
                else if (attr is HeadersAttribute)
                {
                    AddHeaders((HeadersAttribute)attr, resourceRequest, request);
                }
                else if (attr is PartsAttribute)
                {
                    AddParts((PartsAttribute)attr, resourceRequest, request);
                }
            }

            return request;
        }

        private static void SetMethod(MethodAttribute attr, RestRequest request)
        {
            // A class without a Method attribute keeps the RestRequest default method.
            request.Method = attr.Method;
        }

        private static void SetResourcePath(ResourcePathAttribute attr,
            object resourceRequest, RestRequest request)
        {
            // Example: files/{Path} with Path set to logs/a becomes files/logs/a;
            // ExpandAttributeString does no escaping.
            request.Resource = ExpandAttributeString(attr.Resource, resourceRequest);
        }

        private static void AddBody(BodyAttribute attr, object resourceRequest, RestRequest request)
        {
            // Braces are trimmed, so {ModelId} and PathsXml both name a property; an unknown name
            // makes GetProperty return null and the next line throw NullReferenceException.
            var bodyProperty = resourceRequest.GetType().GetProperty(attr.BodyObjectName.Trim('{', '}'));
            object bodyObject = bodyProperty.GetValue(resourceRequest);

            switch (attr.BodyType)
            {
                // Object encodings hand the property value to RestSharp's JSON or XML serializer.
                case Enumerations.BodyType.EncodeObjectInJson:
                    {
                        request.AddJsonBody(bodyObject);
                        break;
                    }

                case Enumerations.BodyType.EncodeObjectInXml:
                    {
                        request.AddXmlBody(bodyObject);
                        break;
                    }
                // String variants send the value as the raw body, with the content type given as
                // the parameter name.
                case Enumerations.BodyType.JsonString:
                    {
                        request.AddParameter("application/json", bodyObject, ParameterType.RequestBody);
                        break;
                    }
                case Enumerations.BodyType.XmlString:
                    {
                        request.AddParameter("application/xml", bodyObject, ParameterType.RequestBody);
                        break;
                    }
                case Braretix.Network.Data.Rest.Enumerations.BodyType.Text:
                    {
                        request.AddParameter("text/plain", bodyObject, ParameterType.RequestBody);
                        break;
                    }

                // Any other BodyType value falls back to RestSharp's AddBody.
                default:
                    {
                        request.AddBody(bodyObject);
                        break;
                    }
            }
        }

        /// <summary>
        /// Replaces rather than appends: removing a same-named header first keeps a single header,
        /// which lets a class override the authorization argument.
        /// </summary>
        private static void AddHeader(HeaderAttribute attr, object resourceRequest, RestRequest request)
        {
            // Find the header in the list of headers.
            Parameter header = request.Parameters.FirstOrDefault(p => p.Name == attr.Name && p.Type == ParameterType.HttpHeader);
            if (header != null)
            {
                // Remove the existing header.
                request.Parameters.Remove(header);
            }

            // Add the new header.
            request.AddHeader(attr.Name, ExpandAttributeString(attr.Value, resourceRequest));
        }

        private static void AddParameter(ParameterAttribute attr, object resourceRequest, RestRequest request)
        {
            // Example: Parameter("depth", "4") adds depth=4 to the query string.
            request.AddParameter(attr.Name, ExpandAttributeString(attr.Value, resourceRequest), ParameterType.QueryString);
        }
        
        /// <summary>
        /// Non-null data becomes a file part named File; null data instead sends ParamName with the
        /// expanded file name as a plain parameter.
        /// </summary>
        private static void AddFile(FileAttribute attr, object resourceRequest, RestRequest request)
        {
            var fileProperty = resourceRequest.GetType().GetProperty(attr.Data.Trim('{', '}'));
            object fileObject = fileProperty.GetValue(resourceRequest);

            string fileName = ExpandAttributeString(attr.FileName, resourceRequest);

            if (fileObject != null)
            {
                // The property must hold a byte[]; any other type makes this cast throw
                // InvalidCastException.
                request.AddFile("File", (byte[])fileObject, fileName);
            }
            else 
            {
                request.AddParameter(attr.ParamName, fileName);
            }
        }

        private static void SetTimeout(TimeOutAttribute attr, object resourceRequest, RestRequest request)
        {
            // Expansion yields text such as "-1" or "5000", parsed with the invariant culture; a
            // non-numeric result throws FormatException.
            var timeoutString = ExpandAttributeString(attr.TimeOut, resourceRequest);
            var timeout = Convert.ToInt32(timeoutString,CultureInfo.InvariantCulture);

            // -1 is the value the request classes' constructors use for "not set" and leaves the
            // timeout untouched; 0 or any other value is applied.
            if (timeout != -1)
            {
                request.Timeout = timeout;
            }     
        }

        private static void SetApiVersions(ApiVersionAttribute attr, object resourceRequest, RestRequestWithVersions request)
        {
            // Static versions are written on the class; dynamic ones are read from the named
            // property, where null leaves the request unversioned.
            if (attr.StaticVersions != null)
            {
                request.ApiVersions = attr.StaticVersions;
            }
            else
            {
                request.ApiVersions = (uint[])GetPropertyValue(attr.DynamicVersionsPropertyName, resourceRequest);
            }
        }

        private static void AddHeaders(HeadersAttribute attr, object resourceRequest, RestRequest request)
        {
            // The property must be an IDictionary<string, string> or null; any other type fails
            // the cast.
            var headers = (IDictionary<string, string>)GetPropertyValue(attr.Headers, resourceRequest);
            if (headers == null)
            {
                return;
            }

            // Each header replaces one of the same name, as a Header attribute does.
            foreach (var header in headers)
            {
                Parameter existing = request.Parameters.FirstOrDefault(p => p.Name == header.Key && p.Type == ParameterType.HttpHeader);
                if (existing != null)
                {
                    request.Parameters.Remove(existing);
                }

                request.AddHeader(header.Key, header.Value);
            }
        }

        private static void AddParts(PartsAttribute attr, object resourceRequest, RestRequest request)
        {
            // Reads the named property as a sequence of RequestPart; null adds no parts.
            var parts = (IEnumerable<Requests.RequestPart>)GetPropertyValue(attr.Parts, resourceRequest);
            if (parts == null)
            {
                return;
            }

            // Each part goes into the multipart body; text data is sent as UTF-8.
            foreach (var part in parts)
            {
                // A byte[] is sent as is; anything else becomes invariant-culture text encoded as
                // UTF-8, so 42 gives the two bytes of "42" and null gives zero bytes.
                byte[] data = part.Data as byte[] ?? System.Text.Encoding.UTF8.GetBytes(Convert.ToString(part.Data, CultureInfo.InvariantCulture));
                // An empty ContentType is passed on as null.
                request.AddFile(part.Name, data, part.FileName, string.IsNullOrEmpty(part.ContentType) ? null : part.ContentType);
            }
        }

        private static object GetPropertyValue(string propertyName, object resourceRequest)
        {
            // Braces are trimmed, so {Headers} and Headers find the same property; an unknown name
            // throws NullReferenceException.
            return resourceRequest.GetType().GetProperty(propertyName.Trim('{', '}')).GetValue(resourceRequest);
        }

        private static string ExpandAttributeString(string source, object request)
        {
            // Non-greedy, so {Path}/{FileName} yields the two matches {Path} and {FileName}
            // instead of one span.
            string pattern = "{(.*?)\\}";
            string expanded = source;
            Regex regex = new Regex(pattern);
            // Matches are gathered first because expanded is rewritten inside the loop.
            string[] matches = (from Match m in regex.Matches(expanded)
                                select m.Value).ToArray();

            foreach (var match in matches)
            {
                string value = match;
                value = value.Replace("{", "");
                value = value.Replace("}", "");

                // A placeholder naming no public instance property throws NullReferenceException;
                // names are case-sensitive.
                object requestValue = request.GetType().GetProperty(value).GetValue(request);

                // Null values expand to nothing, so info/{Path} with a null Path becomes info/.
                if (requestValue == null)
                {
                    requestValue = string.Empty;
                }

                // Replace swaps every occurrence, so a repeated placeholder is filled on its first
                // match and later duplicates find nothing left to replace.
                expanded = expanded.Replace(match, Convert.ToString(requestValue,CultureInfo.InvariantCulture));
            }

            return expanded;
        }
    }

}
