' Fills an MBusDeviceInfo from XML by parsing six child elements into the matching properties of
' ObjectToRead. InternalReadFromXmlNode is the entry point; for a container node it first goes
' down to the Device child through GetRootXmlElementNode. ReadPropertiesFromXmlNode then parses
' each field. A field that fails parsing or a range check is logged and its message is saved, and
' reading goes on. After all fields have been tried, one ArgumentException reports every failure
' at once. A missing or empty element is skipped and leaves its property as it was.
Imports System.Xml

Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties

Namespace Network.Data.MBus

    Public Class MBusDeviceInfoXmlReader : Inherits GenericXmlReader(Of MBusDeviceInfo)

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
            Get
                ' The resolver is built over the executing assembly, so type names in the XML
                ' resolve against types in this assembly.
                Return New XmlTypeNameResolver(Reflection.Assembly.GetExecutingAssembly)
            End Get
        End Property

        Protected Overrides Sub InternalReadFromXmlNode(ByVal node As XmlNode, ByVal inContainerNode As Boolean)
            ' If a container node has no Device child, Nothing is passed on; the callee then logs
            ' and returns without throwing.
            ReadPropertiesFromXmlNode(If(inContainerNode, GetRootXmlElementNode(node), node))
        End Sub

        Protected Overridable Sub ReadPropertiesFromXmlNode(ByVal node As XmlNode)
            If node Is Nothing Then
                ObjectToRead.Logger.Debug($"Failed to read {ObjectToRead.GetType().Name} from XmlNode ({NameOf(node)} is nothing)")
                Return
            End If

            ' Messages from every field gather here, so the single exception at the end lists all
            ' of them, one per line.
            Dim propertyValueRangeChecksFailedItemMessages = New Text.StringBuilder()
            ' A bare element name selects the first matching direct child, and Nothing if there is
            ' none.
            Dim primaryAddressNode = node.SelectSingleNode("PrimaryAddress")
            Dim secondaryAddressNode = node.SelectSingleNode("SecondaryAddress")
            Dim communicationSpeedNode = node.SelectSingleNode("CommunicationSpeed")
            Dim manufacturerIdNode = node.SelectSingleNode("ManufacturerId")
            Dim versionNode = node.SelectSingleNode("Version")
            Dim mediumNode = node.SelectSingleNode("Medium")

            If primaryAddressNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(primaryAddressNode.InnerText) Then

                ' The property is passed ByRef, so Visual Basic writes TryParse's result back even
                ' when parsing fails, and PrimaryAddress becomes 0. A text such as "300" fails
                ' here as a format error, because it does not fit in a Byte.
                If Not Byte.TryParse(primaryAddressNode.InnerText, ObjectToRead.PrimaryAddress) Then
                    Dim message = $"PrimaryAddress value '{primaryAddressNode.InnerText}' is not in valid format!"
                    ObjectToRead.Logger.Debug(message)
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)

                ElseIf ObjectToRead.PrimaryAddress > MBusDeviceResource.MaxPrimaryAddress

                    ' Reached only when the text parsed as a Byte but is above
                    ' MBusDeviceResource.MaxPrimaryAddress; values from 0 up to that maximum are
                    ' kept.
                    Dim message = $"PrimaryAddress value '{primaryAddressNode.InnerText}' is not within range!"
                    ObjectToRead.Logger.Debug(message)
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)

                End If

            End If

            If secondaryAddressNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(secondaryAddressNode.InnerText) Then

                ' The range check that follows allows 0 to 99999999, at most eight decimal digits.
                ' "12345678" is kept, while "100000000" and "-1" both parse and are then reported
                ' as out of range.
                If Not Integer.TryParse(secondaryAddressNode.InnerText, ObjectToRead.SecondaryAddress) Then
                    Dim message = $"SecondaryAddress value '{secondaryAddressNode.InnerText}' is not in valid format!"
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)

                ElseIf ObjectToRead.SecondaryAddress < 0 OrElse ObjectToRead.SecondaryAddress > 99999999 Then

                    Dim message = $"SecondaryAddress value '{secondaryAddressNode.InnerText}' is not within range!"
                    ObjectToRead.Logger.Debug(message)
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)

                End If

            End If

            If communicationSpeedNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(communicationSpeedNode.InnerText) Then

                ' A failed parse writes 0 back into CommunicationSpeed. 0 is not defined in
                ' MBusSerialSpeed, but only the format message is recorded.
                If Not Integer.TryParse(communicationSpeedNode.InnerText, ObjectToRead.CommunicationSpeed) Then
                    Dim message = $"CommunicationSpeed value '{communicationSpeedNode.InnerText}' is not in valid format!"
                    ObjectToRead.Logger.Debug(message)
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)

                ElseIf Not [Enum].IsDefined(GetType(MBusSerialSpeed), ObjectToRead.CommunicationSpeed)

                    ' The text parsed as an integer but is not one of the MBusSerialSpeed baud
                    ' values; 9600 passes and 9601 lands here.
                    Dim message = $"CommunicationSpeed value '{communicationSpeedNode.InnerText}' is not a valid value!"
                    ObjectToRead.Logger.Debug(message)
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)

                End If

            End If

            If manufacturerIdNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(manufacturerIdNode.InnerText) Then

                ' Only the format is checked. Any value from 0 to 65535 is accepted.
                If Not UShort.TryParse(manufacturerIdNode.InnerText, ObjectToRead.ManufacturerId) Then
                    Dim message = $"ManufacturerId value '{manufacturerIdNode.InnerText}' is not in valid format!"
                    ObjectToRead.Logger.Debug(message)
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)
                End If

            End If

            If versionNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(versionNode.InnerText) Then

                ' Version and Medium are only checked to fit in a byte, 0 to 255. A Medium of 30
                ' is accepted even though MBusMedium has no member for it.
                If Not Byte.TryParse(versionNode.InnerText, ObjectToRead.Version) Then
                    Dim message = $"Version value '{versionNode.InnerText}' is not in valid format!"
                    ObjectToRead.Logger.Debug(message)
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)
                End If

            End If

            If mediumNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(mediumNode.InnerText) Then

                If Not Byte.TryParse(mediumNode.InnerText, ObjectToRead.Medium) Then
                    Dim message = $"Medium value '{mediumNode.InnerText}' is not in valid format!"
                    ObjectToRead.Logger.Debug(message)
                    propertyValueRangeChecksFailedItemMessages.AppendLine(message)
                End If

            End If

            ' The throw comes only after every field has been tried, so properties that parsed
            ' correctly are already set on ObjectToRead when it happens.
            If propertyValueRangeChecksFailedItemMessages.Length > 0 Then
                Throw New ArgumentException(propertyValueRangeChecksFailedItemMessages.ToString())
            End If

        End Sub

        Protected Overridable Function GetRootXmlElementNode(ByVal node As XmlNode) As XmlNode
            ' Returns Nothing when the node has no Device child element.
            Return node.SelectSingleNode("Device")
        End Function

    End Class

End Namespace
