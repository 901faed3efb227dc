' Writers that turn SmartSense data-source objects into XML nodes. All of them build on the
' generic component writer. The resource variant changes how two properties are written. The
' resource type is written as the device resource name, looked up through the nearest
' value-manager owner's platform. The resource instance is written one-based. Every other property
' falls through to the base writer.
Imports Braretix.Gpl.Model.Configuration.IP.CschBase
Imports Braretix.Gpl.Model.Configuration.IP.GenericIO
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense

    Public Class SmartSenseValueDataSourceProgramXmlWriter
        Inherits SmartSenseValueDataSourceXmlWriter


    End Class


    Public Class SmartSenseValueDataSourceResourceXmlWriter
        Inherits SmartSenseValueDataSourceXmlWriter

        ''' <summary>
        ''' Gives typed access to the object being written. The getter casts the base writer's
        ''' object to a resource data source.
        ''' </summary>
        Public Shadows Property ObjectToWrite As SmartSense.SmartSenseValueDataSourceResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSense.SmartSenseValueDataSourceResource)
            End Get
            Set(value As SmartSense.SmartSenseValueDataSourceResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Subclasses of the resource data source are also accepted, because the check uses
        ''' IsAssignableFrom.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(SmartSense.SmartSenseValueDataSourceResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)

            Select Case True
                ' The type index is not written as a number. The device resource name of the
                ' matching platform type is written instead. If there is no owner or no platform
                ' type matches the stored full name, no attribute is written.
                Case prop Is ObjectToWrite.ResourceTypeIndex
                    Dim owner = ObjectToWrite.NearestOwner(Of ISmartSenseValueManagerProvider)()

                    Dim resourceType = If(owner Is Nothing, Nothing, owner.ValueManager.DevicePlatform.GetAllResourceTypes().FirstOrDefault(Function(rt) rt.FullName = ObjectToWrite.ResourceTypeFullName))
                    If owner IsNot Nothing AndAlso resourceType IsNot Nothing Then
                        Dim deviceName = SmartSense.SmartSenseDataSourceResourceTypeManager.GetResourceTypeDeviceResourceName(resourceType, owner.ValueManager.DevicePlatform)
                        XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(XmlAttributeResolver.GetXmlPropertyName(prop)), node, deviceName)
                    End If
                Case prop Is ObjectToWrite.ResourceInstance
                    ' The instance is stored zero-based but written one-based. For example, a
                    ' stored 0 becomes 1 in the XML.
                    XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(XmlAttributeResolver.GetXmlPropertyName(prop)), node, ObjectToWrite.ResourceInstance.Value + 1)
                Case Else
                    MyBase.WritePropertyToXmlNode(prop, node)
            End Select
        End Sub
    End Class


    Public Class SmartSenseValueDataSourceXmlWriter
        Inherits ComponentXmlWriter
    End Class

End Namespace
