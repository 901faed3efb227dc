/*
 * Keeps a database entry's owner, unique identifier and base URL. The XML constructor reads an
 * optional Uid and a required Href, normalised to a slash-wrapped path without the api/rest/v1
 * prefix. RefreshInformation does nothing here and is for subclasses to extend.
 */
using Braretix.Network.Data.Services;
using System;
using System.Collections.Generic;
using System.Xml;

namespace Braretix.Network.Data.Rest.Services
{
	public class RestDatabaseInformationService : IDatabaseInformationService, ISupportCaching
	{
		private INetworkObject m_Owner;
		private string m_UniqueIdentifier;
		private string m_BaseUrl;

		public INetworkObject Owner
		{
			get { return m_Owner; }
		}

		public string UniqueIdentifier
		{
			get { return m_UniqueIdentifier; }
		}

		public string BaseUrl
		{
			get { return m_BaseUrl; }
			set { m_BaseUrl = value; }
		}

		public bool IsRefreshed { get; protected set; }

		public RestDatabaseInformationService(INetworkObject owner)
		{
			m_Owner = owner;
		}

		public RestDatabaseInformationService(INetworkObject owner, string uniqueIdentifier)
		{
			m_Owner = owner;
			m_UniqueIdentifier = uniqueIdentifier;
		}

		public RestDatabaseInformationService(INetworkObject owner, XmlNode dbInfoNode)
		{
			m_Owner = owner;

			var uuid = dbInfoNode.SelectSingleNode("Uid");
			if (uuid != null)
			{
				this.m_UniqueIdentifier = uuid.InnerText;
			}
			var href = dbInfoNode.SelectSingleNode("Href").InnerText;
			href = href.Trim(new char[] { ' ', '/' });
			if (href.StartsWith("api/rest/v1"))
				href = href.Remove(0, "api/rest/v1".Length).TrimStart(new char[] { '/' });
			// An Href of just "api/rest/v1" becomes the empty string here and so "//".
			href = "/" + href + "/";
			m_BaseUrl = href;
		}

		public virtual void RefreshInformation()
		{

		}

		/// <summary>
		/// Explicit implementation, reachable only through ISupportCaching; nothing in this class
		/// resets IsRefreshed to false.
		/// </summary>
		void ISupportCaching.SetRefreshed()
		{
			IsRefreshed = true;
		}
	}
}
