Imports Braretix.Shared.Xml
Imports System.Xml


Namespace Configuration.IP
''' <summary>
'''     The <see cref="BacnetIPFloatingOutputResource" /> xml writer
''' </summary>
Public Class BacnetIPFloatingOutputResourceXmlWriter
    Inherits IPResourceXmlWriter
    ''' <summary>
    '''     Gets or sets the object to write.
    ''' </summary>
    ''' <value>The object to write.</value>
    Public Overloads Property ObjectToWrite() As BacnetIPFloatingOutputResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, BacnetIPFloatingOutputResource)
        End Get
        Set(value As BacnetIPFloatingOutputResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <summary>
    '''     Determines if this writer instance can write or not an object of the type
    '''     <paramref name="objectType" /> .
    ''' </summary>
    ''' <param name="objectType">The type of an object.</param>
    ''' <returns><c>True</c>If this instance can write <paramref name="objectType" />, <c>False</c> otherwise.</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(BacnetIPFloatingOutputResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    '''     Writes the virtual properties to the <paramref name="node" />
    ''' </summary>
    ''' <param name="node">The <see cref="XmlNode" /> to write to.</param>
    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
        MyBase.WriteVirtualPropertiesToXmlNode(node)
        ' The base values are written first, then the output numbers, then the module number.
        WriteOutputsResourceNumberToXmlNode(node)
        WriteModuleNumberToXmlNode(node)
    End Sub

    ''' <summary>
    ''' Writes the outputs resource number to the XmlNode
    ''' </summary>
    ''' <param name="node">the XmlNode to write into</param>
    Private Sub WriteOutputsResourceNumberToXmlNode(node As XmlNode)
        ' This is the inverse of the reader: model values 0 and 1 are written as "1" and "2".
        ' CloseOutput is written before OpenOutput.
        XmlTools.WriteElementValueFromPath(node, "Configuration\CloseOutput", (ObjectToWrite.CloseOutput.Value + 1).ToString(), 0)
        XmlTools.WriteElementValueFromPath(node, "Configuration\OpenOutput", (ObjectToWrite.OpenOutput.Value + 1).ToString(), 1)
    End Sub

    ''' <summary>
    '''     Writes the module number to Xml node.
    ''' </summary>
    ''' <param name="node">The Xml node to write into.</param>
    Private Sub WriteModuleNumberToXmlNode(node As XmlNode)
        ' Unlike the hardware input and output writers, the number comes from the parent module.
        Dim moduleNumberNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber")
        moduleNumberNode.InnerText = CStr(ObjectToWrite.GetParentModuleNumber())
    End Sub
End Class
End Namespace
