' Writes a SmartSenseCommonResource to XML. After the base IP resource output, it adds a
' "Configuration" element holding the standard image sets followed by the imported compilation
' data. The base writer calls WriteVirtualPropertiesToXmlNode, and the override below sets the
' order.
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Info
Imports Braretix.Shared.Components
Imports Braretix.Shared.Properties
Imports RALNEZO.Gpl.UI.IP.Utility
Namespace Configuration.IP.SmartSense

Public Class SmartSenseCommonResourceXmlWriter
    Inherits IPResourceXmlWriter

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overloads Property ObjectToWrite() As SmartSenseCommonResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, SmartSenseCommonResource)
        End Get
        Set(ByVal value As SmartSenseCommonResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
        Return GetType(SmartSenseCommonResource).IsAssignableFrom(objectType)
    End Function

#End Region

#Region " IPResourceXmlWriter Overrides "

    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As System.Xml.XmlNode)
        MyBase.WriteVirtualPropertiesToXmlNode(node)

        ' Image sets are written before the compilation data. So under "Configuration", the
        ' StandardImageSets child comes ahead of the imported fragments.
        WriteStandardImageSetsToXmlNode(node)
        WriteCompilationResultToXmlNode(node)
    End Sub

    Private Sub WriteCompilationResultToXmlNode(node As System.Xml.XmlNode)
        ' Each of the four compilation data values is parsed as XML and appended under this
        ' element in a fixed order: custom images, languages, enumerations, then values.
        Dim parentNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration")

        ' Write configuration data
        XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationCustomImagesData.Value, parentNode)
        XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationLanguagesData.Value, parentNode)
        XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationEnumerationsData.Value, parentNode)
        XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationValuesData.Value, parentNode)
    End Sub

    Private Sub WriteStandardImageSetsToXmlNode(node As System.Xml.XmlNode)
        Dim normalizedNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration/StandardImageSets")

        Dim imageSet As SmartSenseImageSet
        ' The sets come from the shared SmartSenseStandardImageSetsManager, not from the resource
        ' being written. So every resource writes the same list, each set as a child of
        ' StandardImageSets.
        For Each imageSet In SmartSenseStandardImageSetsManager.ImageSets
            ObjectXmlHelper.WriteToXmlNode(imageSet, normalizedNode)
        Next
    End Sub

#End Region
End Class


End Namespace
