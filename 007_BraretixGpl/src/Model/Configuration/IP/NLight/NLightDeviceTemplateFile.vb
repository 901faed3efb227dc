Imports System
Imports System.Linq
Imports System.Xml


Namespace Model.Configuration.IP.NLight

   ''' <summary>
   ''' Ties one template path to the base XML file logic. The root element is NLightDeviceTemplate.
   ''' </summary>
   Public Class NLightDeviceTemplateFile
      Inherits TemplateXmlFile

      Protected Overrides ReadOnly Property TemplateRootNodeName As String
         Get
            Return "NLightDeviceTemplate"
         End Get
      End Property

      ''' <summary>
      ''' Creates a new instance of the <see cref="NLightDeviceTemplateFile"/> class.
      ''' </summary>
      Public Sub New(templatePath As String)
         MyBase.New(templatePath)
      End Sub

      ''' <summary>
      ''' Loads from disk the template specified by the <see cref="TemplateXmlFile.Filename"/> property.
      ''' </summary>
      Public Overrides Function Load() As TemplateInfo
         Dim node As XmlNode = MyBase.LoadNode(Me.Filename)
         Return NLightDeviceTemplateInfo.ReadFromXmlNode(node)
      End Function

      ''' <summary>
      ''' Saves to disk the Configuration Resources managed by this template.
      ''' </summary>
      Public Overrides Sub Save(info As TemplateInfo)
         ' Any other TemplateInfo type throws InvalidCastException.
         Dim modelInfo As NLightDeviceTemplateInfo = DirectCast(info, NLightDeviceTemplateInfo)
         Dim doc As XmlDocument = MyBase.LoadDocument(Me.Filename)

         'replace the content of the node
         Dim node As XmlNode = doc.SelectSingleNode(Me.TemplateRootNodeName)
         ' RemoveAll drops both attributes and child elements, so the saved content comes only
         ' from modelInfo and no stale features or poles remain.
         node.RemoveAll()

         modelInfo.SaveToNode(node)
         Me.SaveDocument(doc)
      End Sub

   End Class

End Namespace
