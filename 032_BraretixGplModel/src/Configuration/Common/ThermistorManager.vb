' Loads all thermistor definitions once, in the shared constructor on first use of the class, into
' a shared list. GeThermistor searches that list linearly by ID and returns the first match or
' Nothing. Any exception is logged and ends the load, keeping the thermistors parsed before it.
Imports System.Xml
Imports Braretix.Gpl.Info
Imports Braretix.Shared.Runtime
Imports System.IO
Imports Braretix.Shared.Xml

Namespace Configuration.Common
  Public NotInheritable Class ThermistorManager
    Public Shared ReadOnly Property Thermistors As List(Of ThermistorInfo)
    Public Shared ReadOnly Property FileVersion As Version

    Shared Sub New()
      _Thermistors = New List(Of ThermistorInfo)()
      ReadThermistorsDefinition(GeneralSettings.ThermistorsFilePath)
    End Sub

    Private Sub New()
    End Sub

    Private Shared Sub ReadThermistorsDefinition(filePath As String)
      Try
        ' A missing file is not logged: the list stays empty and FileVersion stays Nothing.
        If Not File.Exists(filePath) Then Return
        Dim xmlDoc As XmlDocument = New XmlDocument()
        xmlDoc.[Load](filePath)
        ' Version needs two to four numeric parts, so a fileVersion like "1" throws and no
        ' thermistors are loaded.
        _FileVersion = New Version(XmlTools.GetAttributeValue("fileVersion", xmlDoc.SelectSingleNode("Thermistors"), "0.0.0"))

        Dim xmlNodes As XmlNodeList = xmlDoc.SelectNodes("/Thermistors/Thermistor")
        For Each thermistorNode As XmlNode In xmlNodes
          _Thermistors.Add(New ThermistorInfo(thermistorNode))
        Next
      Catch ex As Exception
        ErrorManager.LogError(ex)
      End Try
    End Sub

    Public Shared Function GeThermistor(id As Integer) As ThermistorInfo
      For Each thermistor In _Thermistors
        If thermistor.ID = id Then Return thermistor
      Next
      Return Nothing
    End Function

  End Class
End Namespace
