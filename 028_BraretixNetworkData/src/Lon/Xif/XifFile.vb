' Loads the text of a XIF interface file into a header model plus lists of LonMark objects,
' message tags, network variables and configuration properties, and saves it back as XML or XIF.
' Loading runs in a fixed order: line endings and comments are normalized, then the first ten
' lines fill HeaderLines. Next, one regular expression built from the sections actually present
' splits the rest into named groups, and each group is parsed by its Add method. Finally, the
' default byte blocks are sliced onto properties and everything is linked to its owner. Many
' properties read or write numbered header fields directly, so HeaderLines must exist before they
' are used.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared
Imports Braretix.Network.Data.Lon

Namespace Lon.Xif
    Partial Public Class XifFile
        Private Const HeadLineFieldSeparator As String = " "
        Private m_ProgramId As ProgramIdInfo
        ''' <summary>
        ''' Holds the raw header lines; ReadHeader fills slots 0 to 9.
        ''' </summary>
        Private m_Lines(10) As String
        Private m_Name As String
        Private m_NetworkVariablesCount As Integer
        ''' <summary>
        ''' Set when the instance is created, not read from the file.
        ''' </summary>
        Private m_CreationDate As DateTime = DateTime.Now
        Private m_Version As String
        ''' <summary>
        ''' Kept until AddConfigProperties reads the first field of a template section.
        ''' </summary>
        Private m_ConfigurationFormatVersion As String = "1.1"
        ''' <summary>
        ''' Starts as version 0.0 and is replaced only when the object section begins with a
        ''' '&amp;major.minor' prefix.
        ''' </summary>
        Private m_GuidelinesVersion As New Version
        Private m_DeviceConfigurationProperties As New List(Of ConfigurationProperty)
        Private m_NetworkVariables As New List(Of NetworkVariable)
        Private m_LonMarkObjects As New List(Of LonMarkObject)
        Private m_ConfigurationProperties As New List(Of ConfigurationProperty)
        Private m_SelfDocumentation As String = String.Empty
        Private m_NetworkVariableDefaultValues() As Byte
        Private m_ConfigurationPropertyDefaultValues() As Byte
        Private m_ConfigurationPropertyReadOnlyValues() As Byte
        Private m_ConfigurationPropertiesImplementedByNci As New Dictionary(Of Integer, ConfigurationProperty)
        Private m_MessageTags As New List(Of MessageTag)

        ''' <summary>
        ''' Header lines keyed by XifHeadLine; Name, ProgramId and the numeric properties below read
        ''' and write through this property.
        ''' </summary>
        Public Property HeaderLines As Lines

        Public ReadOnly Property MessageTags As List(Of MessageTag)
            Get
                Return m_MessageTags
            End Get
        End Property

        Public ReadOnly Property ConfigurationPropertiesImplementedByNci As Dictionary(Of Integer, ConfigurationProperty)
            Get
                Return m_ConfigurationPropertiesImplementedByNci
            End Get
        End Property

        Public Property ConfigurationFormatVersion As String
            Get
                Return m_ConfigurationFormatVersion
            End Get
            Friend Set(value As String)
                m_ConfigurationFormatVersion = value
            End Set
        End Property

        Public ReadOnly Property ConfigurationPropertyReadOnlyValues As Byte()
            Get
                Return m_ConfigurationPropertyReadOnlyValues
            End Get
        End Property

        Public ReadOnly Property ConfigurationPropertyDefaultValues As Byte()
            Get
                Return m_ConfigurationPropertyDefaultValues
            End Get
        End Property

        Public ReadOnly Property NetworkVariableDefaultValues As Byte()
            Get
                Return m_NetworkVariableDefaultValues
            End Get
        End Property

        Public ReadOnly Property DeviceConfigurationProperties As List(Of ConfigurationProperty)
            Get
                Return m_DeviceConfigurationProperties
            End Get
        End Property

        Public Property Version As String
            Get
                Return m_Version
            End Get
            Private Set(value As String)
                m_Version = value
            End Set
        End Property

        Public Property GuidelinesVersion() As Version
            Get
                Return m_GuidelinesVersion
            End Get
            Set(value As Version)
                m_GuidelinesVersion = value
            End Set
        End Property

        Public Property SelfDocumentation As String
            Get
                Return m_SelfDocumentation
            End Get
            Set(value As String)
                Dim index As Integer = value.IndexOf(";")
                If index >= 0 Then
                    value = value.Substring(index + 1)
                End If
                m_SelfDocumentation = value.TrimEnd(ControlChars.Cr, ControlChars.Lf)
            End Set
        End Property

        ''' <summary>
        ''' The name is also copied into the header's file-description name field, so a saved header
        ''' carries the new name.
        ''' </summary>
        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
                If Not HeaderLines Is Nothing Then HeaderLines(XifHeadLine.FileDescription).Fields(FileDescription.Name).Value = value
            End Set
        End Property

        Public ReadOnly Property CreationDate() As DateTime
            Get
                Return m_CreationDate
            End Get
        End Property

        ''' <summary>
        ''' Built on first read from the first field of the ProgramID header line with its colons
        ''' removed. When set, the value is written back to that field in the
        ''' ManufacturerDeviceClassSubclassAndModel form.
        ''' </summary>
        Public Property ProgramId() As ProgramIdInfo
            Get
                If (m_ProgramId Is Nothing) Then _
                    m_ProgramId = New ProgramIdInfo(HeaderLines(XifHeadLine.ProgramID).Fields(0).Value.replace(":", ""))
                Return m_ProgramId
            End Get
            Set(value As ProgramIdInfo)
                m_ProgramId = value
                If Not value Is Nothing AndAlso Not HeaderLines Is Nothing Then _
                    HeaderLines(XifHeadLine.ProgramID).Fields(0).Value = value.ToString(FileScope.ManufacturerDeviceClassSubclassAndModel)
            End Set
        End Property

        Public ReadOnly Property LonMarkObjects As List(Of LonMarkObject)
            Get
                Return m_LonMarkObjects
            End Get
        End Property

        Public ReadOnly Property ConfigurationProperties As List(Of ConfigurationProperty)
            Get
                Return m_ConfigurationProperties
            End Get
        End Property

        Public ReadOnly Property NetworkVariables As List(Of NetworkVariable)
            Get
                Return m_NetworkVariables
            End Get
        End Property

        ''' <summary>
        ''' Each header-backed count maps to a fixed field of one header line, and the number passed
        ''' to Value selects that field.
        ''' </summary>
        Public Property NetworkVariableAliasTableEntriesNumber() As Long
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(18)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(18) = value
            End Set
        End Property

        Public Property NetworkVariableAliasTableEntrySize() As Long
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(11)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(11) = value
            End Set
        End Property

        Public Property ApplicationType() As Long
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(15)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(15) = value
            End Set
        End Property

        ''' <summary>
        ''' Setting writes the same count into fields 3 and 22 so that both stay equal; reading uses
        ''' field 3.
        ''' </summary>
        Public Property StaticNetworkVariableDeclarationsNumber() As Long
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(3)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(3) = value
                HeaderLines(XifHeadLine.NeuronProcessor).Value(22) = value
            End Set
        End Property

        Public Property AddressTableEntriesNumber As Long
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(33)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(33) = value
            End Set
        End Property

        Public Property DomainNumber() As Long
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(32)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(32) = value
            End Set
        End Property

        ''' <summary>
        ''' Setting writes fields 34 and 4 together; reading uses field 34.
        ''' </summary>
        Public Property MessageTagsNumber() As Long
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(34)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(34) = value
                HeaderLines(XifHeadLine.NeuronProcessor).Value(4) = value
            End Set
        End Property


        Public Property DomainTableEntrySize() As Long
            Get
                Return HeaderLines(XifHeadLine.Transceiver).Value(7)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.Transceiver).Value(7) = value
            End Set
        End Property

        Public Property AddressTableEntrySize() As Long
            Get
                Return HeaderLines(XifHeadLine.Transceiver).Value(8)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.Transceiver).Value(8) = value
            End Set
        End Property

        Public Property NetworkVariableConfigurationTableEntrySize() As Long
            Get
                Return HeaderLines(XifHeadLine.Transceiver).Value(9)
            End Get
            Set(value As Long)
                HeaderLines(XifHeadLine.Transceiver).Value(9) = value
            End Set
        End Property

        Public Property ApplicationInputBufferSize As Integer
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(13)
            End Get
            Set(value As Integer)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(13) = value
            End Set
        End Property

        Public Property ApplicationOutputBufferSize As Integer
            Get
                Return HeaderLines(XifHeadLine.NeuronProcessor).Value(14)
            End Get
            Set(value As Integer)
                HeaderLines(XifHeadLine.NeuronProcessor).Value(14) = value
            End Set
        End Property

        ''' <summary>
        ''' Every constructor goes through this one, so HeaderLines exists even when nothing is
        ''' parsed.
        ''' </summary>
        Public Sub New()
            HeaderLines = New Lines(GetType(XifHeadLine))
        End Sub

        Public Sub New(fileName As String)
            Me.New()
            ' Line endings are normalized before parsing.
            InitializeXif(GetDosFormat(File.ReadAllText(fileName)))
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="XifFile" /> class.
        ''' </summary>
        ''' <param name="xif">The XIF.</param>
        ''' <param name="isText">if set to <c>true</c> [is text].</param>
        Public Sub New(xif As String, isText As Boolean)
            ' Unlike the file-name constructor, neither branch here runs GetDosFormat. The text
            ' must therefore already use Environment.NewLine breaks for the header split and the
            ' section searches.
            Me.New()
            InitializeXif(If(isText, xif, File.ReadAllText(xif)))
        End Sub

        ''' <summary>
        ''' Drops every CR and turns each LF into Environment.NewLine, so "a\r\nb" and "a\nb" both
        ''' become a, NewLine, b. A lone CR used as a line break simply joins its two lines.
        ''' </summary>
        Private Function GetDosFormat(value As String) As String
            Return value.Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, Environment.NewLine)
        End Function

        ''' <summary>
        ''' Parses the whole text: the header lines, then the sections matched by the pattern of
        ''' GetRegularExpressionPattern. Default values are set and entities linked last.
        ''' </summary>
        Private Sub InitializeXif(value As String)
            ' Comments are removed first so that header lines and section markers are found in
            ' clean text.
            value = RemoveCommentLines(value)
            ReadHeader(value)
            Dim m As Match = Regex.Match(value, GetRegularExpressionPattern(value))
            ' The pattern always requires a program id, so text without one fails here.
            If Not m.Success Then Throw New InvalidXifFormatException("The text is not a valid xif definition.")

            If m.Groups("FileName").Success Then Me.Name = m.Groups("FileName").Value
            If m.Groups("Version").Success Then Me.Version = m.Groups("Version").Value
            Me.ProgramId = New ProgramIdInfo(m.Groups("ProgramId").Value.Replace(":", ""))
            If m.Groups("LonMarkObjects").Success Then AddLonMarkObjects(m.Groups("LonMarkObjects").Value.Trim())
            If m.Groups("Tags").Success Then
                ' Tags are split at each "TAG " that starts the text or follows whitespace. Each
                ' non-blank piece is numbered by the count before it is added, so numbering starts
                ' at 0.
                For Each tag As String In Regex.Split(m.Groups("Tags").Value.Trim(), "(?:^|\s)TAG\s")
                    If Not String.IsNullOrEmpty(tag.Trim()) Then MessageTags.Add(New MessageTag(tag, MessageTags.Count))
                Next
            End If
            If m.Groups("NetworkVariables").Success Then AddNetworkVariables(m.Groups("NetworkVariables").Value)
            ' These calls run even when their groups did not match; an unmatched group gives an
            ' empty Value, which these methods ignore.
            AddConfigProperties(m.Groups("ConfigProperties").Value)
            AddConfigurationPropertyDefaultValues(m.Groups("ConfigPropertyDefaultValues").Value.Trim())
            AddConfigurationPropertyReadOnlyValues(m.Groups("ConfigPropertyReadOnlyValues").Value.Trim())
            If m.Groups("NetworkVariableDefaultValues").Success Then AddNetworkVariableDefaultValues(m.Groups("NetworkVariableDefaultValues").Value.Trim())
            ' Raw values are set before linking, and template defaults are set before NVVAL
            ' defaults.
            SetRawValues()
            Link()
        End Sub

        Private Sub ReadHeader(value As String)
            ' Converting Environment.NewLine to a Char keeps only its first character, so on
            ' Windows lines split at CR and Trim removes the LF left at each start. Text with
            ' fewer than ten lines throws here.
            Dim head As String() = value.Split(New Char() {Environment.NewLine})
            For i As Integer = 0 To 9
                m_Lines(i) = head(i).Trim
            Next
            ReadHeaderData()
        End Sub

        Private Sub ReadHeaderData()
            Dim index As XifHeadLine
            For Each index In [Enum].GetValues(GetType(XifHeadLine))
                ' Only header kinds with value 5 or above whose entry is a LineType are parsed
                ' from their stored line; lower kinds are skipped here.
                If Not m_Lines(index) Is Nothing AndAlso TypeOf HeaderLines(index) Is LineType AndAlso index >= 5 Then
                    HeaderLines(index).PutLine(m_Lines(index))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Maps each parameter header line kind to the enum type naming its fields; any other kind
        ''' gives Nothing.
        ''' </summary>
        Private Function GetEnumType(index As XifHeadLine) As Type
            If (index = XifHeadLine.Channel) Then
                Return GetType(ChannelParameters)
            ElseIf (index = XifHeadLine.ChannelTiming) Then
                Return GetType(ChannelTimingParameters)
            ElseIf (index = XifHeadLine.DeviceGeneral) Then
                Return GetType(DeviceGeneralParameters)
            ElseIf (index = XifHeadLine.NeuronProcessor) Then
                Return GetType(NeuronProcessorParameters)
            ElseIf (index = XifHeadLine.Transceiver) Then
                Return GetType(TransceiverParameters)
            End If
            Return Nothing
        End Function

        Private Function RemoveCommentLines(value As String) As String
            ' Two line breaks are appended so the last section also ends in the blank line that
            ' every section group in the pattern needs as its terminator.
            value = value & Environment.NewLine & Environment.NewLine
            ' Lines holding only whitespace become empty, so they count as section ends.
            value = Regex.Replace(value, Environment.NewLine & "(\s| |\t)+" & Environment.NewLine, Environment.NewLine & Environment.NewLine)
            ' "[//]{2}" matches "//". These steps remove "#//" lines and then any text from "//"
            ' to the end of its line.
            value = Regex.Replace(value, Environment.NewLine & "#[//]{2}.*" & Environment.NewLine, Environment.NewLine)
            value = Regex.Replace(value, "#[//]{2}.*" & Environment.NewLine, Environment.NewLine)
            value = Regex.Replace(value, "[//]{2}.*" & Environment.NewLine, Environment.NewLine)
            value = Regex.Replace(value, Environment.NewLine & "#" & Environment.NewLine, Environment.NewLine)
            ' A line starting with '#' is removed; its \s* also swallows any blank lines after it,
            ' leaving one line break. A '=' at the end of a line is dropped last.
            value = Regex.Replace(value, Environment.NewLine & "#.*\s*", Environment.NewLine)
            value = Regex.Replace(value, "=" & Environment.NewLine, Environment.NewLine)
            Return value
        End Function

        ''' <summary>
        ''' Builds one pattern in which a named group is added only when its section marker occurs
        ''' in the text, so a file without that section still matches. Groups appear in file order:
        ''' name and version, run date, program id, objects, tags, variables, template, values,
        ''' read-only values, NVVAL. Each section group ends at "(\r?\n){2}", that is, two line
        ''' breaks in a row.
        ''' </summary>
        Private Function GetRegularExpressionPattern(ByRef value As String) As String
            ' Groups are appended one after another and each present group must match at least
            ' once, so the sections must appear in this order for the match to succeed.
            Dim regexPattern As String = "^.*"
            Dim index As Integer
            If value.IndexOf("File: ") >= 0 Then regexPattern &= "File: (?<FileName>(.+?)\.(xif|XIF|Xif))+?"
            ' These markers use IndexOf > 0, so a marker at the very start of the text counts as
            ' absent.
            If value.IndexOf(" Version ") > 0 Then regexPattern &= ".*?(Xif|XIF|xif) Version\s*?(?<Version>\d*\.\d+)(.|\s)*?(\r?\n)"
            If value.IndexOf(" Run on ") > 0 Then regexPattern &= "(\s|.)*?Run\s*on\s*?(?<Date>(\w{3})\s*(?<Month>\w{3})\s*(?<Day>\d*)\s*(?<Hour>\d{1,2}):(?<Minute>\d{1,2}):(?<Second>\d{1,2})\s*(?<TimeZone>[A-Za-z]+)?\s*(?<Year>\d{4}))(.|\s)*?(\r?\n)"
            ' The program id is always required: eight two-digit hex pairs separated by colons.
            regexPattern &= "(\s|.)*?(?<ProgramId>(([a-fA-F0-9]{2}:){7})[a-fA-F0-9]{2})(.|\s)*?(\r?\n)"
            ' The object group is added unless "*", NewLine, "*" occurs after the start of the
            ' text.
            If value.IndexOf("*" & Environment.NewLine & "*") <= 0 Then regexPattern &= "(\s|.)*?\*(\s|\n|\r|\*)*(?<LonMarkObjects>(.|\s)+?(\r?\n){2})+?"
            index = value.IndexOf(Environment.NewLine & "TAG ")
            If index > 0 Then
                regexPattern &= "(\s|.)*?(?<Tags>\s*TAG(.|\s)+?(\r?\n){2})+?"
                ' A line break is inserted before the first VAR in the caller's text so the tag
                ' section ends with two line breaks.
                index = value.IndexOf(Environment.NewLine & "VAR ")
                If index > 0 Then value = value.Substring(0, index) & Environment.NewLine & value.Substring(index)
            End If
            index = value.IndexOf(Environment.NewLine & "VAR ")
            If index > 0 Then regexPattern &= "(\s|.)*?(?<NetworkVariables>\s*VAR(.|\s)+?(\r?\n){2})+?"
            index = value.IndexOf("FILE template 0 2")
            If index > 0 Then
                regexPattern &= "(\s|.)*?(?<ConfigProperties>\s*FILE template 0 2(.|\s)+?(\r?\n){2})+?"
                ' The same insertion is made for this marker and the ones below, but only when a
                ' blank line doesn't already precede the marker. Later IndexOf calls see the
                ' updated text.
                If Not value.Contains(Environment.NewLine & Environment.NewLine & "FILE template 0 2") Then value = value.Substring(0, index) & Environment.NewLine & value.Substring(index)
            End If
            index = value.IndexOf("FILE value 1 1")
            If index > 0 Then
                regexPattern &= "(\s|.)*?\s*FILE value\s1\s1\s*(?<ConfigPropertyDefaultValues>(.|\s)+?(\r?\n){2})+?"
                If Not value.Contains(Environment.NewLine & Environment.NewLine & "FILE value 1 1") Then value = value.Substring(0, index) & Environment.NewLine & value.Substring(index)
            End If
            index = value.IndexOf("FILE readOnly 2 1")
            If index > 0 Then
                regexPattern &= "(\s|.)*?\s*FILE readOnly\s2\s1\s*(?<ConfigPropertyReadOnlyValues>(.|\s)+?(\r?\n){2})+?"
                If Not value.Contains(Environment.NewLine & Environment.NewLine & "FILE readOnly 2 1") Then value = value.Substring(0, index) & Environment.NewLine & value.Substring(index)
            End If
            index = value.IndexOf("NVVAL")
            If index > 0 Then
                regexPattern &= "(\s|.)*?NVVAL\s*(?<NetworkVariableDefaultValues>(.|\s)+?(\r?\n){2})+?"
                If Not value.Contains(Environment.NewLine & Environment.NewLine & "NVVAL") Then value = value.Substring(0, index) & Environment.NewLine & value.Substring(index)
            End If
            Return regexPattern
        End Function

        ''' <summary>
        ''' Template defaults are assigned before NVVAL defaults.
        ''' </summary>
        Private Sub SetRawValues()
            SetConfigurationPropertyRawValues()
            SetNetworkVariableRawValues()
        End Sub

        ''' <summary>
        ''' Variables are attached to their objects and properties first, and the template
        ''' properties are attached afterwards.
        ''' </summary>
        Private Sub Link()
            LinkNetworkVariables()
            LinkConfigurationProperties()
        End Sub

        Public Sub Save(filePath As String, type As String)
            ' The type is compared case-insensitively; "txt" and any unknown type write nothing.
            Select Case type.ToLower()
                Case "xml"
                    SaveToXml(filePath)
                Case "xif"
                    Using sw As New StreamWriter(filePath)
                        sw.Write(GetXifDefinition())
                        sw.Close()
                    End Using
                Case "txt"

            End Select
        End Sub

        Friend Function GetInterfaceArray() As Byte()
            ' Joins five header lines in this fixed order with no separator and encodes them as
            ' UTF-8, so reordering the lines changes the bytes.
            Return Encoding.UTF8.GetBytes(Me.HeaderLines(XifHeadLine.DeviceGeneral).GetLine() &
                                          Me.HeaderLines(XifHeadLine.NeuronProcessor).GetLine() &
                                          Me.HeaderLines(XifHeadLine.Channel).GetLine() &
                                          Me.HeaderLines(XifHeadLine.Transceiver).GetLine() &
                                          Me.HeaderLines(XifHeadLine.ChannelTiming).GetLine())
        End Function

        ''' <summary>
        ''' Empties only the collections; header lines, name, versions and the stored default byte
        ''' blocks are kept.
        ''' </summary>
        Public Sub Clear()
            LonMarkObjects.Clear()
            MessageTags.Clear()
            NetworkVariables.Clear()
            ConfigurationProperties.Clear()
            ConfigurationPropertiesImplementedByNci.Clear()
            DeviceConfigurationProperties.Clear()
        End Sub

    End Class

End Namespace
