' List of template features parsed from the Feature children of a Features node, in document
' order. An unrecognized id throws and stops the whole read.
Imports System
Imports System.Collections.Generic
Imports System.Xml

Namespace Model.Configuration.IP.NLight
   Public Class NLightFeatureInfoCollection
      Inherits List(Of NLightFeatureInfo)

      Public Shared Function ReadFromXmlNode(node As XmlNode) As NLightFeatureInfoCollection
         Dim collection As New NLightFeatureInfoCollection

         For Each objNode As XmlNode In node.SelectNodes("Feature")
            Dim featureInfo As NLightFeatureInfo = NLightFeatureInfo.ReadFromXmlNode(objNode)
            collection.Add(featureInfo)
         Next objNode

         Return collection
      End Function

   End Class
End Namespace
