using Braretix.Network.Data.Rest.ApiVersion;
using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;
using NLog;
using RestSharp;
using RestSharp.Deserializers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Security.Cryptography.X509Certificates;
using System.Xml;
using Braretix.Shared.Runtime;

namespace Braretix.Network.Data.Rest.Services
{
	public class RestCommunicationService : IRestCommunicationService
	{
		#region Static implementation

		static RestCommunicationService()
		{
			ServiceManager.RegisterService("RestCommunication", typeof(RestCommunicationService));
			ServiceManager.RegisterService("RestFile", typeof(V1.IP.RestFileService));
			ServiceManager.RegisterService("RestBacnet", typeof(V1.Bacnet.RestBacnetService));
			ServiceManager.RegisterService("RestDeviceInformation", typeof(V1.IP.RestDeviceInformationService));
			ServiceManager.RegisterService("RestDatabaseExploration", typeof(V1.IP.RestDatabaseExplorationService));
		}

		#endregion

		#region Constructors

		public RestCommunicationService(INetworkObject owner)
		{
			m_Owner = owner;
			m_Log = NLog.LogManager.GetLogger("Network.Rest");

			m_Client = new RestClient();
			// A device shows its own self-signed certificate and is reached by its IP address, so only
			// this client takes any certificate; the other connections of the process keep the usual check.
			m_Client.RemoteCertificateValidationCallback = (sender, cert, chain, sslPolicyErrors) => true;
			m_Client.AddHandler("text/plain", new PlainTextDeserializer());
			m_Client.UserAgent = ApplicationInformation.ApplicationName.Replace(" ", "");
			m_Client.UserAgent += "/";
			if (Assembly.GetEntryAssembly() == null)
				m_Client.UserAgent += Assembly.GetExecutingAssembly().GetName().Version.ToString();
			else
				m_Client.UserAgent += Assembly.GetEntryAssembly().GetName().Version.ToString();
			m_Client.UserAgent += " (";
			m_Client.UserAgent += "DC_API:v1";
			m_Client.UserAgent += "; ";
			m_Client.UserAgent += Environment.OSVersion.Platform.ToString();
			m_Client.UserAgent += " ";
			m_Client.UserAgent += Environment.OSVersion.Version.Major;
			m_Client.UserAgent += ".";
			m_Client.UserAgent += Environment.OSVersion.Version.Minor;
			m_Client.UserAgent += ")";
		}
		#endregion

		#region Methods

		#region Request

		/// <summary>
		/// Sends a REST request to the device.
		/// </summary>
		/// <typeparam name="T">The object type returned by the response.</typeparam>
		/// <param name="resourceRequest">The request methods and parameters or the resource's instance to send.</param>
		/// <returns>The server's response.</returns>
		public IRestResponse<T> SendRequest<T>(object resourceRequest) where T : new()
		{
			return SendRequest<T>(resourceRequest, string.Empty);
		}

		/// <summary>
		/// Sends a REST request to the device.
		/// </summary>
		/// <typeparam name="T">The object type returned by the response.</typeparam>
		/// <param name="resourceRequest">The request methods and parameters or the resource's instance to send.</param>
		/// <param name="baseUrl">The base URL and resource path of the service are added to the resource URL.</param>
		/// <returns>The server's response.</returns>
		public IRestResponse<T> SendRequest<T>(object resourceRequest, string baseUrl) where T : new()
		{
			return SendRequest<T>(resourceRequest, baseUrl, null);
		}

		/// <summary>
		/// Sends a REST request to the device.
		/// </summary>
		/// <typeparam name="T">The object type returned by the response.</typeparam>
		/// <param name="resourceRequest">The request methods and parameters or the resource's instance to send.</param>
		/// <param name="baseUrl">The base URL and resource path of the service are added to the resource URL.</param>
		/// <param name="remoteApiVersions">The API versions of the target device, or null for those of this connection.</param>
		/// <returns>The server's response.</returns>
		public IRestResponse<T> SendRequest<T>(object resourceRequest, string baseUrl, uint[] remoteApiVersions) where T : new()
		{
			RestRequest request = CreateRequest(resourceRequest, baseUrl, remoteApiVersions);
			IRestResponse<T> response = (IRestResponse<T>)SendRequest<T>(request);
			ManageRequestError(resourceRequest, response);

			return response;
		}

