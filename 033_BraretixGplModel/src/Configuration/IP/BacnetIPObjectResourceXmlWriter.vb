' Writes BACnet IP object resources with the IP resource writer. After the base virtual
' properties, it adds the object identifier as an ObjectIdentifier element under Configuration.
Namespace Configuration.IP

''' <summary>
'''     The <see cref="BacnetIPObjectResource"/> xml writer
''' </summary>
<[Shared].Properties.ObjectAttributeProvider(GetType(BacnetIPObjectResourceXmlAttributeProvider))>
Public Class BacnetIPObjectResourceXmlWriter
    Inherits IPResourceXmlWriter

    Public Overloads Property ObjectToWrite As BacnetIPObjectResource
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set(value As BacnetIPObjectResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(BacnetIPObjectResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    '''     Writes the virtual properties to <paramref name="node" /> 
    ''' </summary>
    ''' <param name="node">The <see cref="System.Xml.XmlNode" /> to write to.</param>
    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As System.Xml.XmlNode)
        MyBase.WriteVirtualPropertiesToXmlNode(node)
        ' The value joins the object type's enum name and the instance number with a comma. For
        ' example, AnalogInput with instance 3 gives "AnalogInput,3".
        [Shared].Xml.XmlTools.WriteElementValueFromPath(node, "Configuration\ObjectIdentifier",
                                                      String.Format("{0},{1}", ObjectToWrite.GetObjectIdentifier().ObjectType.ToString(),
                                                                    ObjectToWrite.GetObjectIdentifier().InstanceId.ToString()), 2)
    End Sub

End Class
End Namespace
