' List of pole descriptions built from the Pole children of a Poles node, in document order. One
' bad Pole element throws, and no collection is returned.
Imports System
Imports System.Collections.Generic
Imports System.Xml

Namespace Model.Configuration.IP.NLight
   Public Class NLightDevicePoleInfoCollection
      Inherits List(Of NLightDevicePoleInfo)

      Public Shared Function ReadFromXmlNode(node As XmlNode) As NLightDevicePoleInfoCollection

         Dim collection As New NLightDevicePoleInfoCollection

         For Each poleNode As XmlNode In node.SelectNodes("Pole")
            Dim poleInfo As NLightDevicePoleInfo = NLightDevicePoleInfo.ReadFromXmlNode(poleNode)
            collection.Add(poleInfo)
         Next poleNode

         Return collection
      End Function

   End Class
End Namespace