		/// <summary>
		/// Sends a REST request to the device.
		/// </summary>
		/// <typeparam name="T">The object type returned by the response.</typeparam>
		/// <param name="resourcePath">The resource path of the service.</param>
		/// <returns>The server's response.</returns>
		public IRestResponse<T> SendGetRequest<T>(string resourcePath) where T : new()
		{
			GenericGetRequest request = new GenericGetRequest();
			request.ResourcePath = resourcePath;

			return SendRequest<T>(request);
		}

		/// <summary>
		/// Sends a REST request to the device.
		/// </summary>
		/// <typeparam name="T">The object type returned by the response.</typeparam>
		/// <param name="resourcePath">The resource path of the service.</param>
		/// <param name="apiVersion">The API version of the resource path.</param>
		/// <returns>The server's response.</returns>
		public IRestResponse<T> SendGetRequest<T>(string resourcePath, uint apiVersion) where T : new()
		{
			GenericGetRequest request = new GenericGetRequest();
			request.ResourcePath = resourcePath;
			request.ApiVersions = new uint[] { apiVersion };

			return SendRequest<T>(request);
		}


		/// <summary>
		/// Sends a REST request to the device.
		/// </summary>
		/// <param name="resourceRequest">The request methods and parameters or the resource's instance to send.</param>
		/// <returns>The server's response.</returns>
		public IRestResponse SendRequest(object resourceRequest)
		{
			return SendRequest(resourceRequest, string.Empty);
		}

		/// <summary>
		/// Sends a REST request to the device.
		/// </summary>
		/// <param name="resourceRequest">The request methods and parameters or the resource's instance to send.</param>
		/// <param name="baseUrl">The base URL and resource path of the service.</param>
		/// <returns>The server's response.</returns>
		public IRestResponse SendRequest(object resourceRequest, string baseUrl)
		{
			return SendRequest(resourceRequest, baseUrl, null);
		}

		/// <summary>
		/// Sends a REST request to the device.
		/// </summary>
		/// <param name="resourceRequest">The request methods and parameters or the resource's instance to send.</param>
		/// <param name="baseUrl">The base URL and resource path of the service.</param>
		/// <param name="remoteApiVersions">The API versions of the target device, or null for those of this connection.</param>
		/// <returns>The server's response.</returns>
		public IRestResponse SendRequest(object resourceRequest, string baseUrl, uint[] remoteApiVersions)
		{
			RestRequest request = CreateRequest(resourceRequest, baseUrl, remoteApiVersions);
			IRestResponse res = SendRequest<object>(request);
			ManageRequestError(resourceRequest, res);

			return res;
		}

		/// <summary>
		/// Builds the request and puts the highest API version both sides support in front of its path
		/// (a request without versions is a version 1 request, as this service's first API was).
		/// </summary>
		private RestRequest CreateRequest(object resourceRequest, string baseUrl, uint[] remoteApiVersions)
		{
			RestRequestWithVersions request = (RestRequestWithVersions)RestRequestFactory.CreateRequest(m_Authorization, resourceRequest);
			request.Resource = RestApiVersionHelper.UpsertUrlApiVersion(baseUrl + request.Resource.TrimEnd('/'),
				request.ApiVersions ?? RestApiVersionHelper.DefaultApiVersions,
				remoteApiVersions ?? RemoteApiVersions ?? RestApiVersionHelper.DefaultApiVersions);

			return request;
		}

		private IRestResponse SendRequest<T>(RestRequest request) where T : new()
		{
			if (!IsOpen)
			{
				ReOpen();
			}

			IRestResponse response = ExecuteRequest<T>(request);
			if(response.StatusCode == HttpStatusCode.Unauthorized)
			{
				ReOpen();
				response = ExecuteRequest<T>(request);
			}

			return response;
		}

		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		private IRestResponse ExecuteRequest<T>(RestRequest request) where T : new()
		{
			IRestResponse response;
			if (typeof(T) == typeof(object))
				response = m_Client.Execute(request);
			else
				response = m_Client.Execute<T>(request);

			return response;
		}

