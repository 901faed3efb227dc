/*
 * Maps file operations onto REST requests sent through the owner's communication service. For
 * reads and writes it splits a path into directory and file name. In the single-path methods, a
 * missing service, a 404 reply and any exception thrown while sending all surface as
 * FileNotFoundException, with the inner exception kept. DeleteFiles sends one XML list of paths.
 * It turns a 207 reply into a single exception whose Data maps each path that got a 404 to its
 * error message.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Xml;
using Braretix.Network.Data.Rest.Requests;
using RestSharp;
using Braretix.Network.Data.Services;
using Braretix.Shared.Xml;

namespace Braretix.Network.Data.Rest.Services
{
    public class RestFileService : IFileService
    {
        /// <summary>
        /// The Multi-Status code (207), which DeleteFiles treats as a partial failure.
        /// </summary>
        private const HttpStatusCode MultiStatus = (HttpStatusCode)207;

        public INetworkObject Owner
        {
            get { return m_Owner; }
        }
        INetworkObject m_Owner;

        public RestFileService(INetworkObject owner)
        {
            m_Owner = owner;
        }

        public void WriteFile(string path, byte[] data)
        {
            var request = new WriteFileRequest();
            request.Data = data;
            // For "config/app.xml", Path is "config" and FileName is "app.xml". For a bare
            // "app.xml", Path is an empty string.
            request.Path = System.IO.Path.GetDirectoryName(path);
            request.FileName = System.IO.Path.GetFileName(path);

            try
            {
                var communicationService = m_Owner.GetService<IRestCommunicationService>();
                if (communicationService == null)
                {
                    // Thrown inside the try, so the general catch below wraps it again, and the
                    // caller sees "Unable to write" with this as the inner exception.
                    throw new FileNotFoundException("RestCommunicationService not registered.");
                }

                // The reply status is not inspected; only an exception thrown by the send reaches
                // the handlers.
                communicationService.SendRequest(request);
            }
            catch (RestRequestException ex)
            {
                throw new FileNotFoundException("Unable to write to the specified file.", path, ex);
            }
            catch (Exception ex)
            {
                throw new FileNotFoundException("Unable to write to the specified file.", path, ex);
            }
        }

        public byte[] ReadFile(string path)
        {
            var request = new ReadFileRequest();
            request.Path = System.IO.Path.GetDirectoryName(path);
            request.FileName = System.IO.Path.GetFileName(path);

            try
            {
                var communicationService = m_Owner.GetService<IRestCommunicationService>();
                if (communicationService == null)
                {
                    throw new FileNotFoundException("RestCommunicationService not registered.");
                }

                var response = communicationService.SendRequest(request);
                // A 404 becomes a missing-file error. After the catch below wraps it, the caller
                // gets "Unable to read" with this as the inner exception. Any other status returns
                // the body bytes as they came.
                if(response.StatusCode == HttpStatusCode.NotFound)
                {
                    throw new FileNotFoundException("The specified file does not exist.", path);
                }

                return response.RawBytes;
            }
            catch (RestRequestException ex)
            {
                throw new FileNotFoundException("Unable to read the specified file.", path, ex);
            }
            catch (Exception ex)
            {
                throw new FileNotFoundException("Unable to read the specified file.", path, ex);
            }
        }

        public string ListFolder(string path)
        {
            var request = new ListFolderRequest();
            // Unlike read and write, the path is passed whole and not split into directory and
            // name.
            request.Path = path;

            try
            {
                var communicationService = m_Owner.GetService<IRestCommunicationService>();
                if (communicationService == null)
                {
                    throw new FileNotFoundException("RestCommunicationService not registered.");
                }

                var response = communicationService.SendRequest(request);
                if (response.StatusCode == HttpStatusCode.NotFound)
                {
                    throw new FileNotFoundException("The specified path does not exist.", path);
                }

                // The listing is returned as the raw reply text without parsing.
                return response.Content;
            }
            catch (RestRequestException ex)
            {
                throw new FileNotFoundException("Unable to list the folder content.", path, ex);
            }
            catch (Exception ex)
            {
                throw new FileNotFoundException("Unable to list the folder content.", path, ex);
            }
        }

        public void DeleteFile(string path)
        {
            var request = new DeleteFileRequest();
            // The whole path goes into the request, as in ListFolder.
            request.Path = path;

            try
            {
                var communicationService = m_Owner.GetService<IRestCommunicationService>();
                if (communicationService == null)
                {
                    throw new FileNotFoundException("RestCommunicationService not registered.");
                }

                var response = communicationService.SendRequest(request);
                if (response.StatusCode == HttpStatusCode.NotFound)
                {
                    throw new FileNotFoundException("The specified file does not exist.", path);
                }
            }
            catch (RestRequestException ex)
            {
                throw new FileNotFoundException("Unable to delete the specified file.", path, ex);
            }
            catch (Exception ex)
            {
                throw new FileNotFoundException("Unable to delete the specified file.", path, ex);
            }
        }

        public void DeleteFiles(IEnumerable<string> paths)
        {
            var request = new DeleteFileMultipleRequest();

            // Build the XML string
            var doc = new XmlDocument();
            // The returned node is the parent of one Path element per input path, appended in
            // input order.
            var node = doc.WriteElementValueFromPath("Files", string.Empty);
            foreach (var path in paths)
            {
                var element = doc.CreateElement("Path");
                node.AppendChild(element);
                // Setting InnerText escapes XML special characters, so a path containing '&' or
                // '<' stays well-formed.
                element.InnerText = path;
            }
            request.PathsXml = doc.OuterXml;

            // This part is outside any try, so exceptions from sending reach the caller unwrapped.
            // A missing service is still reported as FileNotFoundException.
            var communicationService = m_Owner.GetService<IRestCommunicationService>();
            if (communicationService == null)
            {
                throw new FileNotFoundException("RestCommunicationService not registered.");
            }

            var response = communicationService.SendRequest(request);
            // Only 207 is handled. Any other status, including 404, returns normally.
            if (response.StatusCode == MultiStatus)
            {
                var x = new FileNotFoundException("Unable to delete some files on remote file system.");
                try
                {
                    doc = new XmlDocument();
                    doc.XmlResolver = null;
                    doc.LoadXml(response.Content);

                    // Only Response entries with Status 404 are recorded, keyed by Href with
                    // ErrorMessage as the value. A duplicate Href or a missing child element
                    // throws. The empty catch absorbs that throw and keeps the entries added so
                    // far.
                    var nodes = doc.SelectNodes("/Multistatus/Response[Status=404]");
                    foreach(XmlNode n in nodes)
                    {
                        x.Data.Add(n.SelectSingleNode("Href").InnerText, n.SelectSingleNode("ErrorMessage").InnerText);
                    }
                }
                catch
                {
                    // Extracting error details failed, we throw the encapsulating exception nevertheless.
                }

                // Thrown even when the details could not be read, so a 207 always ends in an
                // exception.
                throw x;
            }
        }
    }
}
