/*
 * Represents a LonMark functional block read from an XML device template. Its name and type index
 * come from attributes, and its network variables and configuration properties get collection
 * loaders over the NVS/NV and CPS/CP child nodes. Requests and status go through the block with
 * type index 0 in the service's list. A request writes this block's index and the request code
 * into that block's nviRequest variable and saves it. A status refresh sends an update request,
 * reads nvoStatus and decodes a mask from it, and the result is cached after first access.
 */
using System;
using System.Linq;
using System.Xml;
using Braretix.Network.Data.Lon;
using Braretix.Network.Data.Lon.Drf;
using Braretix.Shared.Properties;
using Braretix.Shared.Tools;
using Braretix.Shared.Xml;

namespace Braretix.Network.Data.Rest.Services.V1.Lon
{
    public class RestLonMarkObject : DynamicNetworkObject, ILonMarkObject, IXmlTemplateLoadable
    {
        private string m_ProgrammaticName;
        private int m_TypeIndex;
        private LonMarkObjectStatus m_Status;
        private GenericNetworkObjectCollection<INetworkVariable> m_NetworkVariables;
        private GenericNetworkObjectCollection<IConfigurationProperty> m_ConfigurationProperties;

        public RestLonService LonService => GetOwnerOfType<IDevice>().GetService<RestLonService>();

        public string ProgrammaticName => m_ProgrammaticName;

        public int TypeIndex => m_TypeIndex;

        /// <summary>
        /// Position in the service's LonMarkObjects list, looked up on each access; it is sent as
        /// object_id in requests.
        /// </summary>
        public int Index => LonService.LonMarkObjects.IndexOf(this); 

        /// <summary>
        /// Cached once RefreshStatus builds it. If nvoStatus is absent, the value stays null and
        /// every access tries again.
        /// </summary>
        public LonMarkObjectStatus Status {
            get {
                if (m_Status == null)
                {
                    RefreshStatus();
                }
                return m_Status;
            }
        }

        public GenericNetworkObjectCollection<INetworkVariable> NetworkVariables => m_NetworkVariables;

        public GenericNetworkObjectCollection<IConfigurationProperty> ConfigurationProperties => m_ConfigurationProperties;

        public RestLonMarkObject(INetworkObject owner) : base(owner)
        {
            m_NetworkVariables = new GenericNetworkObjectCollection<INetworkVariable>(this, "Network Variables");
            m_ConfigurationProperties = new GenericNetworkObjectCollection<IConfigurationProperty>(this, "Configuration Properties");
        }

        public void InitializeFromDeviceTemplate(XmlNode lmoNode)
        {
            Name = XmlTools.GetAttributeValue("name", lmoNode);

            // Set programmatic name
            m_ProgrammaticName = Name;

            // Parsed with Convert.ToInt32, which throws on a non-numeric attribute.
            m_TypeIndex = Convert.ToInt32(XmlTools.GetAttributeValue("typeIndex", lmoNode));

            NetworkVariables.CollectionLoader = new LonXmlEntityCollectionLoader(lmoNode, "NVS/NV", typeof(RestLonNetworkVariable));

            ConfigurationProperties.CollectionLoader = new LonXmlEntityCollectionLoader(lmoNode, "CPS/CP", typeof(RestLonConfigurationProperty));
        }

        public void SendRequest(ObjectRequest request)
        {
            // If the type-index-0 block has no nviRequest variable, the request is dropped without
            // error.
            INetworkVariable nv = LonService.LonMarkObjects.FirstOrDefault(lmo => lmo.TypeIndex == 0).NetworkVariables.FirstOrDefault(variable => ((ILonObject)variable).ProgrammaticName == "nviRequest");

            if (nv != null)
            {
                // Both fields are set before a single Save, so one write carries the object id and
                // the request together.
                nv.RootFieldNode.GetNodeFromPath("object_id").Value = this.Index;
                nv.RootFieldNode.GetNodeFromPath("object_request").Value = request;
                nv.Save();
            }
        }

        public void RefreshStatus()
        {
            // The update request is sent first so that the nvoStatus read below reflects it.
            SendRequest(ObjectRequest.UpdateStatus);

            INetworkVariable nv = null;
            nv = LonService.LonMarkObjects.FirstOrDefault(lmo => lmo.TypeIndex == 0).NetworkVariables.FirstOrDefault(variable => ((ILonObject)variable).ProgrammaticName == "nvoStatus");

            if (nv == null)
            {
                return;
            }

            nv.Refresh();

            byte[] statusMaskRawValues = new byte[4];
            // Replaces the preallocated array with the bytes returned by GetBytes(2, 4).
            statusMaskRawValues = nv.RootFieldNode.RawValueHolder.GetBytes(2, 4);

            int statusMask = 0;

            // Bytes are combined little-endian, with byte i shifted by 8*i; for example,
            // {0x01,0x00,0x80,0x00} gives 0x00800001. A last byte of 0x80 or more sets the int's
            // sign bit.
            for (int i = 0; i <= statusMaskRawValues.Length - 1; i++)
            {
                statusMask += Convert.ToInt32(statusMaskRawValues[i]) << (8 * i);
            }

            m_Status = new LonMarkObjectStatus(statusMask);
        }

        public INetworkObject GetObjectFromQuery(string query, bool caseSensitive)
        {
            return ObjectTools.GetObjectFromQuery(this, query, caseSensitive) as INetworkObject;
        }
    }
}
