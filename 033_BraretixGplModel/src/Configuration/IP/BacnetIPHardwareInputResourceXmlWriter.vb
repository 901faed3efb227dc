' Writes hardware input resources on top of the object resource writer. For the length of one
' write, BeginWriteToXmlNode attaches visibility attributes to three properties, based on the
' signal interpretation and object type, and EndWriteToXmlNode detaches them, so the two overrides
' must stay paired. The virtual-property step then adds the module number under Configuration.
' Depending on the object type, it also adds either the multistate state texts or the binary
' inactive and active texts.
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties
Imports System.Xml


Namespace Configuration.IP
Public Class BacnetIPHardwareInputResourceXmlWriter
    Inherits BacnetIPObjectResourceXmlWriter

    Public Overloads Property ObjectToWrite As BacnetIPHardwareInputResource
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set(value As BacnetIPHardwareInputResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(BacnetIPHardwareInputResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    '''     Begin the Xml Node being written
    ''' </summary>
    ''' <param name="rootNode">The Xml Node to be written</param>
    Protected Overrides Sub BeginWriteToXmlNode(rootNode As XmlNode)
        MyBase.BeginWriteToXmlNode(rootNode)

        ' Each condition is evaluated once, when the write begins. Binary persistence is visible
        ' only for a Digital interpretation, and the COV increment and unit only for analog
        ' inputs.
        ObjectToWrite.PersistBinaryStats.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Digital))
        ObjectToWrite.CovIncrement.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.AnalogInput))
        ObjectToWrite.ObjectUnit.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.AnalogInput))
    End Sub

    Protected Overrides Sub EndWriteToXmlNode(rootNode As XmlNode)
        MyBase.EndWriteToXmlNode(rootNode)

        ' Removal follows the base end step, so the attributes last for this write only. If they
        ' were added without being removed, they would still be attached at the next write.
        ObjectToWrite.PersistBinaryStats.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.CovIncrement.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.ObjectUnit.RemoveAttribute(GetType(XmlVisibleAttribute))
    End Sub

    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
        MyBase.WriteVirtualPropertiesToXmlNode(node)
        WriteModuleNumberToXmlNode(node)
        WriteStateTexts(node)
        WriteTrueAndFalseTexts(node)
    End Sub

    Private Sub WriteModuleNumberToXmlNode(node As XmlNode)
        Dim moduleNumberNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber")
        moduleNumberNode.InnerText = CStr(ObjectToWrite.GetModuleNumber())
    End Sub

    Private Sub WriteStateTexts(node As XmlNode)
        If ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.MultiStateInput Then
            ' The states come from the resource's format. When that list is empty, the code falls
            ' back to the binary states obtained with no format, so a multistate input still gets
            ' state texts.
            Dim states As List(Of String) = Common.EnumStatesHelper.GetStatesFromFormat(DirectCast(ObjectToWrite, ResourceUsageInfo).ResourceFormat, DirectCast(ObjectToWrite, ResourceUsageInfo).Project)
            If states.Count = 0 Then
                states = Common.EnumStatesHelper.GetBinaryStatesFromFormat(Nothing, DirectCast(ObjectToWrite, ResourceUsageInfo).Project)
            End If
            Dim stateTextsNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration\StateText")
            ' Items are numbered from 1 in list order. For example, the states Off, Low and High
            ' become CharacterString elements with item 1, 2 and 3.
            Dim index As Integer = 1
            For Each state As String In states
                Dim stateText As XmlNode = stateTextsNode.OwnerDocument.CreateElement("CharacterString")
                stateText.InnerText = state
                Dim itemAttribute As XmlAttribute = stateText.OwnerDocument.CreateAttribute("item")
                itemAttribute.Value = CStr(index)
                stateText.Attributes.SetNamedItem(itemAttribute)
                index += 1
                stateTextsNode.AppendChild(stateText)
            Next
        End If
    End Sub

    Private Sub WriteTrueAndFalseTexts(node As XmlNode)
        If ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.BinaryInput Then
            ' The first state becomes the inactive text and the second the active text. The list
            ' needs at least two entries, because indexing a shorter list throws.
            Dim states As List(Of String) = Common.EnumStatesHelper.GetBinaryStatesFromFormat(DirectCast(ObjectToWrite, ResourceUsageInfo).ResourceFormat, DirectCast(ObjectToWrite, ResourceUsageInfo).Project)
            XmlTools.WriteElementValueFromPath(node, "Configuration\InactiveText", states(0))
            XmlTools.WriteElementValueFromPath(node, "Configuration\ActiveText", states(1))
        End If
    End Sub
End Class
End Namespace
