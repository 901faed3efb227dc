' Supplies the device file that holds a program's compiled byte code. The compilation output must
' be a StackBasedOutput. Its ByteCode array is copied into a new memory stream and paired with a
' path. That path comes from the file component matched to this object, with the program instance
' id filled in. Each call builds exactly one new entry.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Project

Namespace Platforms.IP
  <ResourceConfigurationInfo("ProgramCode")>
  Public Class IPProgramOutput
    Implements IDeviceFileEntryProvider

#Region "Privates members"
    Private m_ProgramInstanceId As Integer
    Private m_Platform As Platforms.IP.IPPlatform
    Private m_Output As CompilationOutput

#End Region

#Region "Constructor"
    Public Sub New(programInstanceId As Integer, platform As IPPlatform, output As CompilationOutput)
      m_ProgramInstanceId = programInstanceId
      m_Platform = platform
      m_Output = output
    End Sub
#End Region

#Region "IDeviceFileEntryProvider"
    Public Function ProvideDeviceFileEntriesToWrite() As Collections.Generic.List(Of IDeviceFileEntry) Implements IDeviceFileEntryProvider.ProvideDeviceFileEntriesToWrite
      ' DirectCast throws InvalidCastException if the output is any other kind of
      ' CompilationOutput.
      Dim bytes As Byte() = DirectCast(m_Output, StackBasedOutput).ByteCode
      Dim parameters As New Dictionary(Of DeviceFileComponentFormatParameter, String)()
      parameters.Add(DeviceFileComponentFormatParameter.ProgramInstance, CStr(m_ProgramInstanceId))
      Dim path As String = DeviceFileComponent.FormatParameters(IPDeviceFileEntryWriter.GetDeviceFileComponentFromObject(m_Platform, Me).FilePath, parameters)

      Dim ms As New System.IO.MemoryStream()
      ms.Write(bytes, 0, bytes.Length)

      Return New Collections.Generic.List(Of IDeviceFileEntry) From
      {
        New DeviceFileEntry(path, ms)
      }
    End Function
#End Region

  End Class


End Namespace