		private void ManageRequestError(object request, IRestResponse response)
		{
			if (response.StatusCode == 0)
			{
				// send notification that the connection is closed
				CloseConnection();
			}

			if (response.StatusCode >= HttpStatusCode.OK && response.StatusCode < HttpStatusCode.MultipleChoices)
				return;

			if (RequestErrorHandler != null)
			{
				RequestErrorHandler.HandleRequestError(new RestRequestError(m_Client, request, response.Request, response));
				return;
			}

			// Retrieve authorized error codes attributes.
			var attributes = request.GetType().GetCustomAttributes(typeof(SupportedHttpStatusCodeAttribute), true);
			bool statusCodeSupported = attributes.OfType<SupportedHttpStatusCodeAttribute>().Any(attr => attr.StatusCode == response.StatusCode);
			foreach (SupportedHttpStatusCodesAttribute attr in request.GetType().GetCustomAttributes(typeof(SupportedHttpStatusCodesAttribute), true))
			{
				var statusCodes = (IEnumerable<HttpStatusCode>)request.GetType().GetProperty(attr.SupportedHttpStatusCodes).GetValue(request);
				statusCodeSupported |= statusCodes != null && statusCodes.Contains(response.StatusCode);
			}
			if (!statusCodeSupported)
			{
				string method = Enum.GetName(response.Request.Method.GetType(), response.Request.Method);
				string url = m_Client.BuildUri(response.Request).AbsoluteUri;
				var msg = string.Format("An error occurred while processing the request {0} {1}.", method, url);
				throw new RestRequestException(msg, response, response.ErrorException);
			}
		}

		#endregion

		#region Open/Close
		private bool Connect(string credentials)
		{
			// Tests the specified hostname/port with the provided credentials
			// Checks the supported services that way.
			try
			{
				m_Opening = true;
				AuthorizationRequest request = new AuthorizationRequest();
				request.Authorization = credentials;
				IRestResponse res = SendRequest(request);
				if (res.StatusCode == HttpStatusCode.OK || res.StatusCode == HttpStatusCode.NoContent)
				{
					if (res.Cookies.Count > 0)
					{
						m_Client.CookieContainer = new CookieContainer();
						foreach (RestResponseCookie restCookie in res.Cookies)
							m_Client.CookieContainer.Add(m_Client.BaseUrl, new Cookie(restCookie.Name, restCookie.Value, restCookie.Path));
					}
					m_RemoteApiVersions = RestApiVersionHelper.GetRemotelySupportedApiVersions(this);
					CreateServices(res);
					return true;
				}
				else
				{
					throw new ApplicationException("Authentication failed.");
				}
			}
			catch (RestRequestException e)
			{
				if (e.Response.StatusCode == HttpStatusCode.Unauthorized)
				{
					throw new ApplicationException("Authentication failed.");
				}

				if (e.InnerException != null)
					throw e.InnerException;

				throw;
			}
			finally
			{
				m_Opening = false;
			}
		}

		public void Open(string username, string password, string hostAddress, int portNumber, bool useSecureConnection)
		{
			lock (this)
			{
				if (IsOpen)
					return;

				m_HostAddress = hostAddress;
				string auth = GetEncodedCredentials(username, password);
				IPEndPoint endPoint = GetEndPointFromString(hostAddress + ":" + portNumber, useSecureConnection);
				Open(auth, endPoint, useSecureConnection);
			}
		}

		public void Open(string username, string password, IPEndPoint endPoint, bool useSecureConnection)
		{
			lock (this)
			{
				if (IsOpen)
					return;

				m_HostAddress = string.Empty;
				string auth = GetEncodedCredentials(username, password);
				Open(auth, endPoint, useSecureConnection);
			}
		}

		private void Open(string encodedCredentials, IPEndPoint endPoint, bool useSecureConnection)
		{
			m_Client.BaseUrl = new Uri(string.Format(BaseUrlFormat,
				useSecureConnection ? SecureProtocol : StandardProtocol,
				endPoint));
			m_Client.CookieContainer = new CookieContainer();

			if (Connect(encodedCredentials))
			{
				m_EndPoint = endPoint;
				m_Authorization = encodedCredentials; // Store the credentials for future use
				m_UseSecureConnection = useSecureConnection;
				if (!IsOpen)
				{
					m_Open = true;
					OnConnectionStateChanged(new ConnectionStateChangedEventArgs(true, Owner));
				}
			}
			else
			{
				CloseConnection();
			}
		}

