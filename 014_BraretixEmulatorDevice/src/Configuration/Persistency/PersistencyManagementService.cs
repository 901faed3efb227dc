using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.FileSystem;
using Braretix.Emulator.Device.Rest;
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace Braretix.Emulator.Device.Configuration.Persistency
{
    /// <summary>
    /// This service manage generic persistency. It's data protected only but can be read for internal use.
    /// A specific resource must exist to configure such persistency on how to write the data file and so much.
    /// This resource will take the necessary steps to add or remove persitency record to the system.
    /// </summary>
    public class PersistencyManagementService : EmulatorService
    {
        #region [Constructor]
        public PersistencyManagementService(DeviceEmulator emulator) : base(emulator)
        {
        }
        #endregion

        /// <summary>
        /// Saves run on a 5-unit time-service tick and only when something changed since the last
        /// save; without a TimeService nothing is ever saved.
        /// </summary>
        protected override void InternalStart()
        {
            // Register for a regular tick to save values to disk if they were changed since last save
            TimeService timeService = Emulator.GetService<TimeService>();
            if (timeService != null)
            {
                timeService.RegisterForTimeIntervalNotification(SaveRecordsTimeServiceCallback, 5);
            }

            LoadFromFile();
        }

        protected override void InternalStop()
        {
            // Unregister for that regularly executed tick to save persistant values
            TimeService timeService = Emulator.GetService<TimeService>();
            if (timeService != null)
            {
                timeService.UnregisterObjectForTimeIntervalNotification(this);
            }
        }

        #region [Records management]
        public PersistencyRecord GetRecord(String ownerId)
        {
            // Read under the same lock that writers take.
            lock (m_RecordsById)
            {
                if (m_RecordsById.ContainsKey(ownerId)) return m_RecordsById[ownerId];
                return null;
            }
        }

        public void AddOrUpdateRecord(PersistencyRecord record)
        {
            lock (m_RecordsById)
            {
                m_RecordsById[record.OwnerId] = record;
            }

            // Next time we see this flag to true, we will write all persistant values to file
            m_NeedToWritePersistentValues = true;
        }
        #endregion

        #region [Initialization]
        public void SaveRecordsTimeServiceCallback(Object sender, EventArgs e)
        {
            if (m_NeedToWritePersistentValues)
            {
                WriteToFile();

                m_NeedToWritePersistentValues = false;
            }
        }

        private void WriteToFile()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                System.Xml.XmlWriter writer = System.Xml.XmlWriter.Create(memoryStream, new System.Xml.XmlWriterSettings() { Indent = true });
                writer.WriteStartElement("Records");

                lock (m_RecordsById)
                {
                    foreach (PersistencyRecord record in m_RecordsById.Values)
                    {
                        record.WriteXml(writer);
                    }
                }

                writer.WriteEndElement();
                writer.Flush();

                Emulator.GetService<FileSystemService>().WriteFile(FilePath, memoryStream.ToArray());
            }
        }

        /// <summary>
        /// Any failure is swallowed: a missing or unreadable file leaves the records cleared, and a
        /// record of an unknown type or with unreadable XML is skipped while the others still load.
        /// </summary>
        private void LoadFromFile()
        {
            try
            {
                m_RecordsById.Clear();
                MemoryStream xmlFileContent = new MemoryStream(Emulator.GetService<FileSystemService>().ReadFile(FilePath));
                System.Xml.XmlDocument xmlDocument = new System.Xml.XmlDocument();
                xmlDocument.Load(xmlFileContent);
                xmlFileContent.Dispose();

                foreach (System.Xml.XmlElement recordXml in xmlDocument.SelectNodes("/Records/Record"))
                {
                    // Each record is rebuilt from the type name written by WriteXml, so the type
                    // needs a public parameterless constructor and must be resolvable by
                    // Type.GetType from that name.
                    try
                    {
                        PersistencyRecord record = (PersistencyRecord)Activator.CreateInstance(Type.GetType(recordXml.SelectSingleNode("Type").InnerText));
                        // Records whose type-specific read returns false are dropped.
                        if (record.ReadFromXmlNode(this, recordXml))
                        {
                            m_RecordsById[record.OwnerId] = record;
                        }
                    }
                    catch (Exception)
                    { }
                }
            }
            catch (Exception)
            { }
        }
        #endregion

        #region [Data management]
        private const string FilePath = "common\\persistency.xml";

        private Dictionary<string, PersistencyRecord> m_RecordsById = new Dictionary<string, PersistencyRecord>();
        private bool m_NeedToWritePersistentValues = false;
        #endregion
    }
}
