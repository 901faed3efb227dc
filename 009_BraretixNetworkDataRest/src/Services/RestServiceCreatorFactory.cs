/*
 * Maps a REST API version number to the creator that registers that version's services. 1 returns
 * the RestServiceCreator imported from V1.IP, 2 the one reached through the V2 alias, and any
 * other number throws NotSupportedException naming the version.
 */
using Braretix.Network.Data.Rest.Services.V1.IP;
using System;
using V2 = Braretix.Network.Data.Rest.Services.V2.IP;

namespace Braretix.Network.Data.Rest.Services
{
    public static class RestServiceCreatorFactory
    {
        public static IRestServiceCreator GetCreator(uint restApiVersion)
        {
            switch (restApiVersion)
            {
                case 1:
                    return new RestServiceCreator();

                case 2:
                    return new V2.IP.RestServiceCreator();

                default:
                    throw new NotSupportedException(string.Format("REST API v{0} services are not supported.", restApiVersion));
            }
        }
    }
}
