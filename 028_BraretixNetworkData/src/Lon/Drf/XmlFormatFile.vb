Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Lon.Drf
    ''' <summary>
    ''' Wrapper for a XML DRF format contained in a Xml DRF catalog.
    ''' </summary>
    ''' <remarks></remarks>
    Class XmlFormatFile
        Inherits FormatFile

#Region "Construction"

        ''' <summary>
        ''' Creates a new instance of <see cref="XmlFormatFile"/>.
        ''' </summary>
        ''' <param name="filePath"></param>
        ''' <param name="fileScope"></param>
        ''' <param name="programId"></param>
        ''' <param name="owner"></param>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As XmlCatalog, node As XmlNode)
            MyBase.New(filePath, fileScope, programId, owner)


            Dim buffer As New System.Text.StringBuilder

            Dim format As String
            Dim name As String

            ' Each Format element becomes one line "name: spec;", e.g. name "temp" with spec
            ' "#0.0" gives "temp: #0.0;". With no Format elements the text stays empty.
            For Each formatNode As XmlNode In node.SelectNodes("Formats/Format")
                name = XmlTools.GetAttributeValue("name", formatNode)
                format = XmlTools.GetAttributeValue("spec", formatNode)
                buffer.AppendLine(String.Format("{0}: {1};", name, format))
            Next
            ' The text is complete once the constructor ends, so LoadTextFile has nothing left to
            ' load.
            Text = buffer.ToString()
        End Sub

#End Region
        ''' <summary>
        ''' Load the text file.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub LoadTextFile()
        End Sub

    End Class
End Namespace
