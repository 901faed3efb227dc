' Adds XML persistence helpers for templates; subclasses still implement Load and Save. LoadNode
' returns the root element named by TemplateRootNodeName. LoadDocument falls back to a fresh
' document if loading fails. SaveDocument writes to Filename and creates the target folder first.
Imports Braretix.Shared.Xml
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq

Namespace Configuration
    Public MustInherit Class TemplateXmlFile
        Inherits TemplateFile

        Public Sub New(ByVal templatePath As String)
            MyBase.New(templatePath)
        End Sub

        Public Overrides MustOverride Function Load() As TemplateInfo

        Public Overrides MustOverride Sub [Save](ByVal info As TemplateInfo)

        Protected Overridable ReadOnly Property TemplateRootNodeName As String
            Get
                Return "Template"
            End Get
        End Property

        Protected Function LoadNode(ByVal templatePath As String) As XmlNode
            Return LoadDocument(templatePath).SelectSingleNode(TemplateRootNodeName)
        End Function

        Protected Function LoadDocument(ByVal templatePath As String) As XmlDocument
            Dim document As XmlDocument = New XmlDocument()

            ' Any load failure, such as a missing file or bad XML, is swallowed. A new document is
            ' then given an element built from TemplateRootNodeName through XmlTools.
            Try
                document.Load(templatePath)
            Catch ex As Exception
                XmlTools.CreateXmlElementFromPath(document, TemplateRootNodeName)
            End Try

            Return document
        End Function

        Protected Sub SaveDocument(ByVal document As XmlDocument)
            ' The XML is parsed again as an XElement and written with XElement.Save, which indents
            ' the output.
            Dim xElement As XElement = XElement.Parse(document.InnerXml())
            Dim templateSavePath As String = Path.GetDirectoryName(Filename)
            ' The folder is created first, so saving into a new subfolder does not fail.
            If Not Directory.Exists(templateSavePath) Then
                Directory.CreateDirectory(templateSavePath)
            End If

            xElement.Save(Filename)
        End Sub

    End Class

End Namespace
