using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.FileSystem
{
    /// <summary>
    /// List of <see cref="FolderObject"/>s.
    /// Necessary to be able to specify the name of the root element when serialize in XML
    /// </summary>
    [DataContract(Namespace = "")]
    [XmlRoot(ElementName = Helper.FolderObjectListName)]
    public class ListOfFolderObject : ListOfNodes<FolderObject>
    {

    }
}
