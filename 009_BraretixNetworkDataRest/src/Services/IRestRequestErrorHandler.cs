/*
 * Contract for a handler that receives a RestRequestError object.
 */
namespace Braretix.Network.Data.Rest.Services
{
  public interface IRestRequestErrorHandler
  {
    void HandleRequestError(RestRequestError error);
  }
}
