' Writes light and sunblind module input resources to XML. The base BACnet IP object properties go
' first, then the module number, then a StateText list built from a shared enumeration. The typed
' ObjectToWrite property casts the base object, so the object must be of this resource type when
' these steps run.
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Xml

Namespace Configuration.IP

    Public Class BacnetIPLightAndSunblindModuleInputResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

        Public Overloads Property ObjectToWrite() As BacnetIPLightAndSunblindModuleInputResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPLightAndSunblindModuleInputResource)
            End Get
            Set(value As BacnetIPLightAndSunblindModuleInputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base properties are written first, and the module number and state texts are then
        ''' added under the same node.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As System.Xml.XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            WriteModuleNumberToXmlNode(node)
            WriteStateTexts(node)
        End Sub

        Private Sub WriteModuleNumberToXmlNode(node As System.Xml.XmlNode)
            XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber").InnerText = ObjectToWrite.GetModuleNumber()
        End Sub

        Private Sub WriteStateTexts(node As Xml.XmlNode)
            ' Write the state texts coming from the modules slots. 
            Dim enumeration As Enumeration = LightAndSunblindModuleManager.GetLightAndSunblindEnumeration("BacnetLightSunblindInputSignal")
            Dim stateTexts As System.Xml.XmlNode
            ' When the enumeration is not found, no StateText element is created at all.
            If Not enumeration Is Nothing Then
                ' Sorting first puts the CharacterString elements in ascending value order, so
                ' members valued 2, 0 and 1 are written as items 0, 1 and 2.
                enumeration.Members.SortByValue()
                stateTexts = XmlTools.CreateXmlElementFromPath(node, "Configuration\StateText")
                For Each member As FixedValueEnumerationMember In enumeration.Members
                    Dim newStateText As System.Xml.XmlNode = stateTexts.OwnerDocument.CreateElement("CharacterString")
                    newStateText.InnerText = member.TextValue
                    Dim att As Xml.XmlAttribute = newStateText.OwnerDocument.CreateAttribute("item")
                    att.Value = member.NumericValue
                    newStateText.Attributes.SetNamedItem(att)
                    stateTexts.AppendChild(newStateText)
                Next
            End If
        End Sub

    End Class

End Namespace
