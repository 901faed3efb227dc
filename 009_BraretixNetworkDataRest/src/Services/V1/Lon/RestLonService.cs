using System.Xml;
using Braretix.Network.Data.Lon;
using Braretix.Shared.Xml;

namespace Braretix.Network.Data.Rest.Services.V1.Lon
{
    /// <summary>
    /// The LON device behind a REST controller: its LonMark objects and network variables come from
    /// the device template of its program ID, their values through the controller's REST API.
    /// </summary>
    public class RestLonService : RestService
    {
        private ProgramIdInfo m_ProgramId;
        private GenericNetworkObjectCollection<RestLonMarkObject> m_LonMarkObjects;
        private GenericNetworkObjectCollection<RestLonNetworkVariable> m_NetworkVariables;

        public ProgramIdInfo ProgramId => m_ProgramId;

        public GenericNetworkObjectCollection<RestLonMarkObject> LonMarkObjects => m_LonMarkObjects;

        public GenericNetworkObjectCollection<RestLonNetworkVariable> NetworkVariables => m_NetworkVariables;

        /// <summary>
        /// The model ID of a LON device is its program ID; the collections stay empty when no
        /// device template is held for it.
        /// </summary>
        public RestLonService(INetworkObject owner, string modelId) : base(owner)
        {
            m_ProgramId = new ProgramIdInfo(modelId);
            m_LonMarkObjects = new GenericNetworkObjectCollection<RestLonMarkObject>(owner, "LonMarkObjects");
            m_NetworkVariables = new GenericNetworkObjectCollection<RestLonNetworkVariable>(owner, "Network Variables");

            string template = LonXmlDeviceTemplateManager.GetTemplate(m_ProgramId);
            if (!string.IsNullOrEmpty(template))
                InitializeFromDeviceTemplate(template);
        }

        /// <summary>
        /// Gives the collections loaders reading the LMO and NV nodes of the device template.
        /// </summary>
        private void InitializeFromDeviceTemplate(string templateFileXml)
        {
            var xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(templateFileXml);

            // The template's program ID overwrites the device's.
            m_ProgramId = new ProgramIdInfo(XmlTools.GetAttributeValue("programId", xmlDoc.SelectSingleNode("/DeviceTemplate")));

            m_LonMarkObjects.CollectionLoader = new LonXmlEntityCollectionLoader(xmlDoc, "/DeviceTemplate/LMOS/LMO", typeof(RestLonMarkObject));
            m_NetworkVariables.CollectionLoader = new LonXmlEntityCollectionLoader(xmlDoc, "/DeviceTemplate/NVS/NV", typeof(RestLonNetworkVariable));
        }
    }
}
