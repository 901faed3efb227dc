/*
 * Holds a device's database details, first read from an XML node at construction; the name and
 * model getters call Refresh before returning their field. RefreshInformation fetches the device's
 * resource as XML and raises a connection-state change only when its Online flag differs from the
 * stored one. ChangeModelId sends the new id and then stores it.
 */
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;
using Braretix.Shared.Xml;
using System;
using System.Xml;

namespace Braretix.Network.Data.Rest.Services
{
	public class RestDatabaseDeviceInformationService : RestDatabaseInformationService, IDatabaseDeviceInformationService
	{
		bool m_Online;
		string m_DeviceName;
		string m_ModelName;
		string m_ModelId;

		public bool Online
		{
			get { return m_Online; }
		}

		public string DeviceName
		{
			get
			{
				this.Refresh();
				// Unlike ModelName and ModelId, which may return null, the name falls back to an
				// empty string when no ControllerName element was read.
				return m_DeviceName ?? string.Empty;
			}
		}

		public string ModelName
		{
			get
			{
				this.Refresh();
				return m_ModelName;
			}
		}

		public string ModelId
		{
			get
			{
				this.Refresh();
				return m_ModelId;
			}
		}

		public RestDatabaseDeviceInformationService(INetworkObject owner)
			: base(owner)
		{
		}

		public RestDatabaseDeviceInformationService(INetworkObject owner, XmlNode dbInfoNode)
			: base(owner, dbInfoNode)
		{
			m_Online = Convert.ToBoolean(XmlTools.GetElementValue("Online", dbInfoNode, false));
			m_DeviceName = XmlTools.GetElementValue("ControllerName", dbInfoNode, null);
			m_ModelName = XmlTools.GetElementValue("ModelName", dbInfoNode, null);
			m_ModelId = XmlTools.GetElementValue("ModelType", dbInfoNode, null);
		}

		public override void RefreshInformation()
		{
			base.RefreshInformation();
			var communicationService = Owner.GetRoot().GetService<IRestCommunicationService>();
			var request = new GenericGetRequest();
			// For example, BaseUrl "/db/dev1/" gives the path "/db/dev1?encode=xml&depth=2".
			request.ResourcePath = this.BaseUrl.TrimEnd(new char[] { '/' }) + "?encode=xml&depth=2";
			var response = communicationService.SendRequest(request);
			var doc = new XmlDocument();
			doc.LoadXml(response.Content);

			var onlineNode = doc.SelectSingleNode("/*/Online");
			// A missing Online element counts as offline.
			bool online = false;
			if (onlineNode != null)
			{
				online = Convert.ToBoolean(onlineNode.InnerText);
			}

			// notify if the online flag changed
			if (online != m_Online)
			{
				m_Online = online;
				// The request used the root's communication service; the change is announced
				// through the owner's own one, if it has one.
				var comService = Owner.GetService<IRestCommunicationService>();
				if (comService != null)
					comService.NotifyConnectionStateChanged(new ConnectionStateChangedEventArgs(online, Owner));
			}
		}

		public void ChangeModelId(string id)
		{
			var request = new ChangeModelIdRequest();
			request.BaseUrl = BaseUrl.TrimEnd(new char[] { '/' });
			request.ModelId = id;
			var service = Owner.GetRoot().GetService<IRestCommunicationService>();
			var response = service.SendRequest(request);
			// Stored only after SendRequest returns, so an exception from it keeps the old id.
			m_ModelId = id;
		}
	}
}
