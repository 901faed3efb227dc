' Reads and writes one network variable declaration of an interface file. The text constructor
' splits the declaration into its lines and fills the Dimension line from the header fields. It
' stores the configuration line, joins the quoted self-documentation lines and parses them through
' SetSelfDocumentationText, then reads the "typeIndex * count" line and calls SetFormat to look
' the type up. Declared properties read and write fields of m_Lines through DimensionField,
' ConfigurationFlag and SelfDocumentationField, while the other properties are plain fields.
' GetVariableDefinition writes the lines back as text, and array members delegate that to the
' declaration they were copied from.
Imports System.Text.RegularExpressions
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime

Namespace Lon.Xif

    ''' <summary>
    ''' One network variable declaration of an interface file. Its four lines (VariableLines) hold
    ''' the declared fields: "VAR name index avgRate maxRate arraySize", the configuration flags,
    ''' the self-documentation string and "typeIndex * elementCount". The properties read and
    ''' write those line fields.
    ''' </summary>
    Public Class NetworkVariable
        ''' <summary>
        ''' The lines indexed by VariableLines; every declared-field property reads and writes its
        ''' value here, so these lines, not the private fields below, are what GetVariableDefinition
        ''' writes.
        ''' </summary>
        Private m_Lines As Lines
        Private m_File As XifFile
        Private m_Format As TypeFormatInfo
        Private m_FormatName As String
        Private m_ProgrammaticName As String
        Private m_DisplayName As String
        Private m_ConfigurationProperty As ConfigurationProperty
        ''' <summary>
        ''' Created once per variable and handed out by reference through ConfigurationProperties,
        ''' so callers add to and remove from this same list.
        ''' </summary>
        Private m_ConfigurationProperties As New List(Of ConfigurationProperty)
        Private m_Table As TableNetworkVariable
        Private m_Parent As Object
        Private m_Length As Integer
        Private m_MaxLength As Integer
        Private m_RawValue As String
        Private m_Value As Object
        ''' <summary>
        ''' Standard makes GetTypeProgramId return ProgramIdInfo.Empty, so a type lookup ignores the
        ''' file's program id unless the scope is changed.
        ''' </summary>
        Private m_TypeScope As FileScope = FileScope.Standard
        Private m_TypeProgramId As String
        ''' <summary>
        ''' -1 means no "~end" range was parsed; the EndLonMarkObjectNumber getter then falls back
        ''' to LonMarkObjectNumber.
        ''' </summary>
        Private m_EndLonMarkObjectNumber As Integer = -1
        Private m_LonMarkMemberIndex As Integer = -1
        Private m_ArrayNumber As Integer = 0
        Private m_Principal As Boolean = False
        Private m_SortValue As String
        Private m_SortKey As String = "0"
        ''' <summary>
        ''' Set only by the array-member constructor; when set, GetVariableDefinition returns this
        ''' declaration's text instead of building its own.
        ''' </summary>
        Private m_DefinitionNv As NetworkVariable

#Region "Lines"

        Public ReadOnly Property Lines As Lines
            Get
                Return m_Lines
            End Get
        End Property

        ''' <summary>
        ''' Values are stored as Object in the Dimension line; the typed properties convert them
        ''' with CStr or CInt on each read.
        ''' </summary>
        Private Property DimensionField(index As VariableDimension) As Object
            Get
                Return Lines(VariableLines.Dimension)(index).Value
            End Get
            Set(value As Object)
                Lines(VariableLines.Dimension)(index).Value = value
            End Set
        End Property

        ''' <summary>
        ''' A flag is stored as the integer 1 or 0, and any nonzero value reads as True, so a parsed
        ''' "2" also counts as set.
        ''' </summary>
        Private Property ConfigurationFlag(index As VariableConfiguration) As Boolean
            Get
                Return CInt(Lines(VariableLines.Configuration)(index).Value) <> 0
            End Get
            Set(value As Boolean)
                Lines(VariableLines.Configuration)(index).Value = IIf(value, 1, 0)
            End Set
        End Property

        Private Property SelfDocumentationField(index As VariableSelfDocumentation) As Object
            Get
                Return Lines(VariableLines.SelfDocumentation)(index).Value
            End Get
            Set(value As Object)
                Lines(VariableLines.SelfDocumentation)(index).Value = value
            End Set
        End Property

#End Region

#Region "Declared fields"

        Public Property Name As String
            Get
                Return CStr(DimensionField(VariableDimension.Name))
            End Get
            Set(value As String)
                DimensionField(VariableDimension.Name) = value
            End Set
        End Property

        Public Property Index As Integer
            Get
                Return CInt(DimensionField(VariableDimension.Index))
            End Get
            Set(value As Integer)
                DimensionField(VariableDimension.Index) = value
            End Set
        End Property

        Public Property AverageRate As Integer
            Get
                Return CInt(DimensionField(VariableDimension.AverageRate))
            End Get
            Set(value As Integer)
                DimensionField(VariableDimension.AverageRate) = value
            End Set
        End Property

        Public Property MaxRate As Integer
            Get
                Return CInt(DimensionField(VariableDimension.MaxRate))
            End Get
            Set(value As Integer)
                DimensionField(VariableDimension.MaxRate) = value
            End Set
        End Property

        ''' <summary>
        ''' The declared array size; 0 for a single variable.
        ''' </summary>
        Public Property Dimension As Integer
            Get
                Return CInt(DimensionField(VariableDimension.ArraySize))
            End Get
            Set(value As Integer)
                DimensionField(VariableDimension.ArraySize) = value
            End Set
        End Property

        Public Property OfflineFlag As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.OfflineOnly)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.OfflineOnly) = value
            End Set
        End Property

        ''' <summary>
        ''' The direction field is 1 for an output, as NetworkVariableDirection.Output.
        ''' </summary>
        Public Property Direction As NetworkVariableDirection
            Get
                Return IIf(ConfigurationFlag(VariableConfiguration.Direction), NetworkVariableDirection.Output, NetworkVariableDirection.Input)
            End Get
            Set(value As NetworkVariableDirection)
                ConfigurationFlag(VariableConfiguration.Direction) = (value = NetworkVariableDirection.Output)
            End Set
        End Property

        Public Property ServiceType As VariableServiceType
            Get
                ' Convert.ToInt32 accepts both a number stored by the setter and text stored by
                ' parsing the configuration line.
                Return CType(Convert.ToInt32(Lines(VariableLines.Configuration)(VariableConfiguration.ServiceType).Value), VariableServiceType)
            End Get
            Set(value As VariableServiceType)
                Lines(VariableLines.Configuration)(VariableConfiguration.ServiceType).Value = value
            End Set
        End Property

        Public Property ServiceTypeChangeable As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.ServiceTypeChangeable)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.ServiceTypeChangeable) = value
            End Set
        End Property

        Public Property UseAuthentication As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.UseAuthentication)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.UseAuthentication) = value
            End Set
        End Property

        Public Property UseAuthenticationChangeable As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.UseAuthenticationChangeable)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.UseAuthenticationChangeable) = value
            End Set
        End Property

        Public Property UsePriority As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.UsePriority)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.UsePriority) = value
            End Set
        End Property

        Public Property UsePriorityChangeable As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.UsePriorityChangeable)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.UsePriorityChangeable) = value
            End Set
        End Property

        Public Property Polled As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.Polled)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.Polled) = value
            End Set
        End Property

        Public Property Synchronized As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.Synchronized)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.Synchronized) = value
            End Set
        End Property

        Public Property IsConfigurationProperty As Boolean
            Get
                Return ConfigurationFlag(VariableConfiguration.ConfigurationProperty)
            End Get
            Set(value As Boolean)
                ConfigurationFlag(VariableConfiguration.ConfigurationProperty) = value
            End Set
        End Property

        ''' <summary>
        ''' The configuration byte of the variable: direction, service type, authentication and
        ''' priority bits of VariableFlags.
        ''' </summary>
        Public Property Flags As VariableFlags
            Get
                ' Input starts from VariableFlags.Acknowledged and output from
                ' VariableFlags.Output; an acknowledged service adds no bit. Example: an output
                ' with Repeated service and UsePriority gives Output Or Repeated Or Priority.
                Dim result As VariableFlags = IIf(Direction = NetworkVariableDirection.Output, VariableFlags.Output, VariableFlags.Acknowledged)
                Select Case ServiceType
                    Case VariableServiceType.Repeated : result = result Or VariableFlags.Repeated
                    Case VariableServiceType.Unacknowledged : result = result Or VariableFlags.Unacknowledged
                End Select
                If UseAuthentication Then result = result Or VariableFlags.Authenticate
                If UsePriority Then result = result Or VariableFlags.Priority
                Return result
            End Get
            Set(value As VariableFlags)
                ' Unacknowledged is tested before Repeated, so a value carrying both bits gives
                ' Unacknowledged. Example: Output Or Repeated sets Direction to Output,
                ' ServiceType to Repeated, and clears both authentication and priority.
                Direction = IIf((value And VariableFlags.Output) > 0, NetworkVariableDirection.Output, NetworkVariableDirection.Input)
                If (value And VariableFlags.Unacknowledged) > 0 Then
                    ServiceType = VariableServiceType.Unacknowledged
                ElseIf (value And VariableFlags.Repeated) > 0 Then
                    ServiceType = VariableServiceType.Repeated
                Else
                    ServiceType = VariableServiceType.Acknowledged
                End If
                UseAuthentication = (value And VariableFlags.Authenticate) > 0
                UsePriority = (value And VariableFlags.Priority) > 0
            End Set
        End Property

        ''' <summary>
        ''' Index of the LonMark object the variable belongs to; -1 when it belongs to none.
        ''' </summary>
        Public Property LonMarkObjectNumber As Integer
            Get
                ' SetSelfDocumentationText first sets this to -1, and only a matching "@" text
                ' replaces it, so -1 marks a variable outside any object.
                Return CInt(SelfDocumentationField(VariableSelfDocumentation.LonMarkObjectNumber))
            End Get
            Set(value As Integer)
                SelfDocumentationField(VariableSelfDocumentation.LonMarkObjectNumber) = value
            End Set
        End Property

        ''' <summary>
        ''' Last object of an "@first~last" object range; the first object when no range was given.
        ''' </summary>
        Public Property EndLonMarkObjectNumber As Integer
            Get
                ' Example: "@2~5|3" gives 2 here and 5 from EndLonMarkObjectNumber, while "@2|3"
                ' gives 2 for both.
                Return IIf(m_EndLonMarkObjectNumber < 0, LonMarkObjectNumber, m_EndLonMarkObjectNumber)
            End Get
            Set(value As Integer)
                m_EndLonMarkObjectNumber = value
            End Set
        End Property

        Public Property LonMarkMemberNumber As Integer
            Get
                Return CInt(SelfDocumentationField(VariableSelfDocumentation.LonMarkObjectMemberNumber))
            End Get
            Set(value As Integer)
                SelfDocumentationField(VariableSelfDocumentation.LonMarkObjectMemberNumber) = value
            End Set
        End Property

        ''' <summary>
        ''' "#" member numbers are manufacturer assigned, "|" ones are standard profile members.
        ''' </summary>
        Public Property ManufacturerAssigned As Boolean
            Get
                ' Stored as 1 or 0 in the self-documentation line, in the same way as the
                ' configuration flags.
                Return CInt(SelfDocumentationField(VariableSelfDocumentation.ManufacturerAssigned)) <> 0
            End Get
            Set(value As Boolean)
                SelfDocumentationField(VariableSelfDocumentation.ManufacturerAssigned) = IIf(value, 1, 0)
            End Set
        End Property

        Public Property ChangeableType As Boolean
            Get
                Return CInt(SelfDocumentationField(VariableSelfDocumentation.VariableTypeChangeable)) <> 0
            End Get
            Set(value As Boolean)
                SelfDocumentationField(VariableSelfDocumentation.VariableTypeChangeable) = IIf(value, 1, 0)
            End Set
        End Property

        Public Property SelfDocumentation As String
            Get
                Return CStr(SelfDocumentationField(VariableSelfDocumentation.SelfDocumentation))
            End Get
            Set(value As String)
                SelfDocumentationField(VariableSelfDocumentation.SelfDocumentation) = value
            End Set
        End Property

        ''' <summary>
        ''' The type index written in the type line (the SNVT index for standard types).
        ''' </summary>
        Public Property TypeIndex As Integer
            Get
                ' Filled from the first number of the "typeIndex * count" line; SetFormat and
                ' GetTypeFromProfile look the type up by this index.
                Return CInt(Lines(VariableLines.TypeInfo)(VariableTypeInfo.SnvtIndex).Value)
            End Get
            Set(value As Integer)
                Lines(VariableLines.TypeInfo)(VariableTypeInfo.SnvtIndex).Value = value
            End Set
        End Property

#End Region

#Region "Other properties"

        Public Property TypeScope As FileScope
            Get
                Return m_TypeScope
            End Get
            Set(value As FileScope)
                m_TypeScope = value
            End Set
        End Property

        Public Property TypeProgramId As String
            Get
                Return m_TypeProgramId
            End Get
            Set(value As String)
                m_TypeProgramId = value
            End Set
        End Property

        Public Property ProgrammaticName As String
            Get
                Return m_ProgrammaticName
            End Get
            Set(value As String)
                m_ProgrammaticName = value
            End Set
        End Property

        Public Property DisplayName As String
            Get
                Return m_DisplayName
            End Get
            Set(value As String)
                m_DisplayName = value
            End Set
        End Property

        Friend Property File As XifFile
            Get
                Return m_File
            End Get
            Set(value As XifFile)
                m_File = value
            End Set
        End Property

        Public Property Format As TypeFormatInfo
            Get
                Return m_Format
            End Get
            Friend Set(value As TypeFormatInfo)
                ' Setting Nothing keeps the previous FormatName, because the name is copied only
                ' from a non-null format.
                m_Format = value
                If value IsNot Nothing Then m_FormatName = value.FormatName
            End Set
        End Property

        Public Property FormatName As String
            Get
                Return m_FormatName
            End Get
            Set(value As String)
                m_FormatName = value
            End Set
        End Property

        ''' <summary>
        ''' The configuration property this variable implements (a configuration network variable).
        ''' </summary>
        Public Property ConfigurationProperty As ConfigurationProperty
            Get
                Return m_ConfigurationProperty
            End Get
            Set(value As ConfigurationProperty)
                m_ConfigurationProperty = value
            End Set
        End Property

        ''' <summary>
        ''' The configuration properties that apply to this variable.
        ''' </summary>
        Public ReadOnly Property ConfigurationProperties As List(Of ConfigurationProperty)
            Get
                Return m_ConfigurationProperties
            End Get
        End Property

        Public Property Table As TableNetworkVariable
            Get
                Return m_Table
            End Get
            Set(value As TableNetworkVariable)
                m_Table = value
            End Set
        End Property

        Public Property Parent As Object
            Get
                Return m_Parent
            End Get
            Set(value As Object)
                m_Parent = value
            End Set
        End Property

        Public Property Principal As Boolean
            Get
                Return m_Principal
            End Get
            Set(value As Boolean)
                m_Principal = value
            End Set
        End Property

        Public Property LonMarkMemberIndex As Integer
            Get
                Return m_LonMarkMemberIndex
            End Get
            Set(value As Integer)
                m_LonMarkMemberIndex = value
            End Set
        End Property

        Friend Property ArrayNumber As Integer
            Get
                Return m_ArrayNumber
            End Get
            Set(value As Integer)
                m_ArrayNumber = value
            End Set
        End Property

        Public Property Length As Integer
            Get
                Return m_Length
            End Get
            Set(value As Integer)
                m_Length = value
            End Set
        End Property

        Public Property MaxLength As Integer
            Get
                Return m_MaxLength
            End Get
            Set(value As Integer)
                m_MaxLength = value
            End Set
        End Property

        ''' <summary>
        ''' Hexadecimal default value. With a format, the value is decoded from it.
        ''' </summary>
        Public Property RawValue As String
            Get
                Return m_RawValue
            End Get
            Set(value As String)
                ' The raw string is stored first, so it is kept even when decoding is skipped or
                ' fails.
                m_RawValue = value
                ' Without a format, or with an empty value, nothing is decoded and Value is left
                ' as it was. Format and Length therefore have to be set before RawValue for
                ' decoding to happen.
                If m_Format Is Nothing OrElse String.IsNullOrEmpty(value) Then Exit Property
                Try
                    ' The requested size is at least one byte: with Length still 0, Math.Max(0, 1)
                    ' asks Tools.ConvertToArray for 1 byte.
                    m_Format.TypeRootNode.InternalSetRawValue(Tools.ConvertToArray(value, Math.Max(Me.Length, 1)), True, False)
                    m_Value = m_Format.TypeRootNode.Value
                Catch ex As Exception
                    ' A decoding failure is only logged; m_Value keeps its earlier value while
                    ' m_RawValue already holds the new string.
                    ErrorManager.LogErrorBackgroundOnly(ex)
                End Try
            End Set
        End Property

        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(value As Object)
                m_Value = value
            End Set
        End Property

        Friend Property SortKey As String
            Get
                Return m_SortKey
            End Get
            Set(value As String)
                m_SortKey = value
            End Set
        End Property

        Friend Property SortValue As String
            Get
                Return m_SortValue
            End Get
            Set(value As String)
                m_SortValue = value
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The given Lines object is used as is. Every other constructor passes a new Lines built
        ''' from VariableLines.
        ''' </summary>
        Public Sub New(value As Lines)
            m_Lines = value
        End Sub

        ''' <summary>
        ''' Parses one declaration of the VAR section, without its leading "VAR ". An empty text
        ''' gives a variable with the default fields.
        ''' </summary>
        Public Sub New(owner As XifFile, value As String)
            Me.New(New Lines(GetType(VariableLines)))
            Me.File = owner
            ' With no text, the variable keeps File and the default line fields, and no format
            ' lookup is made.
            If String.IsNullOrEmpty(value) Then Exit Sub

            ' Carriage returns are dropped before splitting on line feeds, so CRLF and LF text
            ' parse alike. Empty entries are removed, so blank lines do not shift the line
            ' positions used below.
            Dim texts As String() = value.Replace(ControlChars.Cr, "").Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Try
                ' Example: "nviTemp 3 0 0 0" sets Name "nviTemp" and Dimension fields 1 to 4 to 3,
                ' 0, 0 and 0. Fields beyond the fifth are ignored, and missing ones keep their
                ' defaults.
                Dim fields As String() = Regex.Split(texts(0).Trim(), "\s+")
                Me.Name = fields(0)
                Me.ProgrammaticName = Me.Name
                For i As Integer = 1 To Math.Min(fields.Length - 1, 4)
                    Lines(VariableLines.Dimension)(i).SetValue(fields(i))
                Next
                ' Whitespace runs are collapsed to single spaces before PutLine. A declaration
                ' without a second line fails here with an index error, which the Catch below
                ' wraps.
                Lines(VariableLines.Configuration).PutLine(Regex.Replace(texts(1).Trim(), "\s+", " "))

                ' Self-documentation lines start with a quote; the type line follows them.
                Dim selfDocumentation As String = String.Empty
                Dim lineIndex As Integer = 2
                While lineIndex < texts.Length AndAlso texts(lineIndex).TrimStart().StartsWith("""")
                    ' Each quoted line loses its leading quote and is appended with no separator,
                    ' so documentation split over several lines becomes one string.
                    selfDocumentation &= texts(lineIndex).Trim().Substring(1)
                    lineIndex += 1
                End While
                ' This has to come after the configuration line is stored, because
                ' SetSelfDocumentationText reads IsConfigurationProperty to decide whether to
                ' build a ConfigurationProperty.
                SetSelfDocumentationText(selfDocumentation)

                If lineIndex < texts.Length Then
                    ' Example: "9 * 1" sets TypeIndex 9 and an element count of "1". A line that
                    ' does not match leaves both at their defaults, and the lookup below is then
                    ' skipped if TypeIndex stays 0.
                    Dim typeMatch As Match = Regex.Match(texts(lineIndex), "^\s*(?<TypeIndex>\d+)\s*\*\s*(?<Count>\d+)")
                    If typeMatch.Success Then
                        Me.TypeIndex = CInt(typeMatch.Groups("TypeIndex").Value)
                        Lines(VariableLines.TypeInfo)(VariableTypeInfo.ElementCount).SetValue(typeMatch.Groups("Count").Value)
                    End If
                End If
                ' A type index 0 is not a standard type and cannot be looked up by index.
                If Me.TypeIndex > 0 Then
                    Try
                        ' A failed lookup leaves Format unset and the lengths at 0, but the
                        ' variable still loads. SetFormat has already logged the error before
                        ' throwing.
                        Me.SetFormat()
                    Catch ex As Exception
                        'just ignore if format cannot be found
                    End Try
                End If
            Catch e As Exception
                ' Any other parse error is logged and rethrown wrapped with the file name, or an
                ' empty name when owner is Nothing, together with the full input text.
                Dim xifException As New InvalidXifFormatException(String.Format("NetworkVariable (in File := {0}) cannot be set by the input value '{1}'. The error was:", If(owner Is Nothing, "", owner.Name), value), e)
                ErrorManager.LogErrorBackgroundOnly(xifException)
                Throw xifException
            End Try
        End Sub

        ''' <summary>
        ''' Member of an array declaration: a copy of the declaration with its own name, object and
        ''' index. The declaration is written once, from its member 0.
        ''' </summary>
        Public Sub New(value As NetworkVariable, name As String, lonMarkObjectNumber As Integer, index As Integer)
            Me.New(New Lines(GetType(VariableLines)))
            ' The declaration's lines are copied first, and then the fields below override the
            ' name, object number and index. Fields not assigned here, such as Value, RawValue,
            ' TypeProgramId and ConfigurationProperty, start at their defaults.
            Me.Lines.Copy(value.Lines)
            m_DefinitionNv = value
            Me.File = value.File
            Me.Name = name
            Me.ProgrammaticName = name
            Me.LonMarkObjectNumber = lonMarkObjectNumber
            Me.Index = index
            Me.TypeScope = value.TypeScope
            ' Taking the declaration's format and lengths means SetFormat finds Format and both
            ' lengths already set and does no new lookup for the member.
            Me.Format = value.Format
            Me.Length = value.Length
            Me.MaxLength = value.MaxLength
        End Sub

#End Region

#Region "Methods"

        Private Sub SetSelfDocumentationText(value As String)
            ' Reset first, so text that is neither "&" nor "@" leaves the variable outside any
            ' object.
            Me.LonMarkObjectNumber = -1
            If value.StartsWith("&") Then
                ' A configuration network variable: "&" followed by the property's definition.
                Dim index As Integer = value.IndexOf(";")
                ' IIf evaluates both branches, so Math.Max keeps the unused Substring valid when
                ' no ";" exists. Example: "&abc;hello" has ";" at 4, giving definition "abc" and
                ' SelfDocumentation "hello"; "&abc" gives definition "abc" and empty
                ' documentation.
                Dim definition As String = IIf(index >= 0, value.Substring(1, Math.Max(index - 1, 0)), value.Substring(1))
                Me.SelfDocumentation = IIf(index >= 0, value.Substring(index + 1), String.Empty)
                ' A ConfigurationProperty is built only when the configuration line flagged the
                ' variable as one; otherwise the definition is dropped.
                If Me.IsConfigurationProperty Then
                    Me.ConfigurationProperty = New ConfigurationProperty(Me.File, definition)
                End If
                Exit Sub
            End If

            ' Example: "@1#2[3]?;Setpoint" gives object 1, manufacturer assigned, member 2, array
            ' size 3, changeable type and text "Setpoint". "@0-3|1" gives the object range 0 to 3
            ' and standard member 1, since "~" and "-" both separate a range.
            Dim m As Match = Regex.Match(value, "^@(?<Object>\d+)([~-](?<End>\d+))?(?<Kind>[|#])(?<Member>\d+)(\[(?<Array>\d+)\])?(?<Changeable>\?)?(;(?<Text>(.|\s)*))?$")
            If m.Success Then
                Me.LonMarkObjectNumber = CInt(m.Groups("Object").Value)
                If m.Groups("End").Success Then Me.EndLonMarkObjectNumber = CInt(m.Groups("End").Value)
                Me.ManufacturerAssigned = (m.Groups("Kind").Value = "#")
                Me.LonMarkMemberNumber = CInt(m.Groups("Member").Value)
                ' The array size is written only when "[n]" is present; otherwise the field keeps
                ' its default.
                If m.Groups("Array").Success Then SelfDocumentationField(VariableSelfDocumentation.LonMarkObjectArraySize) = CInt(m.Groups("Array").Value)
                Me.ChangeableType = m.Groups("Changeable").Success
                Me.SelfDocumentation = m.Groups("Text").Value
            Else
                ' Text that does not match is kept as free text without a leading ";". Math.Min
                ' keeps the eagerly evaluated Substring valid for an empty string.
                Me.SelfDocumentation = IIf(value.StartsWith(";"), value.Substring(Math.Min(1, value.Length)), value)
            End If
        End Sub

        ''' <summary>
        ''' The self-documentation string: "&amp;definition" for a configuration network variable,
        ''' "@object|member[array]?" for an object member, then ";" and the free text.
        ''' </summary>
        Public Function GetSelfDocumentationText(useMultipleLinesFormatedText As Boolean) As String
            Dim result As String = String.Empty
            ' The "&" form takes precedence over the "@" form; with neither, only the free text is
            ' written.
            If Me.IsConfigurationProperty AndAlso Me.ConfigurationProperty IsNot Nothing Then
                result = "&" & Me.ConfigurationProperty.GetDefinitionString(True)
            ElseIf Me.LonMarkObjectNumber >= 0 Then
                ' "~end" is written only when the end exceeds the start, and "[n]" only for an
                ' array size above 1. Example: object 1, end 1, manufacturer member 2 and array
                ' size 0 give "@1#2".
                result = String.Format("@{0}{1}{2}{3}{4}{5}", Me.LonMarkObjectNumber,
                                       IIf(Me.EndLonMarkObjectNumber > Me.LonMarkObjectNumber, "~" & Me.EndLonMarkObjectNumber, ""),
                                       IIf(Me.ManufacturerAssigned, "#", "|"), Me.LonMarkMemberNumber,
                                       IIf(CInt(SelfDocumentationField(VariableSelfDocumentation.LonMarkObjectArraySize)) > 1, "[" & SelfDocumentationField(VariableSelfDocumentation.LonMarkObjectArraySize) & "]", ""),
                                       IIf(Me.ChangeableType, "?", ""))
            End If
            If Not String.IsNullOrEmpty(Me.SelfDocumentation) Then result &= ";" & Me.SelfDocumentation
            ' The multi-line form goes through Tools.ConvertToMultipleLinesBySixtyCharacters for
            ' the file layout; the single-line form is returned as built.
            If useMultipleLinesFormatedText Then Return Tools.ConvertToMultipleLinesBySixtyCharacters(result)
            Return result
        End Function

        ''' <summary>
        ''' The declaration text of the VAR section, each line ending with a line break. An array
        ''' member writes its declaration.
        ''' </summary>
        Public Function GetVariableDefinition() As String
            ' An array member returns its source declaration's text, so its own name and index
            ' never appear in the written file.
            If m_DefinitionNv IsNot Nothing Then Return m_DefinitionNv.GetVariableDefinition()

            Dim selfDocumentation As String = Me.GetSelfDocumentationText(True)
            ' An empty documentation is written as a lone quote, so every declaration keeps its
            ' four lines.
            If String.IsNullOrEmpty(selfDocumentation) Then selfDocumentation = """"
            ' Argument {0} is the line break, so each of the four lines, the last one included,
            ' ends with Environment.NewLine.
            Return String.Format("{1}{0}{2}{0}{3}{0}{4}{0}", Environment.NewLine,
                                 Lines(VariableLines.Dimension).GetLine(),
                                 Lines(VariableLines.Configuration).GetLine(),
                                 selfDocumentation,
                                 Lines(VariableLines.TypeInfo).GetLine())
        End Function

        Private Function GetTypeProgramId() As ProgramIdInfo
            ' Standard types are looked up without a program id. An explicit TypeProgramId is used
            ' with its colons removed, for example "AB:CD" becomes "ABCD"; otherwise the file's
            ' program id is used, which requires File to be set.
            If Me.TypeScope = FileScope.Standard Then Return ProgramIdInfo.Empty
            If Not String.IsNullOrEmpty(Me.TypeProgramId) Then Return New ProgramIdInfo(Me.TypeProgramId.Replace(":", ""))
            Return Me.File.ProgramId
        End Function

        ''' <summary>
        ''' Looks the type up in the resource files when no format is set yet; the type's size gives
        ''' the lengths not set yet.
        ''' </summary>
        Public Sub SetFormat()
            Try
                ' An existing format is kept, which is how array members reuse their declaration's
                ' format.
                If Me.Format Is Nothing Then
                    Me.Format = New TypeFormatInfo(Me.TypeIndex, Me.TypeScope, GetTypeProgramId(), TypeTreeSource.NetworkVariable)
                End If
                ' Lengths are filled only while 0 or less. Example: a type size of 2 with both
                ' lengths at 0 gives Length 2 and MaxLength 2, while a preset MaxLength of 31
                ' stays 31.
                If Me.Length <= 0 Then Me.Length = Me.Format.TypeRootNode.NodeInfo.Size
                If Me.MaxLength <= 0 Then Me.MaxLength = Me.Length
            Catch e As Exception
                ' Both a failed lookup and a missing root node end here, are logged, and are
                ' rethrown with the name and type index.
                Dim xifException As New InvalidXifFormatException(String.Format("NetworkVariable '{0}' (TypeIndex:={1}) 's drf properties cannot be set. The error was:", Me.Name, Me.TypeIndex), e)
                ErrorManager.LogErrorBackgroundOnly(xifException)
                Throw xifException
            End Try
        End Sub

        ''' <summary>
        ''' The type from the resource files, or Nothing when it cannot be found there.
        ''' </summary>
        Public Function GetTypeFromProfile() As TypeFormatInfo
            ' Each call makes a fresh lookup that does not touch Format or the lengths. Unlike
            ' SetFormat, a failure returns Nothing instead of throwing.
            Try
                Return New TypeFormatInfo(Me.TypeIndex, Me.TypeScope, GetTypeProgramId(), TypeTreeSource.NetworkVariable)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("ProgrammaticName:{0}-TypeIndex:{1}-Index:{2}", ProgrammaticName, TypeIndex, Index)
        End Function

#End Region

    End Class

End Namespace
