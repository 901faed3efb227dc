/*
 * Describes a GET listing files/{Path} as XML; the query string sits inside the resource template.
 */
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;


namespace Braretix.Network.Data.Rest.Requests
{
    [Method(Method.GET)]
    [ResourcePath("files/{Path}?encode=xml")]
    public class ListFolderRequest
    {
        public string Path
        {
            get;
            set;
        }
    }
}
