' Writes MBusDeviceDiscoveryRequestParameters objects to XML, leaving every property to the base
' component writer except CommunicationSpeeds, whose flag value is expanded into one
' CommunicationSpeed child element per set flag, holding that flag's enum description.
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Model.Configuration.IP.MBus

    Public Class MBusDeviceDiscoveryRequestParametersXmlWriter
        Inherits ComponentXmlWriter

        Public Shadows Property ObjectToWrite() As MBusDeviceDiscoveryRequestParameters
            Get
                Return CType(MyBase.ObjectToWrite, MBusDeviceDiscoveryRequestParameters)
            End Get
            Set(value As MBusDeviceDiscoveryRequestParameters)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
            Get
                ' Resolves XML type names against the assembly that contains this writer.
                Return New XmlTypeNameResolver(System.Reflection.Assembly.GetExecutingAssembly())
            End Get
        End Property

        ''' <summary>
        ''' Accepts the parameters type and any type derived from it.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(MBusDeviceDiscoveryRequestParameters).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
            ' Compares property objects by reference, so only the CommunicationSpeeds instance of
            ' the object being written takes this path.
            If prop Is ObjectToWrite.CommunicationSpeeds Then
                Dim parentNode As XmlNode = XmlTools.AppendElement(node, XmlAttributeResolver.GetXmlPropertyName(prop))
                For Each speed In [Enum].GetValues(GetType(MBusSerialSpeedFlags))

                    ' A flag is written when its bits overlap the stored value; for example two
                    ' set speeds yield two children, and an enum member equal to zero never
                    ' passes.
                    If CBool(ObjectToWrite.CommunicationSpeeds.Value And speed) Then
                        XmlTools.AppendElement(parentNode, "CommunicationSpeed").InnerText = EnumTools.GetEnumMemberDescription(GetType(MBusSerialSpeedFlags), CType(speed, [Enum]))
                    End If
                Next

            Else
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        End Sub
    End Class

End Namespace
