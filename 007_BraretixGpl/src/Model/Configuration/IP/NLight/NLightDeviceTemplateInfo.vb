' Holds an nLight device template: a model name, device-level features, and a list of poles with
' their own features. ReadFromXmlNode reads the root element's name attribute and its Features and
' Poles children into a new instance. SaveToNode writes the same shape back onto a node. Validate
' checks that the name is set and that the device or its poles define at least one feature, then
' validates each pole.
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Model.Configuration.IP.NLight

   Public Class NLightDeviceTemplateInfo
      Inherits TemplateInfo

      Private m_ModelName As String

      Private m_Features As New NLightFeatureInfoCollection
      Private m_Poles As New NLightDevicePoleInfoCollection

      Public ReadOnly Property ModelName As String
         Get
            Return m_ModelName
         End Get
      End Property

      Public ReadOnly Property Features As NLightFeatureInfoCollection
         Get
            Return m_Features
         End Get
      End Property

      Public ReadOnly Property Poles As NLightDevicePoleInfoCollection
         Get
            Return m_Poles
         End Get
      End Property

      Public Sub New(modelName As String)
         m_ModelName = modelName
      End Sub

      Public Shared Function ReadFromXmlNode(node As XmlNode) As NLightDeviceTemplateInfo

         Dim modelName As String = XmlTools.GetAttributeValue("name", node, String.Empty)
         ' A template without a non-empty name attribute cannot be read at all, so the name check
         ' in Validate matters only for instances built in code.
         If (String.IsNullOrEmpty(modelName)) Then
            Throw New NLightTemplateNoModelNameException
         End If

         Dim modelInfo As New NLightDeviceTemplateInfo(modelName)

         Dim featuresNode As XmlNode = node.SelectSingleNode("Features")
         If (featuresNode IsNot Nothing) Then
            Dim features As NLightFeatureInfoCollection = NLightFeatureInfoCollection.ReadFromXmlNode(featuresNode)

            'flag each feature with the template that owns it
            For Each feature As NLightFeatureInfo In features
               ' Device-level features are owned by the template itself; pole features get their
               ' pole as owner in NLightDevicePoleInfo.ReadFromXmlNode.
               feature.SetOwner(modelInfo)
            Next

            modelInfo.Features.AddRange(features)
         End If

         Dim polesNode As XmlNode = node.SelectSingleNode("Poles")
         If (polesNode IsNot Nothing) Then
            Dim poleInfos As NLightDevicePoleInfoCollection = NLightDevicePoleInfoCollection.ReadFromXmlNode(polesNode)
            ' Poles are optional; a template with no Poles element ends up with an empty list.
            modelInfo.Poles.AddRange(poleInfos)
         End If

         Return modelInfo
      End Function

      Public Sub SaveToNode(templateNode As XmlNode)

         ' Each call appends a new Features element, so the caller passes an emptied node, as
         ' NLightDeviceTemplateFile.Save does after RemoveAll.
         XmlTools.SetAttributeValue("name", templateNode, Me.m_ModelName)

         ' features
         Dim featuresNode As XmlNode = XmlTools.AppendElement(templateNode, "Features")
         For Each feature As NLightFeatureInfo In m_Features
            feature.SaveToNode(featuresNode)
         Next feature

         ' poles
         If (m_Poles.Count > 0) Then
            ' The Poles element is written only when poles exist, which matches the read side
            ' treating it as optional.
            Dim polesNode As XmlNode = XmlTools.AppendElement(templateNode, "Poles")
            For Each pole As NLightDevicePoleInfo In m_Poles
               pole.SaveToNode(polesNode)
            Next pole
         End If
      End Sub

      Public Overrides Sub Validate()
         If String.IsNullOrEmpty(m_ModelName) Then
            Throw New NLightTemplateNoModelNameException
         End If

         ' Features may live on poles alone: zero device-level features with one pole passes this
         ' check, and then each pole must hold at least one feature.
         If m_Features.Count = 0 AndAlso m_Poles.Count = 0 Then
            Throw New NLightTemplateNoFeatureException
         End If

         For Each pole As NLightDevicePoleInfo In m_Poles
            pole.Validate()
         Next

      End Sub

   End Class
End Namespace
