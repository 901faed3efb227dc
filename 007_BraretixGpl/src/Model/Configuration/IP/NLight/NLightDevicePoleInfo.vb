' Describes one pole of an nLight device template: its number and the features it carries. In XML
' it is a Pole element with a number attribute and a Features child. ReadFromXmlNode builds the
' pole, parses its features and marks each one as owned by this pole. SaveToNode reuses an
' existing Pole element with the same number or appends a new one. Validate requires at least one
' feature.
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports Braretix.Shared.Xml


Namespace Model.Configuration.IP.NLight
   Public Class NLightDevicePoleInfo
      Inherits TemplateInfo

      Private m_Number As Integer

      Private m_Features As New NLightFeatureInfoCollection

      Public ReadOnly Property Number As Integer
         Get
            Return m_Number
         End Get
      End Property

      Public ReadOnly Property Features As NLightFeatureInfoCollection
         Get
            Return m_Features
         End Get
      End Property

      Public Sub New(number As Integer)
         m_Number = number
      End Sub

      Public Sub SaveToNode(polesNode As XmlNode)

         ' Looks for a Pole element with this number first, so saving again fills the same element
         ' instead of adding a duplicate.
         Dim poleNode As XmlNode = polesNode.SelectSingleNode(String.Format("Pole[@number={0}]", m_Number))
         If (poleNode Is Nothing) Then
            poleNode = XmlTools.AppendElement(polesNode, "Pole")
            XmlTools.SetAttributeValue("number", poleNode, Number)
         End If

         Dim featuresNode As XmlNode = poleNode.SelectSingleNode("Features")
         If (featuresNode Is Nothing) Then
            featuresNode = XmlTools.AppendElement(poleNode, "Features")
         End If

         For Each feature As NLightFeatureInfo In m_Features
            feature.SaveToNode(featuresNode)
         Next feature

      End Sub

      Public Shared Function ReadFromXmlNode(node As XmlNode) As NLightDevicePoleInfo

         Dim numberStr As String = XmlTools.GetAttributeValue("number", node, String.Empty)
         ' A missing or empty number attribute is rejected here; a non-numeric one makes
         ' Integer.Parse throw instead.
         If String.IsNullOrEmpty(numberStr) Then
            Throw New Exception("Invalid nLight pole definition. An pole number is mandatory")
         End If

         Dim poleInfo As New NLightDevicePoleInfo(Integer.Parse(numberStr))

         Dim featuresNode As XmlNode = node.SelectSingleNode("Features")
         If (featuresNode IsNot Nothing) Then
            Dim features As NLightFeatureInfoCollection = NLightFeatureInfoCollection.ReadFromXmlNode(featuresNode)

            'flag each feature with the template that owns it
            For Each feature As NLightFeatureInfo In features
               ' The owner is set to this pole, not to the device template, so each pole feature
               ' points back to its own pole.
               feature.SetOwner(poleInfo)
            Next

            poleInfo.Features.AddRange(features)
         End If

         Return poleInfo
      End Function

      Public Overrides Sub Validate()
         ' An empty pole fails validation even when the template has device-level features.
         If m_Features.Count = 0 Then
            Throw New NLightTemplatePoleNoFeatureException
         End If
      End Sub

   End Class
End Namespace
