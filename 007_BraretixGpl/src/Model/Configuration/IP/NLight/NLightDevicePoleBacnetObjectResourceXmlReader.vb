' Reads pole BACnet objects of an nLight device from XML. When the node has no Configuration/Pole,
' the pole number is derived from the object's own identifier. Every other property goes to the
' base BACnet object reader.
Namespace Model.Configuration.IP.NLight

    Public Class NLightDevicePoleBacnetObjectResourceXmlReader
        Inherits NLightBacnetObjectResourceXmlReader


        Public Overloads Property ObjectToRead() As NLightDevicePoleBacnetObjectResource
            Get
                Return DirectCast(MyBase.ObjectToRead, NLightDevicePoleBacnetObjectResource)
            End Get
            Set(ByVal value As NLightDevicePoleBacnetObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property


        Public Overloads Overrides Function CanRead(ByVal objectType As Type) As Boolean
            Return GetType(NLightDevicePoleBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromXmlNode(prop As Braretix.Shared.Properties.ObjectProperty, parentNode As Xml.XmlNode)
            'No Pole node in device xml resource, so we deduct from index

            If prop Is ObjectToRead.PoleNumberProperty AndAlso parentNode.SelectSingleNode("Configuration/Pole") Is Nothing Then
                Dim objInstance As Integer
                Dim feature As NLightFeature
                Dim poleNumber As Integer?
                Try
                    ' Index is zero-based, so adding 1 gives the one-based identifier that
                    ' DecomposeObjectIdentifier expects; its other outputs are not used.
                    If NLightObjectIdentifierHelper.DecomposeObjectIdentifier(ObjectToRead.Index + 1, objInstance, feature, poleNumber) = True Then
                        If poleNumber.HasValue = True Then
                            ' The value is set and saved, and the method returns so that the base
                            ' read does not overwrite it.
                            ObjectToRead.PoleNumberProperty.FastSetValue(poleNumber)
                            DirectCast(ObjectToRead.PoleNumberProperty, Braretix.Shared.Properties.ObjectProperty).Save()
                            Return
                        End If
                    End If
                Catch ex As Exception
                    'Should not happen
                End Try
            End If

            MyBase.ReadPropertyFromXmlNode(prop, parentNode)
        End Sub
    End Class

End Namespace
