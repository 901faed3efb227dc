/*
 * Fills a network object collection from a BACnet device by reading the Device object's ObjectList
 * through the owner's BACnet service, then creating one instance per listed identifier from its
 * associated standard type. Identifiers without an associated type are dropped.
 */
using System;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.Asn;
using Braretix.Network.Data.Bacnet.Services;

namespace Braretix.Network.Data.Rest.Services.Common.Bacnet
{
    public class RestBacnetObjectCollectionLoader : INetworkObjectCollectionLoader
    {
        void INetworkObjectCollectionLoader.LoadCollection<T>(GenericNetworkObjectCollection<T> collection)
        {
            var service = collection.Owner.GetService<IBacnetService>();
            var device = (IDevice)collection.Owner;
            // Instance 4194303 is the BACnet wildcard device instance, addressing whichever device
            // receives the request.
            var objectList = (SequenceOfWrapper<ObjectIdentifier>)service.ReadObjectProperty(
                new ObjectIdentifier(ObjectType.Device, 4194303),
                PropertyIdentifier.ObjectList,
                typeof(SequenceOfWrapper<ObjectIdentifier>));
            foreach(var oid in objectList.Objects)
            {
                if(SkipDeviceObject && oid.ObjectType == ObjectType.Device)
                {
                    continue;
                }
                var objType = oid.GetAssociatedStandardObjectType();
                if(objType == null)
                {
                    continue;
                }
                // The associated type needs a constructor taking (device, oid) and must be
                // assignable to T, or this call throws.
                collection.FastAdd(
                    (T)Activator.CreateInstance(objType, device, oid));
            }
        }

        private bool SkipDeviceObject { get; set; }
		public bool Enabled { get; set; } = true;
	}
}
