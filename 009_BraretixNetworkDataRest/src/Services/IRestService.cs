/*
 * Service contract that adds a base URL that can be read and set.
 */
using Braretix.Network.Data.Services;

namespace Braretix.Network.Data.Rest.Services
{
  public interface IRestService : IService
  {
    string BaseUrl { get; set; }
  }
}
