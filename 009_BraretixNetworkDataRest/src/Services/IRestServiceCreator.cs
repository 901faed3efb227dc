/*
 * Contract for building services from a REST communication service and an owning network object.
 */
namespace Braretix.Network.Data.Rest.Services
{
  public interface IRestServiceCreator
  {
    void CreateServices(IRestCommunicationService restCommunicationService, INetworkObject owner);
  }
}
