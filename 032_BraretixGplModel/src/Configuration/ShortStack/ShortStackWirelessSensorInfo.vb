' Builds one wireless sensor definition from a WirelessSensor XML element. It reads the name, the
' equipment profile text, that profile packed into an integer, the Input children, and the
' UserProperty and SystemProperty children. Inputs are parsed first so that a property's repeat
' attribute can flag the input it names. Two shared functions convert a profile between
' dash-separated hex text and the integer form.
Imports System.Text
Imports Braretix.Shared

Namespace Configuration.ShortStack
Public Class ShortStackWirelessSensorInfo

#Region "Properties"

    Public ReadOnly Property Group() As ShortStackWirelessSensorGroupInfo

    Public ReadOnly Property WirelessSensorProperties() As New List(Of ShortStackWirelessSensorPropertyInfo)

    Public ReadOnly Property WirelessSensorInputs() As New List(Of ShortStackWirelessSensorInputInfo)

    Public ReadOnly Property EquipmentProfile() As String

    Public ReadOnly Property EquipmentProfileValue() As Integer

    Public ReadOnly Property Name() As String

#End Region

#Region "Constructors"

    '''<summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal group As ShortStackWirelessSensorGroupInfo, ByVal node As System.Xml.XmlNode)
        Me.Group = group
        Name = Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
        ' A missing eep attribute gives "00-00-00", whose three bytes are all zero, so the packed
        ' value is 0.
        EquipmentProfile = Xml.XmlTools.GetAttributeValue("eep", node, "00-00-00")
        EquipmentProfileValue = GetEquipmentProfileValue(EquipmentProfile)
        For Each inputNode As System.Xml.XmlNode In node.SelectNodes("Input")
            WirelessSensorInputs.Add(New ShortStackWirelessSensorInputInfo(inputNode))
        Next
        ' This loop runs after the inputs are loaded because the repeat lookup searches them.
        For Each propertyNode As System.Xml.XmlNode In node.SelectNodes("UserProperty|SystemProperty")
            Dim wsPropertyInfo As New ShortStackWirelessSensorPropertyInfo(propertyNode)
            If Not String.IsNullOrEmpty(wsPropertyInfo.RepeatNode) Then
                'Find the repeated input
                For Each inputInfo As ShortStackWirelessSensorInputInfo In WirelessSensorInputs
                    ' Names match ignoring case, and only the first match is flagged. A repeat
                    ' value naming no input changes nothing, but the property is still added.
                    If String.Equals(inputInfo.Name, wsPropertyInfo.RepeatNode, StringComparison.InvariantCultureIgnoreCase) Then
                        inputInfo.IsRepeated = True
                        Exit For
                    End If
                Next
            End If
            WirelessSensorProperties.Add(wsPropertyInfo)
        Next
    End Sub

#End Region

#Region "Shared Functions"

    Public Shared Function GetEquipmentProfileValue(ByVal value As String) As Integer
        ' Expects at least three hex groups such as "A5-02-05". Fewer groups throw, extra groups
        ' are ignored, and a non-hex group makes Convert.ToByte throw.
        Dim bytes As String() = value.Split(New Char() {"-"c})
        Dim valueBytes As Byte() = New Byte(3) {}
        valueBytes(0) = Convert.ToByte(bytes(0), 16)
        valueBytes(1) = Convert.ToByte(bytes(1), 16)
        valueBytes(2) = Convert.ToByte(bytes(2), 16)
        ' The fourth byte is always zero, so only the three profile bytes reach BinaryConverter.
        valueBytes(3) = &H0
        Return Tools.BinaryConverter.ToInt32(valueBytes)
    End Function

    Public Shared Function GetEquipmentProfile(ByVal value As Integer) As String
        Dim bytes As Byte() = Tools.BinaryConverter.GetBytes(value)
        ' Formats the first three bytes as two-digit uppercase hex, so bytes A5, 02 and 05 give
        ' "A5-02-05". The fourth byte is dropped.
        Return String.Format("{0:X2}-{1:X2}-{2:X2}", bytes(0), bytes(1), bytes(2))
    End Function

#End Region

End Class
End Namespace
