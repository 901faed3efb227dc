' One feature entry of an nLight template, identified by an NLightFeature value and linked to the
' template object that owns it. In XML it is a Feature element whose id attribute holds the enum
' name. ReadFromXmlNode parses that name, and SaveToNode writes it back.
Imports System
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Attributes
Imports Braretix.Shared.Xml


Namespace Model.Configuration.IP.NLight
   Public Class NLightFeatureInfo
      Inherits TemplateInfo

      Private m_Id As NLightFeature
      ''' <summary>
      ''' Holds whichever object was passed to SetOwner: a device template or a pole. It stays
      ''' Nothing until SetOwner runs.
      ''' </summary>
      Private m_Owner As Object

      Public ReadOnly Property Id As NLightFeature
         Get
            Return m_Id
         End Get
      End Property

      Public ReadOnly Property Owner As Object
         Get
            Return m_Owner
         End Get
      End Property

      Public Sub New(id As NLightFeature)
         m_Id = id
      End Sub

      Public Sub SetOwner(owner As Object)
         m_Owner = owner
      End Sub

      Public Sub SaveToNode(featuresNode As XmlNode)

         Dim featureName As String = [Enum].GetName(GetType(NLightFeature), Me.Id)

         ' A Feature element with the same id is reused, so saving two entries for the same
         ' feature writes a single element.
         Dim featureNode As XmlNode = featuresNode.SelectSingleNode(String.Format("Feature[@id=""{0}""]", featureName))
         If (featureNode Is Nothing) Then
            featureNode = XmlTools.AppendElement(featuresNode, "Feature")
            XmlTools.SetAttributeValue("id", featureNode, featureName)
         End If

      End Sub

      Public Shared Function ReadFromXmlNode(node As XmlNode) As NLightFeatureInfo

         Dim featureId As String = XmlTools.GetAttributeValue("id", node, String.Empty)

         Dim nlightFeature As NLightFeature
         ' Enum.TryParse matches names case-sensitively and also accepts numeric strings; a
         ' missing id reads as an empty string and fails.
         If [Enum].TryParse(featureId, nlightFeature) Then
            Return New NLightFeatureInfo(nlightFeature)
         Else
            Throw New NLightTemplateInvalidFeatureException(String.Format("Invalid nLight feature: '{0}'", featureId))
         End If

      End Function

   End Class
End Namespace
