' Holds the saved look and the per-series and per-axis settings of a trend log, and moves them
' between a TrendLogManager and XML files. LoadFrom snapshots the manager into flat properties and
' two config lists. LoadTo pushes them back, matching items by name when every manager name is
' found and by position otherwise. SaveXml and ReadXml keep one Group element per group name under
' a Configuration root, and a group is found only when its recorded series and axis counts equal
' the current list sizes, so the lists must be filled by LoadFrom before reading. Colors are
' written either as a known-color number or as an ARGB integer.
Imports System.Xml

Namespace Graphics.TrendLog
    Public Class TrendLogConfig

        Public Const DefaultBlackBackFirstSeriesColor As Integer = 113
        Public Const DefaultBlackBackSecondSeriesColor As Integer = 127
        Public Const DefaultBlackBackThirdSeriesColor As Integer = 151
        Public Const DefaultBlackBackFourthSeriesColor As Integer = 78
        Public Const DefaultBlackBackAxisColor As Integer = 79

        Public Const DefaultWhiteBackFirstSeriesColor As Integer = 113
        Public Const DefaultWhiteBackSecondSeriesColor As Integer = 43
        Public Const DefaultWhiteBackThirdSeriesColor As Integer = 156
        Public Const DefaultWhiteBackFourthSeriesColor As Integer = 78
        Public Const DefaultWhiteBackAxisColor As Integer = 52

        Public Const DefaultLineWeight As Integer = 3
        Public Const DefaultLineStyle As SeriesLineStyle = SeriesLineStyle.Line
        Public Const DefaultLinePattern As SeriesLinePattern = SeriesLinePattern.Solid
        Public Const DefaultPointPattern As SeriesPointPattern = SeriesPointPattern.Circle
        Public Const DefaultDrawSeriesPoint As Boolean = False
        Public Const DefaultShowLegend As Boolean = True
        Public Const DefaultShowMultipleAxis As Boolean = False
        Public Const DefaultAutoRange As Boolean = False

        Public Const DefaultMaximumCount As Integer = 10000

        ''' <summary>
        ''' Both lists are created once and exposed read-only. Loading clears and refills them in
        ''' place, so a caller holding a list sees the new contents.
        ''' </summary>
        Private m_SeriesConfig As List(Of SeriesConfig) = New List(Of SeriesConfig)
        Public ReadOnly Property SeriesConfigs As List(Of SeriesConfig)
            Get
                Return m_SeriesConfig
            End Get
        End Property
        Private m_AxisConfig As List(Of AxisConfig) = New List(Of AxisConfig)
        Public ReadOnly Property AxisConfigs As List(Of AxisConfig)
            Get
                Return m_AxisConfig
            End Get
        End Property

        Public Property BackColor As Color
        Public Property MouseRectangleColor As Color
        Public Property BackLineColor As Color
        Public Property DrawSeriesPoint As Boolean
        Public Property ShowLegend As Boolean
        Public Property ShowMultipleHorizontalAxis As Boolean
        Public Property ShowMultipleVeticalAxis As Boolean
        Public Property ShowDynamicScrollBar As Boolean
        Public Property AutoRange As Boolean
        Public Property AutoAlignAxis As Boolean
        ''' <summary>
        ''' Starts at DefaultMaximumCount, so a config built with the empty constructor has a usable
        ''' limit while every other property keeps its type default.
        ''' </summary>
        Public Property MaximumCount As Integer = DefaultMaximumCount


        Public Sub New()
        End Sub
        ''' <summary>
        ''' LoadFrom must run before ReadXml because it sizes the series and axis lists from the
        ''' manager, and those counts are what the group lookup in the file matches on. If no
        ''' matching group exists, the snapshot of the manager stays as the result.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal value As TrendLogManager)
            LoadFrom(value)
            ReadXml(fileName, value.GroupName)
        End Sub

        Public Sub New(ByVal value As TrendLogManager)
            LoadFrom(value)
        End Sub

        Protected Sub ReadXml(ByVal fileName As String, ByVal groupName As String)

            ' A missing name, a missing file or no matching group all return quietly, leaving
            ' every property as LoadFrom set it.
            If String.IsNullOrEmpty(fileName) Then
                Return
            End If

            If Not IO.File.Exists(fileName) Then
                Return
            End If


            Dim xmlDoc As New XmlDocument
            ' Clearing the resolver keeps the load from fetching external DTDs or entities
            ' referenced by the file.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(fileName)

            Dim setRoot As XmlElement = GetConfigNodeForReading(xmlDoc, groupName)
            If setRoot Is Nothing Then
                Return
            End If

            BackColor = ReadColorFromXml(setRoot, "backColor")
            BackLineColor = ReadColorFromXml(setRoot, "backLineColor")
            MouseRectangleColor = ReadColorFromXml(setRoot, "mouseRectangleColor")
            ' Each flag compares its lower-cased attribute text with "true", so "True" or "TRUE"
            ' reads as set and any other text reads as unset. An absent attribute takes the
            ' default given in the call.
            ShowLegend = Braretix.[Shared].Xml.XmlTools.GetAttributeValue("showLegend", setRoot, "true").ToLower().Equals("true")
            DrawSeriesPoint = Braretix.[Shared].Xml.XmlTools.GetAttributeValue("drawSeriesPoint", setRoot, "true").ToLower().Equals("true")
            ShowMultipleHorizontalAxis = Braretix.[Shared].Xml.XmlTools.GetAttributeValue("showMultipleHorizontalAxis", setRoot, "false").ToLower().Equals("true")
            ShowMultipleVeticalAxis = Braretix.[Shared].Xml.XmlTools.GetAttributeValue("showMultipleVeticalAxis", setRoot, "false").ToLower().Equals("true")
            ShowDynamicScrollBar = Braretix.[Shared].Xml.XmlTools.GetAttributeValue("showDynamicScrollBar", setRoot, "true").ToLower().Equals("true")
            AutoRange = Braretix.[Shared].Xml.XmlTools.GetAttributeValue("autoRange", setRoot, "true").ToLower().Equals("true")
            AutoAlignAxis = Braretix.[Shared].Xml.XmlTools.GetAttributeValue("autoAlignAxis", setRoot, "true").ToLower().Equals("true")
            ' An absent maximumCount falls back to 10000, and CInt throws on text that is not a
            ' number.
            MaximumCount = CInt(Braretix.[Shared].Xml.XmlTools.GetAttributeValue("maximumCount", setRoot, DefaultMaximumCount))

            ' The lists are replaced by the file's entries in document order, which is the order
            ' LoadTo uses when it falls back to matching by position.
            SeriesConfigs.Clear()
            For Each seriesEle As XmlElement In setRoot.SelectNodes("SeriesConfigs/Series")
                Dim temp As New SeriesConfig(seriesEle)
                SeriesConfigs.Add(temp)
            Next

            AxisConfigs.Clear()
            For Each axisEle As XmlElement In setRoot.SelectNodes("AxisConfigs/Axis")
                Dim temp As New AxisConfig(axisEle)
                AxisConfigs.Add(temp)
            Next

        End Sub

        Protected Sub WriteXml(ByVal doc As XmlDocument, ByVal root As XmlElement, ByVal groupName As String)

            ' The group element comes back new and empty apart from its identifying attributes, so
            ' every value below is written fresh rather than merged into old content.
            Dim groupNode As XmlElement = GetConfigNodeForWriting(doc, root, groupName)

            WriteColorToXml(groupNode, Me.BackColor, "backColor")
            WriteColorToXml(groupNode, Me.BackLineColor, "backLineColor")
            WriteColorToXml(groupNode, Me.MouseRectangleColor, "mouseRectangleColor")

            groupNode.SetAttribute("showLegend", CStr(IIf(Me.ShowLegend, "true", "false")))
            groupNode.SetAttribute("drawSeriesPoint", CStr(IIf(Me.DrawSeriesPoint, "true", "false")))
            groupNode.SetAttribute("showMultipleHorizontalAxis", CStr(IIf(Me.ShowMultipleHorizontalAxis, "true", "false")))
            groupNode.SetAttribute("showMultipleVeticalAxis", CStr(IIf(Me.ShowMultipleVeticalAxis, "true", "false")))
            groupNode.SetAttribute("showDynamicScrollBar", CStr(IIf(Me.ShowDynamicScrollBar, "true", "false")))
            groupNode.SetAttribute("autoRange", CStr(IIf(Me.AutoRange, "true", "false")))
            groupNode.SetAttribute("autoAlignAxis", CStr(IIf(Me.AutoAlignAxis, "true", "false")))
            groupNode.SetAttribute("maximumCount", CStr(Me.MaximumCount))

            ' Because the group was just created, this lookup finds nothing and the container is
            ' made here. That also leaves seriesNodes empty for each item's WriteXml.
            Dim seriesParentNode As XmlElement = groupNode.SelectSingleNode("SeriesConfigs")
            If seriesParentNode Is Nothing Then
                seriesParentNode = doc.CreateElement("SeriesConfigs")
                groupNode.AppendChild(seriesParentNode)
            End If

            Dim seriesNodes As XmlNodeList = seriesParentNode.SelectNodes("Series")
            For Each item As SeriesConfig In Me.SeriesConfigs
                item.WriteXml(doc, seriesParentNode, seriesNodes)
            Next

            Dim axisParentNode As XmlElement = groupNode.SelectSingleNode("AxisConfigs")
            If axisParentNode Is Nothing Then
                axisParentNode = doc.CreateElement("AxisConfigs")
                groupNode.AppendChild(axisParentNode)
            End If
            Dim axisNodes As XmlNodeList = seriesParentNode.SelectNodes("Axis")
            For Each item As AxisConfig In Me.AxisConfigs
                item.WriteXml(doc, axisParentNode, axisNodes)
            Next

        End Sub
        ''' <summary>
        ''' The old group with the same name and matching shape is removed before a new one is
        ''' appended at the end of the root, so saving twice under one name leaves a single entry.
        ''' The counts written here are what GetConfigNodeForReading later filters on.
        ''' </summary>
        Private Function GetConfigNodeForWriting(ByVal doc As XmlDocument, ByVal root As XmlElement, ByVal groupName As String) As XmlElement

            'Always remove the configuration node matching with the group name
            Dim matchedNode As XmlElement = GetConfigNodeForReading(doc, groupName)
            If matchedNode IsNot Nothing Then
                root.RemoveChild(matchedNode)
            End If

            'Create a new node
            Dim groupNode As XmlElement = doc.CreateElement("Group")
            groupNode.SetAttribute("name", groupName)
            groupNode.SetAttribute("seriesCount", CStr(Me.SeriesConfigs.Count))
            groupNode.SetAttribute("axisCount", CStr(Me.AxisConfigs.Count))
            root.AppendChild(groupNode)

            Return groupNode
        End Function
        Private Function GetConfigNodeForReading(ByVal doc As XmlDocument, ByVal groupName As String) As XmlElement
            ' For example, with 2 series and 3 axes the query is //Group[@seriesCount = '2' and
            ' @axisCount = '3'], searched across the whole document. A group saved with a
            ' different number of series or axes is never a candidate.
            Dim query As String = String.Format("//Group[@seriesCount = '{0}' and @axisCount = '{1}']", Me.SeriesConfigs.Count, Me.AxisConfigs.Count)
            Dim results As XmlNodeList = doc.SelectNodes(query)

            Dim matchedNode As XmlElement = Nothing

            If results Is Nothing OrElse results.Count = 0 Then
                Return matchedNode
            End If

            ' The name is compared here rather than in the query, so a name holding a quote still
            ' matches. Among the candidates with that name, the first in document order whose
            ' series and axis names all occur in the current lists wins.
            For Each nodeFromQuery As XmlElement In results
                ' If(groupName, String.Empty) lets a null group name match a group whose name
                ' attribute is empty.
                If nodeFromQuery.HasAttribute("name") AndAlso String.Equals(nodeFromQuery.GetAttribute("name"), If(groupName, String.Empty), StringComparison.Ordinal) AndAlso _
                    (IsNameCompatible(Of SeriesConfig)(nodeFromQuery.SelectNodes("SeriesConfigs/Series"), Me.SeriesConfigs)) AndAlso _
                    IsNameCompatible(Of AxisConfig)(nodeFromQuery.SelectNodes("AxisConfigs/Axis"), Me.AxisConfigs) Then
                    matchedNode = nodeFromQuery
                    Exit For
                End If
            Next

            Return matchedNode

        End Function

        ''' <summary>
        ''' Groups already in the file are kept, and only the group for this name and shape is
        ''' replaced. The whole document is then written back over the file.
        ''' </summary>
        Public Sub SaveXml(ByVal fileName As String, ByVal groupName As String)
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            If IO.File.Exists(fileName) Then
                doc.Load(fileName)
            Else
                ' A new file starts with a single Configuration root, which WriteXml then receives
                ' as the parent of the groups.
                doc.AppendChild(doc.CreateElement("Configuration"))
            End If

            WriteXml(doc, doc.SelectSingleNode("Configuration"), groupName)

            doc.Save(fileName)
        End Sub

        ''' <summary>
        ''' Every property and both lists are overwritten from the manager. Axes are taken as
        ''' vertical and horizontal together, in the order GetAxisInfos returns them, and the
        ''' positional fallback in LoadTo relies on that order.
        ''' </summary>
        Public Sub LoadFrom(ByVal value As TrendLogManager)
            Me.BackColor = value.BackColor
            Me.BackLineColor = value.BackLineColor
            Me.MouseRectangleColor = value.MouseMoveColor
            Me.ShowMultipleHorizontalAxis = value.MultipleHorizontalAxisPaint
            Me.ShowMultipleVeticalAxis = value.MultipleVerticalAxisPaint
            Me.ShowDynamicScrollBar = value.DynamicScrollBarDrawing
            Me.AutoRange = value.AutoRange
            Me.AutoAlignAxis = value.AutoAlignAxis
            Me.ShowLegend = value.LegendOn
            Me.DrawSeriesPoint = value.DrawSeriesPoint
            Me.MaximumCount = CInt(value.MaximumCount)

            Me.SeriesConfigs.Clear()
            For Each series As Series In value.Series
                Me.SeriesConfigs.Add(New SeriesConfig(series))
            Next

            Me.AxisConfigs.Clear()
            For Each axisinfo As AxisInfo In value.GetAxisInfos(TrendLogManager.AxisList.Vertical Or TrendLogManager.AxisList.Horizontal)
                Me.AxisConfigs.Add(New AxisConfig(axisinfo))
            Next
        End Sub

        Public Sub LoadTo(ByVal value As TrendLogManager)
            value.BackColor = Me.BackColor
            value.BackLineColor = Me.BackLineColor
            value.MouseMoveColor = Me.MouseRectangleColor
            value.MultipleHorizontalAxisPaint = Me.ShowMultipleHorizontalAxis
            value.MultipleVerticalAxisPaint = Me.ShowMultipleVeticalAxis
            value.DynamicScrollBarDrawing = Me.ShowDynamicScrollBar
            value.AutoRange = Me.AutoRange
            value.LegendOn = Me.ShowLegend
            value.DrawSeriesPoint = Me.DrawSeriesPoint
            value.AutoAlignAxis = Me.AutoAlignAxis
            value.MaximumCount = Me.MaximumCount

            ' When every manager series name exists in the config, each series gets the config of
            ' that name, so a changed order does no harm. Otherwise configs are applied by index
            ' up to the shorter list. Example: 3 series against 2 configs with a mismatched name
            ' copies configs 0 and 1 onto series 0 and 1 and leaves series 2 untouched.
            If IsSeriesNameCompatible(value) = True Then
                For Each dic As Series In value.Series
                    ' The compatibility check above guarantees a match here. With duplicate names,
                    ' the first config of that name is used.
                    Dim temp As SeriesConfig = GetConfigByName(Of SeriesConfig)(dic.Name, Me.SeriesConfigs)
                    temp.LoadTo(dic)
                Next
            Else
                For i As Integer = 0 To Math.Min(value.Series.Count, SeriesConfigs.Count) - 1
                    SeriesConfigs(i).LoadTo(value.Series(i))
                Next
            End If

            ' The axis list is fetched with the same flags as in LoadFrom, so positions line up
            ' with how the configs were captured.
            Dim axisList As List(Of AxisInfo) = value.GetAxisInfos(TrendLogManager.AxisList.Vertical Or TrendLogManager.AxisList.Horizontal)
            If IsAxisNameCompatible(value, axisList) Then
                For Each axisInfo As AxisInfo In axisList
                    Dim temp As AxisConfig = GetConfigByName(Of AxisConfig)(axisInfo.Name, Me.AxisConfigs)
                    temp.LoadTo(axisInfo)
                Next
            Else
                For i As Integer = 0 To Math.Min(axisList.Count, AxisConfigs.Count) - 1
                    AxisConfigs(i).LoadTo(axisList(i))
                Next
            End If

        End Sub

        'return true if the names in all of the series in TrendLogManager is contained in the SeriesConfigs in SeriesConfigs list. 
        Private Function IsSeriesNameCompatible(ByVal value As TrendLogManager) As Boolean
            ' An empty series collection counts as compatible, so the by-name path runs and
            ' changes nothing.
            For Each dic As Series In value.Series
                If ContainsName(Of SeriesConfig)(dic.Name, Me.SeriesConfigs) = False Then
                    Return False
                End If
            Next

            Return True
        End Function
        'return true if the names in all of the given axis items are contained in the AxisConfigs list. 
        Private Function IsAxisNameCompatible(ByVal value As TrendLogManager, ByVal items As List(Of AxisInfo)) As Boolean
            For Each axis As AxisInfo In items
                If ContainsName(Of AxisConfig)(axis.Name, Me.AxisConfigs) = False Then
                    Return False
                End If
            Next

            Return True
        End Function
        'return true if the names in all of the list items in xmllist are contained in the items; 
        Private Function IsNameCompatible(Of T As ObjectConfigBase)(ByVal xmllist As XmlNodeList, ByVal items As List(Of T)) As Boolean
            ' Only the XML side is checked against the list, so extra entries in the list do not
            ' matter. An element without a name attribute is checked as an empty name.
            For Each ele As XmlElement In xmllist
                If ContainsName(Of T)(ele.GetAttribute("name"), items) = False Then
                    Return False
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' Returns True when every name in items1 is found in items2. The check runs one way only,
        ''' so items2 may hold names items1 lacks, and an empty items1 yields True.
        ''' </summary>
        Private Function IsNameCompatible(Of T As ObjectConfigBase)(ByVal items1 As List(Of T), ByVal items2 As List(Of T)) As Boolean
            For Each item As ObjectConfigBase In items1
                If ContainsName(Of T)(item.Name, items2) = False Then
                    Return False
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' Names match through String.Equals, so the comparison is case-sensitive and
        ''' culture-independent, and the first hit ends the scan.
        ''' </summary>
        Private Function ContainsName(Of T As ObjectConfigBase)(ByVal name As String, ByVal items As List(Of T)) As Boolean
            For Each value As ObjectConfigBase In items
                If value.Name.Equals(name) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns Nothing when no name matches. LoadTo calls it only after a compatibility check
        ''' has confirmed the name exists.
        ''' </summary>
        Private Function GetConfigByName(Of T As ObjectConfigBase)(ByVal name As String, ByVal items As List(Of T)) As T
            For Each value As T In items
                If value.Name.Equals(name) Then
                    Return value
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Indexes 0 to 3 map to fixed colors, and only indexes 1 and 2 differ between black and
        ''' other backgrounds. Any other index, including a negative one, returns defaultColor.
        ''' </summary>
        Public Shared Function GetDefaultSeriesColor(ByVal index As Integer, ByVal isBackColorBlack As Boolean, ByVal defaultColor As Color) As Color

            If isBackColorBlack Then
                Select Case index
                    Case 0
                        Return Color.FromKnownColor(KnownColor.MediumSeaGreen)
                    Case 1
                        Return Color.FromKnownColor(KnownColor.Orange)
                    Case 2
                        Return Color.FromKnownColor(KnownColor.SkyBlue)
                    Case 3
                        Return Color.FromKnownColor(KnownColor.Gray)
                    Case Else
                        Return defaultColor
                End Select
            End If

            Select Case index
                Case 0
                    Return Color.FromKnownColor(KnownColor.MediumSeaGreen)
                Case 1
                    Return Color.FromKnownColor(KnownColor.Chocolate)
                Case 2
                    Return Color.FromKnownColor(KnownColor.SteelBlue)
                Case 3
                    Return Color.FromKnownColor(KnownColor.Gray)
                Case Else
                    Return defaultColor
            End Select

        End Function

        ''' <summary>
        ''' A color whose Name is a member of LiveColorSet is stored as its KnownColor number plus a
        ''' companion nameIsKnownColor flag. Every other color is stored as a signed ARGB integer,
        ''' so opaque red becomes -65536.
        ''' </summary>
        Public Shared Sub WriteColorToXml(ByVal writer As XmlWriter, ByVal color As Color, ByVal name As String)
            If Tools.Manager.IsEnumMemberName(Of LiveColorSet)(color.Name) Then
                writer.WriteAttributeString(name, CStr(color.ToKnownColor()))
                'Record as known color
                writer.WriteAttributeString(name & "IsKnownColor", "true")
            Else
                writer.WriteAttributeString(name, CStr(color.ToArgb()))
            End If
        End Sub
        Public Shared Function ReadColorFromXml(ByVal node As XmlElement, ByVal name As String) As Color

            ' Reading mirrors the writers: the flag decides between KnownColor and ARGB, and the
            ' stored number is parsed with CInt in both cases, so -65536 comes back as opaque red.
            If Braretix.[Shared].Xml.XmlTools.GetAttributeValue(name & "IsKnownColor", node, "false").ToLower().Equals("true") Then
                'Known Color
                Return Color.FromKnownColor(CType(CInt(Braretix.[Shared].Xml.XmlTools.GetAttributeValue(name, node)), KnownColor))
            Else
                Return Color.FromArgb(CInt(Braretix.[Shared].Xml.XmlTools.GetAttributeValue(name, node)))
            End If

        End Function
        ''' <summary>
        ''' Uses the same encoding as the XmlWriter overload but sets attributes on an existing
        ''' element. WriteXml uses this overload.
        ''' </summary>
        Public Shared Sub WriteColorToXml(ByVal node As XmlElement, ByVal color As Color, ByVal name As String)
            If Tools.Manager.IsEnumMemberName(Of LiveColorSet)(color.Name) Then
                node.SetAttribute(name, CStr(color.ToKnownColor()))
                'Record as known color
                node.SetAttribute(name & "IsKnownColor", "true")
            Else
                node.SetAttribute(name, CStr(color.ToArgb()))
            End If
        End Sub

    End Class
End Namespace
