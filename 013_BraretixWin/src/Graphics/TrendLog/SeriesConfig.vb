' Holds the display settings of one trend-log series (two colors, line weight, line style, line
' pattern and point pattern) and moves them between a live Series, XML output and an XML element.
' LoadFrom and LoadTo copy the settings to and from a Series. The WriteXml overloads either stream
' a new Series element or update the matching element in an existing document. ReadXml restores
' the settings from an element using the same attribute names, with enums stored as their integer
' values.
Imports Braretix.Shared.Xml
Imports System.Xml

#Region " Series config "

Namespace Graphics.TrendLog
Public Class SeriesConfig
    Inherits ObjectConfigBase
    '
    ' Public
    '
    Public Sub New(name As String, color As KnownColor)
        MyBase.New(name)

        '
        ' Set the defaults
        '
        Me.Color = Drawing.Color.FromKnownColor(color)
        ' Points take the series color by default, so a new series draws lines and points in a
        ' single color.
        Me.PointColor = Me.Color
        Me.LineWeight = 3
        Me.LineStyle = SeriesLineStyle.Line
        Me.LinePattern = SeriesLinePattern.Solid
        Me.PointPattern = SeriesPointPattern.Circle
    End Sub
    ''' <summary>
    ''' The name is not passed to a base constructor here; LoadFrom sets it from the Series.
    ''' </summary>
    Public Sub New(value As Series)
        LoadFrom(value)
    End Sub
    Public Sub New(xmlNode As XmlElement)
        ReadXml(xmlNode)
    End Sub

    Public Property Color As Drawing.Color
    Public Property PointColor As Drawing.Color
    Public Property LineWeight As Integer
    Public Property LineStyle As SeriesLineStyle
    Public Property LinePattern As SeriesLinePattern
    Public Property PointPattern As SeriesPointPattern

    Public Sub LoadFrom(value As Series)
        Me.Name = value.Name
        Me.Color = value.Color
        Me.PointColor = value.PointColor
        Me.LineWeight = value.Thickness
        Me.LineStyle = value.LineStyle
        Me.LinePattern = value.LinePattern
        Me.PointPattern = value.PointPattern
    End Sub
    ''' <summary>
    ''' Name is not copied, so the target Series keeps its own name.
    ''' </summary>
    Public Sub LoadTo(value As Series)
        value.Color = Me.Color
        value.PointColor = Me.PointColor
        value.Thickness = Me.LineWeight
        value.LineStyle = Me.LineStyle
        value.LinePattern = Me.LinePattern
        value.PointPattern = Me.PointPattern
    End Sub

    Public Overloads Sub WriteXml(writer As XmlWriter)
        Const ENTITY_NAME As String = "Series"

        writer.WriteStartElement(ENTITY_NAME)

        writer.WriteAttributeString("name", Me.Name)

        TrendLogConfig.WriteColorToXml(writer, Me.Color, "color")
        TrendLogConfig.WriteColorToXml(writer, Me.PointColor, "pointColor")

        writer.WriteAttributeString("lineWeight", Me.LineWeight)
        writer.WriteAttributeString("linePattern", CInt(Me.LinePattern))
        writer.WriteAttributeString("lineStyle", CInt(Me.LineStyle))
        writer.WriteAttributeString("pointPattern", CInt(Me.PointPattern))

        writer.WriteEndElement()
    End Sub
    Public Overloads Sub WriteXml(doc As XmlDocument, node As XmlElement, list As XmlNodeList)
        Const ENTITY_NAME As String = "Series"
        Dim subNode As XmlElement = Nothing
        Dim ancestor As XmlElement

        ' The first element whose name matches is chosen; the match ignores case, so a series
        ' "Temp" updates an existing element named "temp".
        For Each ancestor In list
            If Me.Name.ToLower.Equals(ancestor.GetAttribute("name").ToLower) Then
                subNode = ancestor

                Exit For
            End If
        Next

        ' With no match, a new element is appended under node, so saving twice updates one element
        ' rather than adding a second.
        If subNode Is Nothing Then
            subNode = doc.CreateElement(ENTITY_NAME)
            subNode.SetAttribute("name", Me.Name)
            node.AppendChild(subNode)
        End If

        ' Only the style attributes are rewritten on a matched element; its stored name keeps its
        ' existing casing.
        TrendLogConfig.WriteColorToXml(subNode, Me.Color, "color")
        TrendLogConfig.WriteColorToXml(subNode, Me.PointColor, "pointColor")

        subNode.SetAttribute("lineWeight", Me.LineWeight)
        subNode.SetAttribute("linePattern", CInt(Me.LinePattern))
        subNode.SetAttribute("lineStyle", CInt(Me.LineStyle))
        subNode.SetAttribute("pointPattern", CInt(Me.PointPattern))
    End Sub

    '
    ' Protected
    '
    Protected Overloads Sub ReadXml(xmlNode As XmlElement)
        Me.Name = XmlTools.GetAttributeValue("name", xmlNode)

        Me.Color = TrendLogConfig.ReadColorFromXml(xmlNode, "color")
        Me.PointColor = TrendLogConfig.ReadColorFromXml(xmlNode, "pointColor")

        ' The attribute text is converted implicitly to Integer or to the enum, matching the
        ' integer values the writers store.
        Me.LineWeight = XmlTools.GetAttributeValue("lineWeight", xmlNode)
        Me.LineStyle = XmlTools.GetAttributeValue("lineStyle", xmlNode)
        Me.LinePattern = XmlTools.GetAttributeValue("linePattern", xmlNode)
        Me.PointPattern = XmlTools.GetAttributeValue("pointPattern", xmlNode)
    End Sub

End Class
End Namespace

#End Region
