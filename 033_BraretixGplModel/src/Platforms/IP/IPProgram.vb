' Abstract base for the program object of an IP device; it saves its descriptor as an XML device
' file. ProvideDeviceFileEntriesToWrite writes the XML into a memory stream and pairs it with the
' path from GetFilePath. WriteToXml sets the element order: Configuration, ExecutionEngine,
' Compilation (written by IPProgramInformation), then Project. Subclasses supply the
' ExecutionEngine content. The IPProgramInformation created in the constructor holds compilation
' details that callers set before the descriptor is written.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP
Imports System.Xml
Imports Braretix.Gpl.Model.Project
Imports System.IO
Imports Braretix.Shared.Xml

Namespace Platforms.IP
  <ResourceConfigurationInfo("Program")>
  Public MustInherit Class IPProgram
    Implements IDeviceFileEntryProvider

#Region "Private Members"
    Private m_Platform As IPPlatform
    Private m_Project As Project
    Private m_ProgramInstanceId As Integer
    ''' <summary>
    ''' Created in the constructor with a reference back to this program, so it is never Nothing.
    ''' </summary>
    Private m_ProgramInformation As IPProgramInformation
#End Region ' Private Members

#Region "Public Properties"
    Public ReadOnly Property Platform As IPPlatform
      Get
        Return m_Platform
      End Get
    End Property
    Public ReadOnly Property Project As Project
      Get
        Return m_Project
      End Get
    End Property
    Public ReadOnly Property ProgramInstanceId As Integer
      Get
        Return m_ProgramInstanceId
      End Get
    End Property
    Public ReadOnly Property ProgramInformation As IPProgramInformation
      Get
        Return m_ProgramInformation
      End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(programInstanceId As Integer, platform As IPPlatform, project As Project)

      m_Platform = platform
      m_Project = project
      m_ProgramInstanceId = programInstanceId
      m_ProgramInformation = New IPProgramInformation(Me)

    End Sub
#End Region 'Constructor

#Region "IDeviceFileEntryProvider"
    Public Function ProvideDeviceFileEntriesToWrite() As Collections.Generic.List(Of IDeviceFileEntry) Implements IDeviceFileEntryProvider.ProvideDeviceFileEntriesToWrite
      ' WriteToXmlStream leaves this stream open, so the device file entry can still read the XML
      ' after the writer is disposed.
      Dim ms As New MemoryStream()
      WriteToXmlStream(ms)

      Return New List(Of IDeviceFileEntry) From
      {
        New DeviceFileEntry(GetFilePath(), ms)
      }
    End Function
#End Region

#Region "Serialization"
    Protected Overridable Sub WriteToXmlStream(stream As System.IO.Stream)

      Dim settings As New XmlWriterSettings()
      settings.Encoding = System.Text.Encoding.UTF8
      settings.Indent = True
      settings.IndentChars = "  "
      ' Without this setting, disposing the writer would also close the MemoryStream that is
      ' handed to DeviceFileEntry.
      settings.CloseOutput = False

      Using writer As XmlWriter = XmlWriter.Create(stream, settings)
        WriteToXml(writer)
        writer.Flush()
      End Using
    End Sub
    ''' <summary>
    ''' IPDeviceInformationHelper later reads Program/Compilation back from the device, so the root
    ''' name and the child names written here must stay in step with that reader.
    ''' </summary>
    Protected Overridable Sub WriteToXml(writer As XmlWriter)
      writer.WriteStartElement("Program")
      writer.WriteStartElement("Configuration")
      WriteConfigurationToXml(writer)
      writer.WriteEndElement()
      writer.WriteStartElement("ExecutionEngine")
      WriteExecutionEngineParameters(writer)
      writer.WriteEndElement()
      ProgramInformation.WriteToXml(writer)
      writer.WriteStartElement("Project")
      WriteProjectInformationToXml(writer)
      writer.WriteEndElement()
      writer.WriteEndElement()
    End Sub
    Protected Overridable Sub WriteConfigurationToXml(writer As XmlWriter)
      XmlTools.WriteValueAsElement("ResourceType", writer, "Program")
      XmlTools.WriteValueAsElement("ResourceNumber", writer, ProgramInstanceId)
      ' For example, instance 3 gives "Program,3".
      XmlTools.WriteValueAsElement("ObjectIdentifier", writer, String.Format("Program,{0}", ProgramInstanceId))
      XmlTools.WriteValueAsElement("ObjectName", writer, "MainProgram")
      XmlTools.WriteValueAsElement("Description", writer, Project.Description)
    End Sub
    Private Sub WriteProjectInformationToXml(writer As XmlWriter)
      writer.WriteElementString("Name", Project.Name)
      writer.WriteElementString("Identifier", Project.Identifier)
      writer.WriteElementString("Version", Project.Version)
    End Sub
    ''' <summary>
    ''' Runs inside the ExecutionEngine element, which is already open. Following XmlWriter rules,
    ''' any attributes must be written before the first child element.
    ''' </summary>
    Protected MustOverride Sub WriteExecutionEngineParameters(writer As XmlWriter)
#End Region ' Serialization

#Region "File Management"
    ''' <summary>
    ''' Looks up the device file component that matches this object and fills its path pattern with
    ''' the program instance id. GfxBinaryStackBasedProgram reuses this path to derive the .bin file
    ''' name.
    ''' </summary>
    Public Function GetFilePath() As String
      Dim parameters As New Dictionary(Of Platforms.Common.DeviceTemplates.DeviceFileComponentFormatParameter, String)
      parameters.Add(Platforms.Common.DeviceTemplates.DeviceFileComponentFormatParameter.ProgramInstance, Me.ProgramInstanceId)
      Return Platforms.Common.DeviceTemplates.DeviceFileComponent.FormatParameters(IPDeviceFileEntryWriter.GetDeviceFileComponentFromObject(Me.Platform, Me).FilePath, parameters)
    End Function
#End Region

  End Class

End Namespace
