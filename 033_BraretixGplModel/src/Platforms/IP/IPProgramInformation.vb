' Holds the compilation date, user and computer name of one IPProgram and writes them as the
' Compilation element of the program descriptor. The properties are plain settable fields.
' IPProgram.WriteToXml calls WriteToXml between the ExecutionEngine and Project elements.
' IPDeviceInformationHelper reads the same three child elements back from the device.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Platforms.IP
  Public Class IPProgramInformation

#Region "Private Members"
    Private m_Program As IPProgram
    Private m_CompilationDate As Date
    Private m_CompilationUser As String
    Private m_CompilationComputerName As String
#End Region

#Region "Public Properties"
    Public ReadOnly Property Program As IPProgram
      Get
        Return m_Program
      End Get
    End Property
    Public Property CompilationDate As Date
      Get
        Return m_CompilationDate
      End Get
      Set(value As Date)
        m_CompilationDate = value
      End Set
    End Property
    Public Property CompilationUser As String
      Get
        Return m_CompilationUser
      End Get
      Set(value As String)
        m_CompilationUser = value
      End Set
    End Property
    Public Property CompilationComputerName As String
      Get
        Return m_CompilationComputerName
      End Get
      Set(value As String)
        m_CompilationComputerName = value
      End Set
    End Property
#End Region

#Region "Constructor"
    Public Sub New(program As IPProgram)
      m_Program = program
    End Sub
#End Region

#Region "Serialization"
    Public Sub WriteToXml(writer As XmlWriter)
      writer.WriteStartElement("Compilation")
      ' The round-trip "O" format keeps full precision and the date kind, so the helper's
      ' invariant-culture Date.Parse gets the same value back. If the date was never set, the
      ' default Date value is written.
      XmlTools.WriteValueAsElement("Date", writer, m_CompilationDate.ToString("O"))
      XmlTools.WriteValueAsElement("User", writer, m_CompilationUser)
      XmlTools.WriteValueAsElement("ComputerName", writer, m_CompilationComputerName)
      writer.WriteEndElement()
    End Sub
#End Region ' Serialization

  End Class
End Namespace
