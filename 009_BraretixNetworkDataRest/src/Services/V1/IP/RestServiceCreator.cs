using System;
using System.Net;
using Braretix.Network.Data.Rest.Requests.V1;
using System.Xml;

namespace Braretix.Network.Data.Rest.Services.V1.IP
{
	/// <summary>
	/// Class to create services for an IP network object.
	/// </summary>
	public class RestServiceCreator : IRestServiceCreator
	{
		///<inheritdoc/>
		public void CreateServices(IRestCommunicationService restCommunicationService, INetworkObject owner)
		{
			var response = restCommunicationService.SendRequest(new InformationRequest());
			// Any status other than 200 adds no services, and nothing is thrown.
			if (response.StatusCode == HttpStatusCode.OK)
			{
				try
				{
					// A null XmlResolver stops the parser from resolving external entities or DTDs
					// in the device reply.
					var xml = new XmlDocument() { XmlResolver = null };
					xml.LoadXml(response.Content);
					// If SupportedServices is missing, servicesNode is null and the dereference
					// below ends up as an ApplicationException. The information service has
					// already been added by then.
					var servicesNode = xml.SelectSingleNode("descendant::SupportedServices");

					// Create the device information service.
					owner.AddService(new RestDeviceInformationService(owner));

					// Create the database exploration service.
					if (servicesNode.SelectSingleNode("SupportedService[Name/text()='NetworkTrees'] | NetworkTrees") != null)
						owner.AddService(new RestDatabaseExplorationService(owner));
					
					// Create the file repository service.
					if (servicesNode.SelectSingleNode("SupportedService[Name/text()='FileRepository'] | FileRepository") != null)
						owner.AddService(new RestFileService(owner));

					// Create the BACnet service if available.
					if (servicesNode.SelectSingleNode("SupportedService[Name/text()='BacnetDevice'] | BacnetDevice") != null)
						owner.AddService(new Bacnet.RestBacnetService(owner));
				}
				catch (Exception ex)
				{
					throw new ApplicationException("Cannot retrieve the list of supported services.", ex);
				}
			}
		}
	}
}
