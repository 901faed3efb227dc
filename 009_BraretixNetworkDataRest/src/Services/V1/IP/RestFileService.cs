/*
 * Maps file reads, writes, folder listings and deletions on a device onto REST requests, one
 * request per call. The single-file methods split or pass on the path, send the request, and turn
 * any failure, 404 responses included, into a FileNotFoundException that carries the path.
 * DeleteFiles instead sends one batch request built as an XML list of paths, and it reports
 * partial failures from a 207 multi-status reply.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using Braretix.Network.Data.Rest.Requests;
using System.Xml;
using Braretix.Network.Data.Services;
using Braretix.Shared.Xml;

namespace Braretix.Network.Data.Rest.Services.V1.IP
{
	using Braretix.Network.Data.Rest.Requests.V1;
	/// <summary>
	/// Class to provide file access through the REST interface.
	/// </summary>
	/// <remarks>
	/// <para>
	/// This service uses the generic REST API to access the device's files.
	/// </para>
	/// </remarks>
	public class RestFileService : RestService, IFileService
	{
		#region Constructors
		/// <summary>
		/// Base constructor.
		/// </summary>
		/// <param name="owner">The network object that owns this service.</param>
		public RestFileService(INetworkObject owner)
			: base(owner) { }
		#endregion

		#region Implementation
		///<inheritdoc/>
		public void WriteFile(string path, byte[] data)
		{
			WriteFileRequest request = new WriteFileRequest();
			request.Data = data;
			// The path is split into a directory and a file name, so "logs/a.txt" gives FileName
			// "a.txt" and the directory part "logs".
			request.Path = Path.GetDirectoryName(path);
			request.FileName = Path.GetFileName(path);

			try
			{
				SendRequest(request);
			}
			catch (RestRequestException rrex)
			{
				// A RestRequestException and any other exception are wrapped the same way, so
				// callers only need to catch FileNotFoundException.
				throw new FileNotFoundException("Unable to write to the specified file.", path, rrex);
			}
			catch (Exception ex)
			{
				throw new FileNotFoundException("Unable to write to the specified file.", path, ex);
			}
		}

		///<inheritdoc/>
		public void WriteFile(string path, byte[] data, int startPosition)
		{
			Braretix.Network.Data.Rest.Requests.V1.Bacnet.WriteFileAtPositionRequest request = new Braretix.Network.Data.Rest.Requests.V1.Bacnet.WriteFileAtPositionRequest();
			request.Data = data;
			request.Path = Path.GetDirectoryName(path);
			request.FileName = Path.GetFileName(path);
			// Apart from StartPosition, this follows the whole-file WriteFile path, including its
			// exception wrapping.
			request.StartPosition = startPosition;

			try
			{
				SendRequest(request);
			}
			catch (RestRequestException rrex)
			{
				throw new FileNotFoundException("Unable to write to the specified file.", path, rrex);
			}
			catch (Exception ex)
			{
				throw new FileNotFoundException("Unable to write to the specified file.", path, ex);
			}
		}

		///<inheritdoc/>
		public byte[] ReadFile(string path)
		{
			ReadFileRequest request = new ReadFileRequest();
			request.Path = Path.GetDirectoryName(path);
			request.FileName = Path.GetFileName(path);

			try
			{
				var response = SendRequest(request);
				// The 404 exception thrown here is itself caught by the catch (Exception) below,
				// so callers receive the 'Unable to read' exception with this one as its inner
				// exception.
				if (response.StatusCode == HttpStatusCode.NotFound)
					throw new FileNotFoundException("The specified file does not exist.", path);

				return response.RawBytes;
			}
			catch (RestRequestException rrex)
			{
				throw new FileNotFoundException("Unable to read the specified file.", path, rrex);
			}
			catch (Exception ex)
			{
				throw new FileNotFoundException("Unable to read the specified file.", path, ex);
			}
		}

		///<inheritdoc/>
		public string ListFolder(string path)
		{
			ListFolderRequest request = new ListFolderRequest();
			// ListFolder and DeleteFile send the full path unsplit, unlike the read and write
			// methods.
			request.Path = path;

			try
			{
				var response = SendRequest(request);
				if (response.StatusCode == HttpStatusCode.NotFound)
					throw new FileNotFoundException("The specified path does not exist.", path);

				// The folder listing is returned as the raw response text, without parsing.
				return response.Content;
			}
			catch (RestRequestException rrex)
			{
				throw new FileNotFoundException("Unable to list the folder content.", path, rrex);
			}
			catch (Exception ex)
			{
				throw new FileNotFoundException("Unable to list the folder content.", path, ex);
			}
		}

		///<inheritdoc/>
		public void DeleteFile(string path)
		{
			DeleteFileRequest request = new DeleteFileRequest();
			request.Path = path;

			try
			{
				var response = SendRequest(request);
				if (response.StatusCode == HttpStatusCode.NotFound)
					throw new FileNotFoundException("The specified file does not exist.", path);
			}
			catch (RestRequestException rrex)
			{
				throw new FileNotFoundException("Unable to delete the specified file.", path, rrex);
			}
			catch (Exception ex)
			{
				throw new FileNotFoundException("Unable to delete the specified file.", path, ex);
			}
		}

		///<inheritdoc/>
		public void DeleteFiles(IEnumerable<string> paths)
		{
			var request = new DeleteFileMultipleRequest();

			var doc = new XmlDocument();
			// The body is a Files element with one Path child per entry, and an empty sequence
			// sends an empty Files element.
			var filesNode = XmlTools.WriteElementValueFromPath(doc, "Files", string.Empty);

			foreach (var path in paths)
			{
				var pathNode = doc.CreateElement("Path");
				filesNode.AppendChild(pathNode);
				pathNode.InnerText = path;
			}

			request.PathsXml = doc.OuterXml;
			// Unlike the single-file methods, this call is not wrapped, so exceptions from
			// SendRequest reach the caller unchanged, and any status other than 207 returns
			// normally.
			var response = SendRequest(request);

			if (response.StatusCode == (HttpStatusCode)207)
			{
				var exception = new FileNotFoundException("Unable to delete some files on remote file system.");

				try
				{
					doc = new XmlDocument();
					doc.LoadXml(response.Content);
					// Only responses with Status 404 are collected, and each is added to the
					// exception's Data, keyed by its Href, with its error message as the value.
					var nodes = doc.SelectNodes("/Multistatus/Response[Status=404]");

					foreach (XmlNode errorNode in nodes)
					{
						exception.Data.Add(errorNode.SelectSingleNode("Href").InnerText, errorNode.SelectSingleNode("ErrorMessage").InnerText);
					}
				}
				catch
				{
					// Do nothing.
				}

				// A malformed reply or a duplicate Href stops collection at that point, but the
				// exception is still thrown with whatever entries were gathered.
				throw exception;
			}
		}
		#endregion
	}
}
