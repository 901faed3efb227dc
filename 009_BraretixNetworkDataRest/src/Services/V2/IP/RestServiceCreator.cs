/*
 * Registers the version 2 services on a network object: one RestDeviceInformationService and one
 * RestBacnetService, both owned by that object.
 */
using Braretix.Network.Data.Rest.Services.V2.Bacnet;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class RestServiceCreator : IRestServiceCreator
    {
        public void CreateServices(IRestCommunicationService restCommunicationService, INetworkObject owner)
        {
            owner.AddService(new RestDeviceInformationService(owner));
            owner.AddService(new RestBacnetService(owner));
        }
    }
}
