' Loads an embedded XML resource that lists M-Bus units and turns it into a list of unit
' descriptors. The collection constructor reads the manifest resource bytes, decodes them to text,
' parses them into an XmlDocument and builds one MBusPointUnitInfo per "MBusUnits/Unit" element.
' Each descriptor takes its engineering unit from the engineeringUnit attribute. Only when an
' additionalInfoType attribute is present does it also take a group name and the value and name
' pairs of its AdditionalInfo children. Nothing is caught, so any parse failure escapes the
' collection constructor.
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Public Class MBusPointUnitInfo

    Private m_EngineeringUnitId As EngineeringUnits

    Private m_AdditionalInfoGroupName As String
    ''' <summary>
    ''' Created with the instance, so AdditionalInfoMembers is an empty list, not Nothing, for units
    ''' without additionalInfoType.
    ''' </summary>
    Private m_AdditionalInfoMembers As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)

    Public ReadOnly Property EngineeringUnitId() As EngineeringUnits
        Get
            Return m_EngineeringUnitId
        End Get
    End Property

    Public ReadOnly Property EngineeringUnit() As Unit
        Get
            Return UnitsManager.GetUnit(EngineeringUnitId)
        End Get
    End Property

    ''' <summary>
    ''' An additionalInfoType attribute with an empty value gives False here, although its
    ''' AdditionalInfo children were still read into the member list.
    ''' </summary>
    Public ReadOnly Property HasAdditionalInfo() As Boolean
        Get
            Return Not String.IsNullOrEmpty(m_AdditionalInfoGroupName)
        End Get
    End Property

    Public ReadOnly Property AdditionalInfoGroupName() As String
        Get
            Return m_AdditionalInfoGroupName
        End Get
    End Property

    Public ReadOnly Property AdditionalInfoMembers() As List(Of PropertyEnumMember)
        Get
            Return m_AdditionalInfoMembers
        End Get
    End Property

    Public Sub New(ByVal node As XmlNode)

        Dim unitIdAttribute = node.SelectSingleNode("@engineeringUnit")
        ' engineeringUnit must be present and an integer; otherwise SelectSingleNode yields
        ' Nothing or Integer.Parse throws, and the exception leaves the constructor.
        m_EngineeringUnitId = CType(Integer.Parse(unitIdAttribute.Value), EngineeringUnits)

        Dim additionalInfoTypeAttribute = node.SelectSingleNode("@additionalInfoType")

        ' Read additional info members as group
        If additionalInfoTypeAttribute IsNot Nothing Then
            m_AdditionalInfoGroupName = additionalInfoTypeAttribute.Value
            For Each addInfoNode As XmlNode In node.SelectNodes("AdditionalInfo")
                m_AdditionalInfoMembers.Add(
                    New PropertyEnumMember(
                        Integer.Parse(addInfoNode.SelectSingleNode("@value").Value),
                        addInfoNode.SelectSingleNode("@name").Value))
            Next
        End If
    End Sub
End Class

Public Class MBusPointUnitInfoCollection
    Inherits List(Of MBusPointUnitInfo)

    Public Sub New()

        Dim xmlContent As String
        Using stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.MBusPointUnit.xml")
            Dim data = New Byte(stream.Length - 1) {}

            stream.Read(data, 0, data.Length)

            ' Decoded as ASCII, so any byte above 127 becomes '?'.
            xmlContent = Encoding.ASCII.GetString(data)

        End Using

        Dim document = New XmlDocument()
        document.LoadXml(xmlContent)

        LoadUnitsFromDocument(document)

    End Sub

    Private Sub LoadUnitsFromDocument(ByVal document As XmlDocument)

        ' Only Unit elements directly under the MBusUnits root are read, in document order, and
        ' one failing unit aborts the whole collection constructor.
        For Each node As XmlNode In document.SelectNodes("MBusUnits/Unit")
            Add(New MBusPointUnitInfo(node))
        Next

    End Sub

End Class
