namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// Information needed to create the body of a generic REST request (see <see cref="GenericRequestFactory"/>).
    /// </summary>
    public interface IRequestBodyCreationInfo
    {
    }
}
