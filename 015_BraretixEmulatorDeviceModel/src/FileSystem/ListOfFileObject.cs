using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.FileSystem
{
    /// <summary>
    /// List of FileObject.
    /// Necessary to be able to specify the name of the root element when serialize in XML
    /// </summary>
    [DataContract(Namespace = "")]
    [XmlRoot(ElementName = Helper.FileObjectListName)]
    public class ListOfFileObject : ListOfNodes<FileObject>
    {
        
    }
}
