' Loads a table of unit mappings once, from an embedded XML resource or from an XML file, and
' answers unit lookups by LON format name or by string id. Every lookup first calls LoadMappings,
' which reads the source chosen by FileSource and then sets _Loaded. After that the in-memory list
' is used for the rest of the process. Each Map element becomes either a format-name mapping or a
' string-id mapping. The GetUnit overloads build a probe mapping of the matching kind and return
' the unit of the first stored mapping whose Equals accepts it.
Imports System.Xml
Imports System.IO
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data.Units
Imports System.Reflection

Namespace Lon


    Public Class LonUnitMappingManager

        ''' <summary>
        ''' File name used for the ApplicationDirectory source; the UnitsSubDirectory case builds
        ''' its own relative path instead of using this constant.
        ''' </summary>
        Public Const MappingFileName As String = "LonUnitMapping.xml"

        ''' <summary>
        ''' FileSource and FileCustomPath are read only by the first LoadMappings call, so they must
        ''' be set before any lookup to take effect.
        ''' </summary>
        Private Shared _FileSource As UnitsFileSource = UnitsFileSource.EmbeddedResource
        Private Shared _FileCustomPath As String = String.Empty

        ''' <summary>
        ''' Filled by LoadMappingXml, which only ever appends; _Loaded marks that a load has
        ''' completed.
        ''' </summary>
        Private Shared _Mappings As New List(Of LonUnitMapping)
        Private Shared _Loaded As Boolean

        Public Shared Property FileSource As UnitsFileSource
            Get
                Return _FileSource
            End Get
            Set(value As UnitsFileSource)
                _FileSource = value
            End Set
        End Property

        Public Shared Property FileCustomPath As String
            Get
                Return _FileCustomPath
            End Get
            Set(value As String)
                _FileCustomPath = value
            End Set
        End Property

        ''' <summary>
        ''' Reading this property triggers the one-time load, so callers always see a populated list
        ''' unless loading failed.
        ''' </summary>
        Friend Shared ReadOnly Property Mappings As List(Of LonUnitMapping)
            Get
                LoadMappings()
                Return _Mappings
            End Get
        End Property

        Private Sub New()
            ' Static discarded class
        End Sub

        Private Shared Sub LoadMappings()
            ' Once loaded, later calls return at once. _Loaded is set only after the chosen loader
            ' returns, so an exception leaves it False and the next call tries to load again.
            If _Loaded Then Exit Sub
            Select Case _FileSource
                Case UnitsFileSource.EmbeddedResource
                    LoadMappingsFromEmbeddedResource()
                Case UnitsFileSource.ApplicationDirectory
                    LoadMappingFile(Path.Combine(My.Application.Info.DirectoryPath, MappingFileName))
                Case UnitsFileSource.UnitsSubDirectory
                    LoadMappingFile(Path.Combine(My.Application.Info.DirectoryPath, "Units\LonUnitMapping.xml"))
                Case UnitsFileSource.CustomPath
                    LoadMappingFile(_FileCustomPath)
                ' Any other enum value falls back to the embedded resource.
                Case Else
                    LoadMappingsFromEmbeddedResource()
            End Select
            _Loaded = True
        End Sub

        Private Shared Sub LoadMappingsFromEmbeddedResource()
            Dim resourceName As String = "Braretix.Network.Data.LonUnitMapping.xml"

            Dim mapping As String
            ' Reads the whole manifest resource into a buffer sized from the stream length and
            ' decodes it as ASCII text before parsing.
            Using s As IO.Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName)
                Dim b As Byte() = New Byte(CInt(s.Length - 1)) {}
                s.Read(b, 0, b.Length)
                mapping = Text.Encoding.ASCII.GetString(b)
            End Using
            LoadMappingXml(mapping)
        End Sub

        Private Shared Sub LoadMappingFile(filePath As String)
            ' A missing file quietly falls back to the embedded resource; errors from reading or
            ' parsing an existing file propagate to the caller.
            If Not IO.File.Exists(filePath) Then
                LoadMappingsFromEmbeddedResource()
                Exit Sub
            End If
            LoadMappingXml(IO.File.ReadAllText(filePath))
        End Sub

        Private Shared Sub LoadMappingXml(xml As String)
            Dim xmlDoc As New XmlDocument
            ' With no resolver, external resources referenced by the XML are not fetched while
            ' parsing.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(xml)
            Dim alternateString As String
            Dim mapNodes As XmlNodeList = xmlDoc.SelectNodes("/UnitMappings/child::Map")
            Dim pid As String
            Dim scope As Drf.FileScope
            Dim stringId As Integer
            Dim unitId As EngineeringUnits
            ' Missing attributes default to scope 0, stringId 0, unitId 0 and the empty program
            ' id. A non-empty formatName makes a format-name mapping; otherwise a string-id
            ' mapping is made. For example, Map stringId="12" unitId="5" with no formatName
            ' becomes a string-id mapping for id 12.
            For Each mapNode As XmlNode In mapNodes
                scope = CType(XmlTools.GetAttributeValue("scope", mapNode, 0), Drf.FileScope)
                pid = XmlTools.GetAttributeValue("programId", mapNode, ProgramIdInfo.Empty.ProgramId)
                stringId = CInt(XmlTools.GetAttributeValue("stringId", mapNode, 0))
                alternateString = XmlTools.GetAttributeValue("formatName", mapNode, Nothing)
                unitId = CType(XmlTools.GetAttributeValue("unitId", mapNode, 0), EngineeringUnits)
                If Not String.IsNullOrEmpty(alternateString) Then
                    _Mappings.Add(New LonFormatNameUnitMapping(alternateString, UnitsManager.GetUnit(unitId), scope, New ProgramIdInfo(pid)))
                Else
                    _Mappings.Add(New LonStringIdUnitMapping(stringId, UnitsManager.GetUnit(unitId), scope, New ProgramIdInfo(pid)))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing for a Nothing format. It takes language index, scope and program id from
        ''' ConversionInfo when present. It tries the format name first and falls back to the
        ''' string-id lookup.
        ''' </summary>
        Public Shared Function GetUnit(format As TypeFormatInfo) As Unit
            LoadMappings()
            If format Is Nothing Then Return Nothing
            Dim langIndex As Integer
            Dim tmpUnit As Unit
            Dim p As ProgramIdInfo = ProgramIdInfo.Empty
            Dim scope As Drf.FileScope
            If format.ConversionInfo IsNot Nothing Then
                langIndex = format.ConversionInfo.LanguageIndex
                scope = format.ConversionInfo.LanguageScope
                p = format.ConversionInfo.ProgramId
            End If
            ' The type root node is used only when no positive index came from ConversionInfo, and
            ' then it replaces the scope and program id as well. With neither source, the index
            ' stays 0 and the scope keeps the enum's default value.
            If langIndex <= 0 AndAlso format.TypeRootNode IsNot Nothing Then
                langIndex = format.TypeRootNode.NodeInfo.LangUnitIndex
                scope = CType(format.TypeRootNode.NodeInfo.LangUnitScope, Drf.FileScope)
                p = format.TypeRootNode.NodeInfo.ProgramId
            End If
            tmpUnit = Nothing
            If Not String.IsNullOrEmpty(format.FormatName) Then
                tmpUnit = GetUnit(format.FormatName, scope, p)
            End If
            If tmpUnit Is Nothing Then
                tmpUnit = GetUnit(langIndex, scope, p)
            End If
            Return tmpUnit
        End Function

        ''' <summary>
        ''' Shorthand for a lookup in the Standard scope with the empty program id.
        ''' </summary>
        Public Shared Function GetUnit(stringId As Integer) As Unit
            LoadMappings()
            Return GetUnit(stringId, Drf.FileScope.Standard, ProgramIdInfo.Empty)
        End Function

        Public Shared Function GetUnit(stringId As Integer, scope As Drf.FileScope, programId As ProgramIdInfo) As Unit
            LoadMappings()
            ' The probe carries no unit; the loop returns the first stored mapping that compares
            ' equal to it, so list order decides between duplicates, and Nothing is returned when
            ' none match.
            Dim sidMapping As New LonStringIdUnitMapping(stringId, Nothing, scope, programId)
            For Each m As LonUnitMapping In _Mappings
                If m.Equals(sidMapping) Then
                    Return m.Unit
                End If
            Next
            Return Nothing
        End Function

        Public Shared Function GetUnit(formatName As String) As Unit
            LoadMappings()
            Return GetUnit(formatName, Drf.FileScope.Standard, ProgramIdInfo.Empty)
        End Function
        ''' <summary>
        ''' Same linear first-match search as the string-id overload, using a format-name probe
        ''' instead.
        ''' </summary>
        Public Shared Function GetUnit(formatName As String, scope As Drf.FileScope, programId As ProgramIdInfo) As Unit
            LoadMappings()
            Dim fnMapping As LonFormatNameUnitMapping
            fnMapping = New LonFormatNameUnitMapping(formatName, Nothing, scope, programId)
            For Each m As LonUnitMapping In _Mappings
                If m.Equals(fnMapping) Then
                    Return m.Unit
                End If
            Next
            Return Nothing
        End Function

    End Class


End Namespace
