' Writes multistate value resources to XML and adds the list of state texts. After the base writer
' emits its virtual properties, WriteStateTexts resolves the state names from the resource format
' within the project and appends one numbered CharacterString element per state under
' Configuration\StateText.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration.Common.IO

Namespace Configuration.IP
    Public Class BacnetIPMultiStateValueResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

        Public Shadows Property ObjectToWrite As BacnetIPMultiStateValueResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As BacnetIPMultiStateValueResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPMultiStateValueResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            WriteStateTexts(node)
        End Sub

        Private Sub WriteStateTexts(node As XmlNode)
            Dim states As List(Of String) = EnumStatesHelper.GetStatesFromFormat(ObjectToWrite.ResourceFormat,
                                                                                 ObjectToWrite.Project)
            ' A format that yields no states falls back to the binary state names obtained with a
            ' Nothing format.
            If states.Count = 0 Then
                states = EnumStatesHelper.GetBinaryStatesFromFormat(Nothing, ObjectToWrite.Project)
            End If

            Dim xStateTexts As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration\StateText")
            ' Item numbers start at 1 and follow list order, so states Off, On and Auto become
            ' items 1, 2 and 3.
            Dim cpt As Integer = 1
            For Each state As String In states
                Dim StatusText As XmlNode = xStateTexts.OwnerDocument.CreateElement("CharacterString")
                StatusText.InnerText = state
                Dim StatusTextIndex As XmlAttribute = StatusText.OwnerDocument.CreateAttribute("item")
                ' The integer counter is converted implicitly to the attribute's string value.
                StatusTextIndex.Value = cpt
                StatusText.Attributes.SetNamedItem(StatusTextIndex)
                cpt += 1
                xStateTexts.AppendChild(StatusText)
            Next
        End Sub
    End Class
End Namespace
