' Fills in the execution-engine part of the program descriptor when the compiled program is a
' binary image; the rest of the descriptor is written by IPProgram. It writes the engine type,
' then the path of the binary file, then the compiled code size, then a CRC32 of the byte code
' collected during compilation. The compilation output is passed in at construction and is
' read-only after that.
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Project
Imports System.Xml
Imports Braretix.Shared.Xml
Imports System.IO
Imports System.Text.UTF8Encoding
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Shared.Encryption
Imports System.Security.Cryptography
Imports Braretix.Shared.Tools

Namespace Platforms.IP
  <ResourceConfigurationInfo("Program")>
  Public Class GfxBinaryStackBasedProgram
    Inherits IPProgram

#Region "Private Members"
    Private m_CompilationOutput As IPOutput
#End Region

#Region "Public Properties"
    Public ReadOnly Property CompilationOutput As IPOutput
      Get
        Return m_CompilationOutput
      End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(programInstanceId As Integer, platform As IPPlatform, project As Project, compilationOutput As IPOutput)

      MyBase.New(programInstanceId, platform, project)

      m_CompilationOutput = compilationOutput
    End Sub
#End Region 'Constructor

#Region "Serialization"
    Protected Overrides Sub WriteExecutionEngineParameters(writer As XmlWriter)
      writer.WriteAttributeString("type", "GfxBinaryStackBased")

      ' The binary path comes from the descriptor path with only the extension swapped, so a
      ' descriptor at dir/prog.xml yields dir/prog.bin.
      XmlTools.WriteValueAsElement("BinaryCodeFilePath", writer, Path.ChangeExtension(GetFilePath(), ".bin"))
      XmlTools.WriteValueAsElement("BinaryCodeLength", writer, CompilationOutput.GetCompiledCodeSize().ToString())
      Using crc As New CRC32()
        crc.OutputEndianness = Endianness.BigEndian
        ' The CRC bytes are produced in big-endian order before BinaryConverter turns them into
        ' the unsigned value. That value is written as a decimal string.
        Dim checksum As UInteger = BinaryConverter.ToUInt32(crc.ComputeHash(CompilationOutput.ByteCodeDuringCompilation.ToArray()))
        XmlTools.WriteValueAsElement("BinaryCodeCRC", writer, checksum.ToString())
      End Using

    End Sub
#End Region ' Serialization

  End Class
End Namespace
