' Reads a thermistor definition from XML. ThermistorInfo takes an id, a name, a degrees label from
' its Entries child, the Entries/Entry points in document order and a comma-separated requirements
' list. ThermistorEntryInfo holds one x/y point of that table.
Imports System.Xml
Imports Braretix.Shared.Xml
Imports System.Globalization

Namespace Configuration.Common
  Public Class ThermistorEntryInfo

#Region "Constructors"

    Public Sub New(node As XmlNode)
      ' Invariant culture makes the decimal separator a dot whatever the machine's locale; a
      ' missing attribute gives 0 and unparsable text throws.
      m_XValue = Double.Parse(XmlTools.GetAttributeValue("x", node, 0), CultureInfo.InvariantCulture)
      m_YValue = Double.Parse(XmlTools.GetAttributeValue("y", node, 0), CultureInfo.InvariantCulture)
    End Sub

    Private m_XValue As Double
    Private m_YValue As Double

#End Region

#Region "Properties"


    ''' <summary>
    ''' Gets the x value.
    ''' </summary>
    ''' <value>
    ''' The x value.
    ''' </value>
    Public ReadOnly Property XValue As Double
      Get
        Return m_XValue
      End Get
    End Property

    ''' <summary>
    ''' Gets the y value.
    ''' </summary>
    ''' <value>
    ''' The y value.
    ''' </value>
    Public ReadOnly Property YValue As Double
      Get
        Return m_YValue
      End Get
    End Property

#End Region

  End Class


  Public Class ThermistorInfo

#Region "Constructors"

    Public Sub New(node As XmlNode)
      m_Id = XmlTools.GetAttributeValue("id", node, 0)
      m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
      ' Degrees is an attribute of the Entries child element, not of the thermistor node itself.
      m_Degrees = XmlTools.GetAttributeValue("degrees", node.SelectSingleNode("Entries"), String.Empty)
      For Each nodeEntry As XmlNode In node.SelectNodes("Entries/Entry")
        m_Entries.Add(New ThermistorEntryInfo(nodeEntry))
      Next

      ' Empty pieces are dropped but not trimmed: "a,,b" gives a and b, "a, b" gives a and " b",
      ' and a missing attribute gives an empty list.
      For Each requirement In XmlTools.GetAttributeValue("requirements", node, String.Empty).Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
        m_Requirements.Add(requirement)
      Next
    End Sub

    ''' <summary>
    ''' Both lists are created at declaration, so the constructor can add to them and they are never
    ''' Nothing.
    ''' </summary>
    Private m_Entries As List(Of ThermistorEntryInfo) = New List(Of ThermistorEntryInfo)()

    Private m_Id As Integer
    Private m_Name As String
    Private m_Degrees As String

    Private m_Requirements As List(Of String) = New List(Of String)()

#End Region

#Region "Properties"


    Public ReadOnly Property Entries As List(Of ThermistorEntryInfo)
      Get
        Return m_Entries
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return m_Name
      End Get
    End Property

    Public ReadOnly Property Degrees As String
      Get
        Return m_Degrees
      End Get
    End Property

    Public ReadOnly Property ID As Integer
      Get
        Return m_Id
      End Get
    End Property

    Public ReadOnly Property Requirements As List(Of String)
      Get
        Return m_Requirements
      End Get
    End Property

#End Region

  End Class
End Namespace
