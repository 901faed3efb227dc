Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Configuration.IP

    ''' <summary>
    ''' A Class to write to an XmlNode a Configuration entry for a virtual object of type IPVavActuatorPosition contained in the module BACNet_IP.
    ''' </summary>
    Public Class BacnetIPVavActuatorPositionResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

        Public Shadows Property ObjectToWrite() As BacnetIPVavActuatorPositionResource
            Get
                Return CType(MyBase.ObjectToWrite, BacnetIPVavActuatorPositionResource)
            End Get
            Set(ByVal toBeWritten As BacnetIPVavActuatorPositionResource)
                MyBase.ObjectToWrite = toBeWritten
            End Set
        End Property


        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' IsAssignableFrom also accepts subclasses, not only the exact type.
            Return GetType(BacnetIPVavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function


        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            ' Runs after the base writer, so the fixed module number 1 is written last at this
            ' path.
            XmlTools.WriteElementValueFromPath(node, "Configuration\ModuleNumber", 1)
        End Sub
    End Class
End Namespace
