/*
 * Posts to the local BACnet management resource whose last segment is derived from State.
 */
using System;
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;
using Braretix.Network.Data.Bacnet;


namespace Braretix.Network.Data.Rest.Requests
{
    [ResourcePath("protocols/bacnet/local/management/{FormattedState}")]
    [Method(Method.POST)]
    public class DeviceManagementRequest
    {
        public ReinitializationState State
        {
            get;
            set;
        }

        public string Password
        {
            get;
            set;
        }

        public string FormattedState
        {
            get
            {
                // Lower-cases only the first character of the enum name, so a value named XyzAbc
                // becomes xyzAbc in the resource path.
                return Char.ToLowerInvariant(State.ToString()[0]) + State.ToString().Substring(1);
            }
        }
    }
}
