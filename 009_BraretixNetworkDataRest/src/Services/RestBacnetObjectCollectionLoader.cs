using System;
using Braretix.Network.Data;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.Asn;


namespace Braretix.Network.Data.Rest.Services
{
    /// <summary>
    /// An object collection loader for BACnet/REST network devices.
    /// </summary>
    public class RestBacnetObjectCollectionLoader : INetworkObjectCollectionLoader
    {
        #region Properties.

        bool INetworkObjectCollectionLoader.Enabled
        {
            get { return m_Enabled; }
            set { m_Enabled = value; }
        }
        /// <summary>
        /// This is only exposed through the interface; LoadCollection does not check it.
        /// </summary>
        private bool m_Enabled = true;

        private bool SkipDeviceObject
        {
            get { return m_SkipDeviceObject; }
            set { m_SkipDeviceObject = value; }
        }
        /// <summary>
        /// Never set to true anywhere in this class, so the device object is always loaded.
        /// </summary>
        private bool m_SkipDeviceObject = false;
        #endregion

        #region INetworkObjectCollectionLoader methods.

        /// <summary>
        /// The collection's owner must be an IDevice and must provide a RestBacnetService, or the
        /// cast or the call fails.
        /// </summary>
        void INetworkObjectCollectionLoader.LoadCollection<T>(GenericNetworkObjectCollection<T> collection)
        {
            // Get the service from the owner object.
            RestBacnetService service = collection.Owner.GetService<RestBacnetService>();
            IDevice device = (IDevice)collection.Owner;

            // Get the object identifier list.
            SequenceOfWrapper<ObjectIdentifier> objectIdentifierList = (SequenceOfWrapper<ObjectIdentifier>)service.ReadObjectProperty(
                new ObjectIdentifier(ObjectType.Device, 0x3FFFFF), PropertyIdentifier.ObjectList,
                typeof(SequenceOfWrapper<ObjectIdentifier>));

            // Iterate over the list of object identifier.
            foreach (ObjectIdentifier objectIdentifier in objectIdentifierList.Objects)
            {
                // Should we skip the device object?
                if (m_SkipDeviceObject && objectIdentifier.ObjectType == ObjectType.Device)
                {
                    continue;
                }
                // Object types with no associated standard class are skipped silently.
                Type objectType = objectIdentifier.GetAssociatedStandardObjectType();
                if (objectType != null)
                {
                    // Create a new standard object and fast add it to the collection.
                    T standardObject = (T)Activator.CreateInstance(objectType, new object[] { device, objectIdentifier });

                    collection.FastAdd(standardObject);
                }
            }

        }
        #endregion
    }
}
