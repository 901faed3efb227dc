' Writes hardware output resources on top of the object resource writer. BeginWriteToXmlNode
' attaches visibility attributes to six properties, based on the signal type, duo mode and object
' type, and EndWriteToXmlNode detaches them, so every attribute added in one must be removed in
' the other. For digital and floating outputs, Default is written as Active/Inactive text, which
' the matching reader turns back into 1 or 0. The virtual-property step adds the module number
' and, for binary outputs, the inactive and active texts.
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml


Namespace Configuration.IP
Public Class BacnetIPHardwareOutputResourceXmlWriter
    Inherits BacnetIPObjectResourceXmlWriter

    Public Overloads Property ObjectToWrite As BacnetIPHardwareOutputResource
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set(value As BacnetIPHardwareOutputResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(BacnetIPHardwareOutputResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    '''     Begin the Xml Node being written
    ''' </summary>
    ''' <param name="rootNode">The Xml Node to be written</param>
    Protected Overrides Sub BeginWriteToXmlNode(rootNode As XmlNode)
        MyBase.BeginWriteToXmlNode(rootNode)
        ObjectToWrite.PersistBinaryStats.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.SignalType.Value = BacnetIPOutputSignalType.Digital))
        ' The triac option is visible only for digital, pulse-width or floating signals whose duo
        ' mode is selectable. An analog signal type or the NotSelectable mode hides it.
        ObjectToWrite.DuoUseTriac.AddAttribute(New XmlVisibleAttribute(
            {BacnetIPOutputSignalType.Digital,
            BacnetIPOutputSignalType.PulseWidthModulation,
            BacnetIPOutputSignalType.Floating}.Contains(ObjectToWrite.SignalType.Value) AndAlso ObjectToWrite.GetDuoMode() <> BacnetIPDigitalOutputDuoMode.NotSelectable))
        ' The COV increment and unit apply to analog outputs, and the minimum on and off times
        ' apply to binary outputs.
        ObjectToWrite.CovIncrement.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.AnalogOutput))
        ObjectToWrite.ObjectUnit.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.AnalogOutput))
        ObjectToWrite.MinimumOnTime.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.BinaryOutput))
        ObjectToWrite.MinimumOffTime.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.BinaryOutput))
    End Sub

    Protected Overrides Sub EndWriteToXmlNode(rootNode As XmlNode)
        MyBase.EndWriteToXmlNode(rootNode)
        ' Removal follows the base end step, so the conditions computed at the start of this write
        ' are not still attached at the next one.
        ObjectToWrite.PersistBinaryStats.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.DuoUseTriac.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.CovIncrement.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.ObjectUnit.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.MinimumOnTime.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.MinimumOffTime.RemoveAttribute(GetType(XmlVisibleAttribute))
    End Sub

    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
        If prop Is ObjectToWrite.Default Then
            If ObjectToWrite.SignalType.Value = BacnetIPOutputSignalType.Digital OrElse ObjectToWrite.SignalType.Value = BacnetIPOutputSignalType.Floating Then
                ' Any nonzero value counts as active. For example, 0.5 is written as Active and
                ' reads back as 1, so fractional defaults do not survive the round trip.
                Dim defaultValue As String = If(DirectCast(ObjectToWrite.Default, GenericProperty(Of Single)).Value <> 0, "Active", "Inactive")
                ' The element is named by the property's resolved XML name under Configuration,
                ' which is the same element the output reader selects and rewrites.
                XmlTools.WriteElementValueFromPath(node, "Configuration\" & XmlAttributeResolver.GetXmlPropertyName(prop), defaultValue)
            Else
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        Else
            MyBase.WritePropertyToXmlNode(prop, node)
        End If
    End Sub

    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
        MyBase.WriteVirtualPropertiesToXmlNode(node)
        WriteModuleNumberToXmlNode(node)
        WriteTrueAndFalseTexts(node)
    End Sub

    Private Sub WriteModuleNumberToXmlNode(node As XmlNode)
        Dim moduleNumberNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber")
        moduleNumberNode.InnerText = CStr(ObjectToWrite.GetModuleNumber())
    End Sub

    Private Sub WriteTrueAndFalseTexts(node As XmlNode)
        If ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.BinaryOutput Then
            ' The inactive text is the first state and the active text is the second. Fewer than
            ' two states makes the indexing throw.
            Dim states As List(Of String) = Common.EnumStatesHelper.GetBinaryStatesFromFormat(DirectCast(ObjectToWrite, ResourceUsageInfo).ResourceFormat, DirectCast(ObjectToWrite, ResourceUsageInfo).Project)
            XmlTools.WriteElementValueFromPath(node, "Configuration\InactiveText", states(0))
            XmlTools.WriteElementValueFromPath(node, "Configuration\ActiveText", states(1))
        End If
    End Sub
End Class
End Namespace
