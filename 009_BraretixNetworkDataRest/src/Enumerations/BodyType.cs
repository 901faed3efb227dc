/*
 * Lists the ways a REST request body can be supplied or encoded.
 */
namespace Braretix.Network.Data.Rest.Enumerations
{
    public enum BodyType
    {
        NotDefined,
        XmlString,
        JsonString,
        Text,
        EncodeObjectInXml,
        EncodeObjectInJson
    }
}
