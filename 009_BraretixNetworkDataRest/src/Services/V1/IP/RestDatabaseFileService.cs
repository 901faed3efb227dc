using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;

using Braretix.Network.Data.Services;

namespace Braretix.Network.Data.Rest.Services.V1.IP
{
    /// <summary>
    /// Provides a mechanism to read and write files to/from a database entry.
    /// </summary>
    /// <remarks>It requires the information service to be initialized with the database unique identifier.</remarks>
    public class RestDatabaseFileService : RestService, IDatabaseFileService
    {
        public RestDatabaseFileService(INetworkObject owner) : base(owner)
        { }

        public void DeleteFile(INetworkObject obj, string filename)
        {
            var rootService = obj.GetRoot().GetService<IFileService>();
            rootService.DeleteFile(GetFilePathForObject(obj, filename));
        }

        public bool FileExists(INetworkObject obj, string filename)
        {
            // Names are compared without regard to case, and the whole folder is listed on every
            // call.
            return ListFiles(obj).Any(item => String.Equals(filename, item, StringComparison.InvariantCultureIgnoreCase));
        }

        public IEnumerable<String> ListFiles(INetworkObject obj)
        {
            var doc = new XmlDocument();

            var rootService = obj.GetRoot().GetService<IFileService>();
            var result = rootService.ListFolder(GetFilePathForObject(obj, string.Empty));
            var files = new List<string>();

            doc.LoadXml(result);
            foreach (XmlNode node in doc.SelectNodes("*/Files/File"))
            {
                files.Add(node.SelectSingleNode("Name").InnerText);
            }

            return files;
        }

        public byte[] ReadFile(INetworkObject obj, string filename)
        {
            try
            {
                var rootService = obj.GetRoot().GetService<IFileService>();
                return rootService.ReadFile(GetFilePathForObject(obj, filename));
            }
            catch(FileNotFoundException)
            {
                // A missing file gives null rather than an exception; other errors still
                // propagate.
                return null;
            }
        }

        public void WriteFile(INetworkObject obj, string filename, byte[] data)
        {
            var rootService = obj.GetRoot().GetService<IFileService>();
            rootService.WriteFile(GetFilePathForObject(obj, filename), data);
        }

        private string GetFilePathForObject(INetworkObject obj, string filename)
        {
            var dbObjService = obj.GetService<IDatabaseInformationService>();
            var rootFileService = obj.GetRoot().GetService<IFileService>();

            // Only the root may lack database information; any other object without it is
            // rejected.
            if ((obj.GetRoot() != obj) && (dbObjService == null))
            {
                throw new InvalidOperationException("The specified object does not have database information.");
            }

            if (rootFileService == null)
            {
                throw new InvalidOperationException("The specified object is not under a root having a file service.");
            }

            string basePath = null;
            if (dbObjService == null)
            {
                // This is the root, so we use the system database files folder
                basePath = "system/dbfiles";
            }
            else
            {
                basePath = dbObjService.UniqueIdentifier;
            }

            // A null or empty filename gives the folder path itself, which ListFiles uses to list
            // the folder.
            if (string.IsNullOrEmpty(filename))
            {
                return basePath;
            }
            else
            {
                return basePath + "/" + filename;
            }
        }

        /// <summary>
        /// Filenames containing any of these characters are not supported by the repository or the
        /// tools.
        /// </summary>
        public char[] GetInvalidFilenameChars()
        {
            return new char[]
            {
                '\'', // ' not supported in DB repository
                '"', // " not supported in DB repository
                '/', // used for file search, Prohibited characters
                '\\', // used for file read, Prohibited characters
                ':',
                '*', // not supported by EcyTool
                '?', // not supported by EcyTool
                '<', // not supported by EcyTool
                '>', // not supported by EcyTool
                '|', // not supported by EcyTool
                '-', // - is not supported in DB repository
            };
        }
    }
}