		// Reconnect with last known parameters
		public void ReOpen()
		{
			lock (this)
			{
				if (!m_Opening)
				{
					if(!string.IsNullOrEmpty(m_HostAddress) && m_EndPoint != null)
					{
						m_EndPoint = GetEndPointFromString(m_HostAddress + ":" + m_EndPoint.Port, m_UseSecureConnection);
						//we need to refresh ip address of ccm
					}
					Open(m_Authorization, m_EndPoint, m_UseSecureConnection);
				}
			}
		}

		private string GetEncodedCredentials(string id, string password)
		{
			byte[] toEncodeAsBytes = System.Text.ASCIIEncoding.ASCII.GetBytes(id + ":" + password);
			return "Basic " + Convert.ToBase64String(toEncodeAsBytes);
		}

		private IPEndPoint GetEndPointFromString(string endPointString, bool useSecureConnection)
		{
			var endpoint = endPointString;
			var position = endpoint.LastIndexOf(":");
			var hostname = endpoint;
			int portNumber = useSecureConnection ? SecurePort : StandardPort;
			if (position != -1)
			{
				hostname = endpoint.Substring(0, position);
				portNumber = Convert.ToInt32(endpoint.Substring(position + 1));
			}

			IPAddress[] ips;
			IPAddress ipAddress = null;
			ips = System.Net.Dns.GetHostAddresses(hostname); ;
			if (ips.Length > 0)
			{
				ipAddress = ips[0];
			}

			return new IPEndPoint(ipAddress, portNumber);
		}

		/// <summary>
		/// Closes the communication session with the device.
		/// </summary>
		public void CloseConnection()
		{
			if (IsOpen)
			{
				m_Open = false;
				OnConnectionStateChanged(new ConnectionStateChangedEventArgs(false, Owner));
			}
		}

		public virtual void NotifyConnectionStateChanged(ConnectionStateChangedEventArgs e)
		{
			OnConnectionStateChanged(e);
		}

		protected virtual void OnConnectionStateChanged(ConnectionStateChangedEventArgs e)
		{
			ConnectionStateChanged?.Invoke(this, e);
		}
		#endregion
		
		/// <summary>
		/// Creates available services for this service.
		/// </summary>
		private void CreateServices(IRestResponse response)
		{
			// The services of the API version the device answers with, through the creator of that version.
			RestServiceCreatorFactory.GetCreator((RemoteApiVersions ?? RestApiVersionHelper.DefaultApiVersions).Max()).CreateServices(this, m_Owner);
		}

		private List<string> GetSupportedServices()
		{
			return new List<string>
			{
				"RestFile",
				"RestBacnet",
				"RestDeviceInformation"
			};
		}

		#endregion

		#region Properties

		public const int StandardPort = 80;
		public const int SecurePort = 443;
		private const string BaseUrlFormat = "{0}://{1}/api/rest";
		private const string StandardProtocol = "http";
		private const string SecureProtocol = "https";

		private INetworkObject m_Owner;
		private bool m_Open = false;
		private bool m_Opening = false;
		private RestClient m_Client;
		private string m_Authorization;
		private string m_HostAddress;
		private IPEndPoint m_EndPoint;
		private bool m_UseSecureConnection;
		private NLog.Logger m_Log;
		private uint[] m_RemoteApiVersions;
		#endregion

		#region IRestCommunicationService Interface

		public IRestRequestErrorHandler RequestErrorHandler { get; set; }

		public INetworkObject Owner
		{
			get { return m_Owner; }
		}

		public bool IsOpen
		{
			get { return m_Open; }
		}

		/// <summary>
		/// A REST connection is always enabled for communication; whether it is open is told by IsOpen.
		/// </summary>
		public bool IsEnabledForCommunication => true;

		/// <summary>
		/// Gets the path put before the requests' paths: none, they are relative to the device's address.
		/// </summary>
		public string BaseUrl
		{
			get { return string.Empty; }
		}

		/// <summary>
		/// Gets the API versions the device supports, read when the connection opens.
		/// </summary>
		public uint[] RemoteApiVersions
		{
			get { return m_RemoteApiVersions; }
		}

		public string ConnectionDisplayName
		{
			get
			{
				if (!string.IsNullOrEmpty(m_HostAddress))
				{
					return m_HostAddress;
				}
				else if (m_EndPoint != null)
				{
					return m_EndPoint.Address.ToString();
				}
				else return string.Empty;
			}
		}

		public event IConnectionService.ConnectionStateChangedEventHandler ConnectionStateChanged;

		#endregion
	}
}
