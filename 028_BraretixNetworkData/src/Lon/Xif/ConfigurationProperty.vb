' Models one configuration-property declaration of a XIF file. It parses and rebuilds the
' comma-separated definition line (scope, index selection, mode\xflags, type index, length,
' dimension, range modification) and keeps those columns in a Line object. The property's default
' bytes live in m_DefaultValues and are read from, and written back into, one of the owning
' XifFile's three default-value arrays at Offset, chosen by FileIndex. A TypeFormatInfo looked up
' by type index and scope decodes those bytes into Value and encodes Value back, so the Value,
' RawValue and SetRawValues paths keep the bytes, the hex text and the decoded value in step.
' Assigning a parent object or network variable registers the property with that parent and, for
' inherited types, takes over the variable's format according to the shared LoadingMode.
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime

Namespace Lon.Xif

    Public Class ConfigurationProperty
        Private m_Shared As Boolean = False
        Private m_Multiple As Boolean = False
        Private m_Name As String
        ''' <summary>
        ''' Index values keyed by insertion position 0..n-1, so Indexes(0) is the first index and
        ''' Indexes(Count - 1) the last.
        ''' </summary>
        Private m_Indexes As New Dictionary(Of Integer, Integer)
        Private m_File As XifFile
        Private m_RawValue As String
        Private m_Format As TypeFormatInfo
        Private m_Value As Object
        Private m_Inherited As Boolean = False
        Private m_FormatName As String
        Private m_Linked As Boolean = False
        Private m_ValueSet As Boolean = False
        Private m_RangeModification As String
        ''' <summary>
        ''' The type index that was in the Line before the last TypeIndex assignment; the TypeIndex
        ''' setter compares against it and may swap it back into the Line.
        ''' </summary>
        Private m_ArrayNumber As Integer = 0
        ''' <summary>
        ''' True when the selection was an interval such as "1~5"; GetIndexSet then writes only the
        ''' first and last index.
        ''' </summary>
        Private m_IndexInterval As Boolean
        ''' <summary>
        ''' Set only by the copy constructor; when present, GetDefinitionString returns this
        ''' property's definition instead of building one.
        ''' </summary>
        Private m_DefinitionCp As ConfigurationProperty
        ''' <summary>
        ''' The 7th field of the definition line, kept verbatim and appended again by
        ''' GetDefinitionString.
        ''' </summary>
        Private m_Index As Integer
        Private m_Offset As Integer
        Private m_FileIndex As ConfigurationPropertyFileIndex = ConfigurationPropertyFileIndex.Nci
        ''' <summary>
        ''' Byte buffer of the default value; sized by the Length setter or lazily by DefaultValues,
        ''' and copied to and from the file arrays at Offset.
        ''' </summary>
        Private m_DefaultValues As Byte()
        Private m_FptConfigurationProperty As ProfileConfigurationProperty
        Protected m_Parent As Object
        Private m_SharedKey As String
        Private m_ConfigurationProperties As List(Of ConfigurationProperty)
        Private m_SortValue As String
        Private m_SortKey As String = "0"
        Private WithEvents m_Line As Line
        Private m_Comment As String = String.Empty
        Private m_Alias As String = String.Empty
        Private m_Table As TableConfigurationProperty
        Private m_Elements As New List(Of ConfigurationProperty)
        Private m_TypeIndex As Integer
        ''' <summary>
        ''' The Mode column value that was in the Line before the last TypeScope assignment; the
        ''' TypeIndex setter relies on it.
        ''' </summary>
        Private m_TypeScope As FileScope
        Private m_Errors As New List(Of Exception)


        ''' <summary>
        ''' Shared across all instances; the Parent setter checks it for "Xif" or "Firmware" to
        ''' decide how an inherited property keeps its value when it takes the network variable's
        ''' format. Any other value skips that step.
        ''' </summary>
        Public Shared LoadingMode As String = String.Empty


        Public ReadOnly Property Errors As List(Of Exception)
            Get
                Return m_Errors
            End Get
        End Property

#Region "ModeFlags"
        ''' <summary>
        ''' Each mode-flag property tests or sets one ConfigurationPropertyFlag bit directly in the
        ''' Flags column, without the &amp;H7F mask that the Flags property applies.
        ''' </summary>
        Public Property ConstantFlag As Boolean
            Get
                Return (Line(LineValueIndex.Flags).Value And ConfigurationPropertyFlag.ConstantFlag) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value Or ConfigurationPropertyFlag.ConstantFlag
                Else
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value And Not ConfigurationPropertyFlag.ConstantFlag
                End If
            End Set
        End Property

        Public Property DeviceOffline As Boolean
            Get
                Return (Line(LineValueIndex.Flags).Value And ConfigurationPropertyFlag.DeviceOffline) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value Or ConfigurationPropertyFlag.DeviceOffline
                Else
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value And Not ConfigurationPropertyFlag.DeviceOffline
                End If
            End Set
        End Property

        Public Property DeviceSpecific As Boolean
            Get
                Return (Line(LineValueIndex.Flags).Value And ConfigurationPropertyFlag.DeviceSpecific) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value Or ConfigurationPropertyFlag.DeviceSpecific
                Else
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value And Not ConfigurationPropertyFlag.DeviceSpecific
                End If
            End Set
        End Property

        Public Property FunctionBlocDisabled As Boolean
            Get
                Return (Line(LineValueIndex.Flags).Value And ConfigurationPropertyFlag.FunctionBlocDisabled) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value Or ConfigurationPropertyFlag.FunctionBlocDisabled
                Else
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value And Not ConfigurationPropertyFlag.FunctionBlocDisabled
                End If
            End Set
        End Property

        Public Property ManufacturingOnly As Boolean
            Get
                Return (Line(LineValueIndex.Flags).Value And ConfigurationPropertyFlag.ManufacturingOnly) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value Or ConfigurationPropertyFlag.ManufacturingOnly
                Else
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value And Not ConfigurationPropertyFlag.ManufacturingOnly
                End If
            End Set
        End Property

        Public Property ResetRequired As Boolean
            Get
                Return (Line(LineValueIndex.Flags).Value And ConfigurationPropertyFlag.ResetRequired) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value Or ConfigurationPropertyFlag.ResetRequired
                Else
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value And Not ConfigurationPropertyFlag.ResetRequired
                End If
            End Set
        End Property

        Public Property NoRestrictions As Boolean
            Get
                Return (Line(LineValueIndex.Flags).Value And ConfigurationPropertyFlag.NoRestrictions) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value Or ConfigurationPropertyFlag.NoRestrictions
                Else
                    Line(LineValueIndex.Flags).Value = Line(LineValueIndex.Flags).Value And Not ConfigurationPropertyFlag.NoRestrictions
                End If
            End Set
        End Property
#End Region

        Public ReadOnly Property Elements As List(Of ConfigurationProperty)
            Get
                Return m_Elements
            End Get
        End Property

        Public Property Table As TableConfigurationProperty
            Get
                Return m_Table
            End Get
            Set(value As TableConfigurationProperty)
                m_Table = value
            End Set
        End Property

        Public Property [Alias] As String
            Get
                Return m_Alias
            End Get
            Set(value As String)
                m_Alias = value
            End Set
        End Property

        Public Property Comment As String
            Get
                Return m_Comment
            End Get
            Set(value As String)
                m_Comment = value
            End Set
        End Property

        Public Property Line As Line
            Get
                Return m_Line
            End Get
            Set(value As Line)
                m_Line = value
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

        Public Property SelfDocumentation As String
            Get
                Return Line(LineValueIndex.SelfDocumentation).Value
            End Get
            Set(value As String)
                Line(LineValueIndex.SelfDocumentation).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Created on first read, so callers such as WriteDefaultValues never receive Nothing.
        ''' </summary>
        Public ReadOnly Property ConfigurationProperties As List(Of ConfigurationProperty)
            Get
                If m_ConfigurationProperties Is Nothing Then
                    m_ConfigurationProperties = New List(Of ConfigurationProperty)
                End If

                Return m_ConfigurationProperties
            End Get
        End Property

        Public Property Selection As String
            Get
                Return Line(LineValueIndex.Selection).Value
            End Get
            Set(value As String)
                Line(LineValueIndex.Selection).Value = value
            End Set
        End Property

        Public Property SharedKey As String
            Get
                Return m_SharedKey
            End Get
            Set(value As String)
                m_SharedKey = value
            End Set
        End Property

        Public Property Parent As Object
            Get
                Return m_Parent
            End Get
            Friend Set(value As Object)
                ' Besides storing the parent, the setter adds this property to the parent's
                ' ConfigurationProperties list once; Contains prevents a second entry when the
                ' same parent is assigned again.
                m_Parent = value
                If Not value Is Nothing Then
                    If TypeOf value Is LonMarkObject Then
                        Dim lmo As LonMarkObject = CType(value, LonMarkObject)
                        If Not lmo.ConfigurationProperties.Contains(Me) Then
                            lmo.ConfigurationProperties.Add(Me)
                        End If
                    ElseIf TypeOf value Is NetworkVariable Then
                        Dim nv As NetworkVariable = CType(value, NetworkVariable)
                        If Not nv.ConfigurationProperties.Contains(Me) Then
                            nv.ConfigurationProperties.Add(Me)
                        End If

                        ' An inherited type takes a clone of the variable's format, so later
                        ' changes to this format do not reach the variable's own format object.
                        If Me.Inherited AndAlso Not nv.Format Is Nothing Then
                            Dim previousValue As Object
                            Select Case LoadingMode
                                Case "Xif"
                                    ' The default bytes are captured before the format swap and
                                    ' put back afterwards, then decoded with the new format so
                                    ' Value reflects the new type.
                                    previousValue = Me.DefaultValues
                                    Me.Format = nv.Format.Clone()
                                    Me.m_DefaultValues = CType(previousValue, Byte())
                                    Me.UpdateValue(False)
                                Case "Firmware"
                                    ' In firmware mode the decoded value is carried over and
                                    ' re-encoded with the new format instead of the bytes.
                                    previousValue = Me.Value
                                    Me.Format = nv.Format.Clone()
                                    ' For SNVT_str_asc the old value is restored only when it is
                                    ' non-empty and not numeric zero; e.g. a previous value of "0"
                                    ' leaves the string format's own decoded value in place, while
                                    ' "Hi" is written back.
                                    If Not (Me.Format.FormatName = "SNVT_str_asc") OrElse (Not String.IsNullOrEmpty(previousValue.ToString()) AndAlso
                                        (Not IsNumeric(previousValue) OrElse CDbl(previousValue) <> 0)) Then
                                        Me.Value = previousValue
                                    End If
                            End Select
                        End If

                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property DefaultValues As Byte()
            Get
                ' Allocated on demand with Length bytes, all zero. With Length 0 and nothing
                ' assigned the getter returns Nothing, which the Array.Copy callers depend on not
                ' happening.
                If m_DefaultValues Is Nothing AndAlso Length > 0 Then
                    ReDim m_DefaultValues(Length - 1)
                End If
                Return m_DefaultValues
            End Get
        End Property

        Public Property FileIndex As ConfigurationPropertyFileIndex
            Get
                Return m_FileIndex
            End Get
            Set(value As ConfigurationPropertyFileIndex)
                m_FileIndex = value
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

        Friend Property ValueSet As Boolean
            Get
                Return m_ValueSet
            End Get
            Set(value As Boolean)
                m_ValueSet = value
            End Set
        End Property

        Friend Property Linked As Boolean
            Get
                Return m_Linked
            End Get
            Set(value As Boolean)
                m_Linked = value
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

        Public Property Inherited As Boolean
            Get
                Return m_Inherited
            End Get
            Set(value As Boolean)
                m_Inherited = value
            End Set
        End Property

        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(newValue As Object)
                ' GetFullValue takes a String, so the stored value is the string form of what was
                ' assigned. It is then encoded into bytes and those bytes are copied into the
                ' file's shared array.
                m_Value = Me.GetFullValue(newValue)
                Me.UpdateRawValue()
                Me.UpdateGlobalConfigurationPropertyRawValue()
            End Set
        End Property

        Friend Property Format As TypeFormatInfo
            Get
                Return m_Format
            End Get
            Set(value As TypeFormatInfo)
                ' Passing the current format as the old one lets SetFormat skip re-decoding when
                ' the same instance is assigned again.
                Me.SetFormat(m_Format, value)
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing clears the format but leaves FormatName unchanged; a new non-null
        ''' format also overwrites FormatName.
        ''' </summary>
        Private Sub SetFormat(oldFormat As TypeFormatInfo, newFormat As TypeFormatInfo)
            Me.m_Format = newFormat
            If newFormat IsNot Nothing Then

                Me.FormatName = Me.m_Format.FormatName

            End If

            ' Whenever we have new format info for our configuration property, update the value to reflect the default value provided
            ' by this format.
            If (oldFormat IsNot newFormat) AndAlso (newFormat IsNot Nothing) Then
                UpdateValue(False)
            End If
        End Sub

        Friend Property File As XifFile
            Get
                Return m_File
            End Get
            Set(value As XifFile)
                m_File = value
            End Set
        End Property

        Public Property ObjectScope As ConfigPropertyObjectScope
            Get
                Return Line(LineValueIndex.LineType).Value
            End Get
            Set(value As ConfigPropertyObjectScope)
                Line(LineValueIndex.LineType).Value = value
            End Set
        End Property

        Public Property [Shared] As Boolean
            Get
                Return m_Shared
            End Get
            Set(value As Boolean)
                m_Shared = value
            End Set
        End Property

        Public Property TypeScope As FileScope
            Get
                Return CType(Line(LineValueIndex.Mode).Value, FileScope)
            End Get
            Set(value As FileScope)
                ' The previous Mode value is remembered before overwriting it, so the TypeIndex
                ' setter can restore the former scope; this is why callers set TypeScope before
                ' TypeIndex.
                m_TypeScope = Line(LineValueIndex.Mode).Value
                Line(LineValueIndex.Mode).Value = value
            End Set
        End Property

        Public Property Multiple As Boolean
            Get
                Return m_Multiple
            End Get
            Set(value As Boolean)
                m_Multiple = value
            End Set
        End Property

        Public ReadOnly Property Indexes As Dictionary(Of Integer, Integer)
            Get
                Return m_Indexes
            End Get
        End Property

        Public Property Flags As Integer
            Get
                ' Only the low 7 bits are kept. GetFlag adds bit 7 back when writing, so parsing
                ' the flag text "84" stores 4 here and writes "\x84" again.
                Return Line(LineValueIndex.Flags).Value And &H7F
            End Get
            Set(value As Integer)
                Line(LineValueIndex.Flags).Value = value And &H7F
            End Set
        End Property

        Public Property TypeIndex As Integer
            Get
                Return Line(LineValueIndex.TypeIndex).Value
            End Get
            Set(value As Integer)
                ' The previous type index is saved first. If that previous type is an inherited
                ' one under the previous scope, the Line keeps the old index and scope and the
                ' fields hold the new pair instead.
                m_TypeIndex = Line(LineValueIndex.TypeIndex).Value
                Line(LineValueIndex.TypeIndex).Value = value

                ' Checks if property TypeIndex in "config" is inherited or not.
                ' Modes "A0" and "A1" are currently used only when the property is inherited.
                ' Using the property as inherited if the property does not inherit might cause
                ' problems when using the Service Tool of LonMark.
                If (m_TypeIndex > 0) Then
                    Dim isInherited As Boolean = False

                    Try
                        Dim drfFile As TypeFile
                        ' IIf evaluates both branches, so Me.File is read even for Standard scope;
                        ' if it is Nothing the exception lands in the empty Catch and isInherited
                        ' stays False.
                        Dim programId As ProgramIdInfo = IIf(m_TypeScope = FileScope.Standard, ProgramIdInfo.Empty, Me.File.ProgramId)
                        drfFile = DrfManager.GetFileFromProgramId(Of TypeFile)(m_TypeScope, programId, True)
                        isInherited = drfFile.IsConfigurationPropertyInherited(m_TypeIndex)
                    Catch ex As Exception
                    End Try

                    ' Swap: the Line gets back the old index and scope, while m_TypeIndex and
                    ' m_TypeScope now hold the values the caller passed.
                    If isInherited = True Then
                        Dim lineScope As FileScope

                        lineScope = Line(LineValueIndex.Mode).Value

                        Line(LineValueIndex.TypeIndex).Value = m_TypeIndex
                        Line(LineValueIndex.Mode).Value = m_TypeScope

                        m_TypeIndex = value
                        m_TypeScope = lineScope
                    End If
                End If

                ' Inherited is recomputed for the requested type index under whatever scope the
                ' Line now holds; a failed lookup leaves Inherited unchanged.
                Try
                    Dim drfFile As TypeFile
                    Dim programId As ProgramIdInfo = IIf(Me.TypeScope = FileScope.Standard, ProgramIdInfo.Empty, Me.File.ProgramId)
                    drfFile = DrfManager.GetFileFromProgramId(Of TypeFile)(Me.TypeScope, programId, True)
                    Me.Inherited = drfFile.IsConfigurationPropertyInherited(value)
                Catch ex As Exception

                End Try
            End Set
        End Property

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Public Property RawValue As String
            Get
                Return Me.m_RawValue
            End Get
            Set(value As String)
                ' The hex text is left-padded with zeros and cut to the last Length * 2
                ' characters; e.g. with Length 2, "12345" keeps "2345". It is then turned into
                ' bytes, decoded into Value and copied to the file array.
                m_RawValue = Me.GetFullRawValue(value)

                Me.ConvertToArray(m_RawValue)
                Me.UpdateValue(False)
                Me.UpdateGlobalConfigurationPropertyRawValue()
            End Set
        End Property

        Public Property Dimension As Integer
            Get
                Return Line.Item(LineValueIndex.Dimension).Value
            End Get
            Private Set(value As Integer)
                Line.Item(LineValueIndex.Dimension).Value = value
            End Set
        End Property

        Public Property Length As Integer
            Get
                Return Line.Item(LineValueIndex.Length).Value
            End Get
            Set(value As Integer)

                Line.Item(LineValueIndex.Length).Value = value
                ' Every assignment of a positive length replaces the buffer with a new zeroed one,
                ' discarding any bytes already read; a length of 0 or less keeps the old buffer.
                If value > 0 Then
                    ReDim m_DefaultValues(value - 1)
                End If
            End Set
        End Property

        Public Property Index As Integer
            Get
                Return m_Index
            End Get
            Protected Friend Set(value As Integer)
                m_Index = value
            End Set
        End Property

        Public Property Offset As Integer
            Get
                Return m_Offset
            End Get
            Set(value As Integer)
                m_Offset = value
            End Set
        End Property

        Public ReadOnly Property FptConfigurationProperty As ProfileConfigurationProperty
            Get
                ' Only a found result is cached; when the lookup returns Nothing it is repeated on
                ' every read.
                If Me.m_FptConfigurationProperty Is Nothing Then
                    Me.m_FptConfigurationProperty = Me.LoadFptObject()
                End If
                Return Me.m_FptConfigurationProperty
            End Get
        End Property

        ''' <summary>
        ''' Only attaches the Line; File is not set, so members that read Me.File need it assigned
        ''' before they run.
        ''' </summary>
        Friend Sub New(value As LineType)
            Me.Line = value
        End Sub

        ''' <summary>
        ''' Builds a property from separate numeric fields. The order matters: TypeScope must
        ''' precede TypeIndex, and Length must precede anything that reads DefaultValues.
        ''' </summary>
        Public Sub New(owner As XifFile, scope As ConfigPropertyObjectScope, index As Integer, mode As Integer, flag As Byte, length As Integer, dimension As Integer, typeIndex As Integer)
            Me.New(New LineType(New LinkTypeAttribute(0, "Config", GetType(ConfigurationPropertyDimension))))
            Me.File = owner
            Me.ObjectScope = scope
            ' A negative index means no selection; the property then has no Indexes entry and
            ' GetIndexSet falls back to the parent's index.
            If index >= 0 Then
                Me.Indexes.Add(Indexes.Count(), index)
                Me.Index = index
            End If

            Me.TypeScope = mode
            Me.Flags = flag
            Me.Length = length
            Me.Dimension = dimension
            Me.TypeIndex = typeIndex
            Me.NoRestrictions = True

            ' A type that cannot be resolved leaves Format as Nothing, so Value stays unset and
            ' UpdateValue does nothing.
            Try
                Me.SetFormat()
            Catch ex As Exception
                'just ignore if format cannot be found
            End Try
        End Sub

        ''' <summary>
        ''' Re-assigning Length and TypeIndex to themselves reruns their setters: the byte buffer is
        ''' reallocated to zeros and the inheritance check is repeated before the format is loaded
        ''' again.
        ''' </summary>
        Friend Sub InitializeData()
            Me.Length = Me.Length
            Me.TypeIndex = Me.TypeIndex
            Me.SetFormat()
        End Sub


        ''' <summary>
        ''' Parses one definition line; fields are 0 scope, 1 selection, 2 mode\xflags, 3 type
        ''' index, 4 optional length (default 2), 5 optional dimension, 6 optional range
        ''' modification. Too few fields raise an index error that is rethrown as
        ''' InvalidXifFormatException.
        ''' </summary>
        Public Sub New(owner As XifFile, value As String)
            Me.New(New LineType(New LinkTypeAttribute(0, "Config", GetType(ConfigurationPropertyDimension))))
            Me.File = owner

            Dim values() As String = value.Split(New Char() {","c})

            Try

                Me.ObjectScope = values(0)
                ' Device-scope lines carry no selection, so field 1 is skipped and Multiple and
                ' Shared stay False.
                If Me.ObjectScope <> ConfigPropertyObjectScope.Device Then
                    Me.SetSelection(values(1))
                End If

                ' Mode and flags are parsed before the type index because the TypeIndex setter
                ' uses the TypeScope just set.
                Me.SetFlag(values(2))
                Me.TypeIndex = CInt(values(3))
                If values.Length > 4 Then
                    Me.Length = CInt(values(4))
                Else
                    Me.Length = 2
                End If
                ' Multiple and Shared come from SetSelection above; a non-shared multi-index
                ' selection ignores the dimension field, and GetDefinitionString later derives the
                ' count from Indexes instead.
                If values.Length > 5 Then
                    If Me.Shared OrElse Not Me.Multiple Then
                        Me.Dimension = CInt(values(5))
                    End If
                End If

                If values.Length > 6 Then
                    Me.m_RangeModification = values(6)
                End If

                Try
                    Me.SetFormat()
                Catch ex As Exception
                    'just ignore if format cannot be found
                End Try

            Catch e As Exception
                ' Any failure in the parse is logged and rethrown wrapped, so a partly initialised
                ' instance never reaches the caller.
                Dim xifException As New InvalidXifFormatException(String.Format("ConfigProperty (in File := {0}) cannot be set by the input value '{1}'. The error was:", Me.File.Name, value), e)
                ErrorManager.LogErrorBackgroundOnly(xifException)
                Throw xifException
            End Try

            Me.NoRestrictions = True

        End Sub

        ''' <summary>
        ''' Runs the line parser first, then overrides the parsed length and, when positive, the
        ''' dimension; Shared set here replaces what the selection text implied.
        ''' </summary>
        Public Sub New(owner As XifFile, value As String, length As Integer, dimension As Integer, [shared] As Boolean)
            Me.New(owner, value)

            Me.Length = length
            If dimension > 0 Then
                Me.Dimension = dimension
            End If
            Me.Shared = [shared]
            Me.NoRestrictions = True
        End Sub

        ''' <summary>
        ''' Creates one element of a multi-index property for a single index. GetDefinitionString on
        ''' the copy returns the source property's line, so writing the copies does not produce one
        ''' definition per element.
        ''' </summary>
        Public Sub New(value As ConfigurationProperty, index As Integer)
            Me.New(value.File, value.ObjectScope, index, value.TypeScope, value.Flags, value.Length, value.Dimension, value.TypeIndex)
            Me.m_DefinitionCp = value
            Me.Selection = value.Selection
            Me.FileIndex = value.FileIndex
            Me.Name = value.Name

            Me.FormatName = value.FormatName
            Me.NoRestrictions = True
        End Sub

        Friend Sub SetSelection(value As String)
            If String.IsNullOrEmpty(value) Then
                Throw New InvalidXifFormatException("ConfigProperty index cannot be null.")
            End If
            Me.Selection = value

            Try
                ' Separator accepts -, |, ., ~ or / after the first number; Shared matches a
                ' second number followed by - | or .; Interval matches a number followed by - | or
                ' ~ and ending in a digit.
                Dim pattern As String = "(^\d+(?<Separator>[-|.|~|/|]))?(\d+(?<Shared>[-|.]))?(\d+(?<Interval>[-|~]).*\d$)?"
                ' The text is repeated three times so that, after Separator consumes the first
                ' number, the Shared and Interval groups still find further number-separator
                ' pairs. E.g. "1-5" becomes "1-51-51-5": Separator "-", Shared and Interval both
                ' match, giving a shared interval; "1/2/3" only matches Separator, giving a
                ' non-shared set.
                Dim regexMatch As System.Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(value + value + value, pattern, System.Text.RegularExpressions.RegexOptions.Singleline)
                ' Without a separator the text is a single index, e.g. "7"; it is converted to
                ' Integer when added, so non-numeric text fails and is rethrown wrapped.
                If regexMatch.Groups("Separator").Success Then
                    Dim separator As String = regexMatch.Groups("Separator").Value.ToString()
                    Dim data() As String = value.Split(separator)

                    Me.Multiple = True
                    ' The mapping matches GetIndexSet: "-" is a shared interval, "~" a non-shared
                    ' interval, "." a shared set and "/" a non-shared set.
                    Me.Shared = regexMatch.Groups("Shared").Success

                    If regexMatch.Groups("Interval").Success Then
                        FillIndexInterval(data)
                    Else
                        FillIndexSet(data)
                    End If
                Else
                    Me.Indexes.Add(Me.Indexes.Count(), value)
                End If

            Catch e As Exception
                Dim xifException As New InvalidXifFormatException(String.Format("ConfigProperty (typeIndex := {0} in File := {1})'s index set cannot be defined by the input value '{2}' is not given. The error was:", Me.TypeIndex, Me.File.Name, value), e)
                ErrorManager.LogErrorBackgroundOnly(xifException)
                Throw xifException
            End Try
        End Sub

        Public Function GetIndexSet() As String
            Dim returnValue As String = String.Empty
            If Me.ObjectScope = ConfigPropertyObjectScope.Device Then
                Return String.Empty
            End If

            If Me.m_Multiple Then
                ' An interval is written from its first and last entries, e.g. indexes 1..5 shared
                ' gives "1-5", non-shared "1~5".
                If Me.m_IndexInterval Then
                    returnValue = String.Format("{0}{1}{2}", Me.Indexes(0), IIf(Me.Shared, "-", "~"), Me.Indexes(Me.Indexes.Count - 1))
                Else
                    Dim separator As String = String.Empty
                    ' A set is joined with "." when shared or "/" otherwise, e.g. 0, 2, 4
                    ' non-shared gives "0/2/4".
                    Dim newSeparator As String = IIf(Me.Shared, ".", "/")
                    For Each indexValue As Integer In Me.Indexes.Values
                        returnValue += String.Format("{0}{1}", separator, indexValue)
                        separator = newSeparator
                    Next
                End If
            Else
                If Indexes.Count > 0 Then
                    returnValue = Me.Indexes(0)
                Else
                    ' With no explicit index the parent's own index is used; a parent of another
                    ' type returns the empty string.
                    If Not Parent Is Nothing Then
                        If TypeOf Parent Is LonMarkObject Then
                            Return CType(Parent, LonMarkObject).Index
                        ElseIf TypeOf Parent Is NetworkVariable Then
                            Return CType(Parent, NetworkVariable).Index
                        End If
                    Else
                        returnValue = ""
                    End If

                End If
            End If

            Return returnValue
        End Function

        ''' <summary>
        ''' Shared or single-index properties store one value per dimension element, so their bytes
        ''' span Length * Dimension (e.g. 2 * 3 = 6); a non-shared multiple property stores only
        ''' Length bytes here.
        ''' </summary>
        Friend Function TotalRawValueLength() As Integer
            If Not Me.Multiple OrElse Me.Shared Then
                Return Me.Length * Me.Dimension
            Else
                Return Me.Length
            End If
        End Function

        Public Sub SetRawValues(values As Byte(), updateValue As Boolean)
            ' Sets the Raw values starting at element zero in order to ensure any items before our value member are empty.
            If values IsNot Nothing Then
                If values.Length = 0 Then
                    Exit Sub
                End If

                ' Precondition: the buffer is already allocated. Only min(buffer, input) bytes are
                ' copied, so a shorter input leaves the trailing buffer bytes as they were.
                Array.Copy(values, 0, Me.m_DefaultValues, 0, Math.Min(m_DefaultValues.Length, values.Length))

                Dim hexValue As String = String.Empty
                For Each item As Byte In m_DefaultValues
                    hexValue &= item.ToString("X2")
                Next

                ' The raw value is the buffer as hex with leading zeros removed; e.g. bytes 00 1A
                ' give "1A". All-zero bytes give "0", except for SNVT_str_asc, which keeps an
                ' empty raw value.
                Me.m_RawValue = hexValue.TrimStart("0"c)
                If Me.m_RawValue = String.Empty AndAlso Not (Me.FormatName = "SNVT_str_asc") Then
                    Me.m_RawValue = "0"
                End If

                If updateValue Then Me.UpdateValue(False)
            End If
        End Sub

        ''' <summary>
        ''' Reads this property's bytes from the file array chosen by FileIndex, starting at Offset,
        ''' then decodes them into Value.
        ''' </summary>
        Public Sub ReadRawValues()
            Dim values(TotalRawValueLength() - 1) As Byte

            ' The bounds check runs before any copy, so a property whose offset plus length passes
            ' the end of the array raises an error instead of reading a partial value.
            If Me.Offset + values.Length > Me.File.GetArrayLength(Me.FileIndex) Then
                Dim xifException As New InvalidXifFormatException(String.Format("The configurationProperty ({1}) default values (in File := {0}) cannot be set (No value available).", Me.File.Name, Me.ToString()))
                ErrorManager.LogErrorBackgroundOnly(xifException)
                Throw xifException
            End If

            Select Case Me.FileIndex
                Case ConfigurationPropertyFileIndex.ReadAndWrite
                    Array.Copy(Me.File.ConfigurationPropertyDefaultValues, Me.Offset, values, 0, values.Length)
                Case ConfigurationPropertyFileIndex.ReadOnly
                    Array.Copy(Me.File.ConfigurationPropertyReadOnlyValues, Me.Offset, values, 0, values.Length)
                Case ConfigurationPropertyFileIndex.Nci
                    Array.Copy(Me.File.NetworkVariableDefaultValues, Me.Offset, values, 0, values.Length)
            End Select

            Me.SetRawValues(values, True)
        End Sub

        ''' <summary>
        ''' Mirror of ReadRawValues: copies the buffer back into the chosen file array at Offset, so
        ''' every edit through Value or RawValue is reflected in the file's shared default bytes. A
        ''' missing file or array makes this a no-op.
        ''' </summary>
        Public Sub UpdateGlobalConfigurationPropertyRawValue()
            If Me.File Is Nothing Then
                Exit Sub
            End If

            Select Case Me.FileIndex
                Case ConfigurationPropertyFileIndex.ReadAndWrite
                    If Me.File.ConfigurationPropertyDefaultValues IsNot Nothing Then
                        Array.Copy(Me.m_DefaultValues, 0, Me.File.ConfigurationPropertyDefaultValues, Me.Offset, Me.DefaultValues.Length)
                    End If
                Case ConfigurationPropertyFileIndex.ReadOnly
                    If Me.File.ConfigurationPropertyReadOnlyValues IsNot Nothing Then
                        Array.Copy(Me.m_DefaultValues, 0, Me.File.ConfigurationPropertyReadOnlyValues, Me.Offset, Me.DefaultValues.Length)
                    End If
                Case ConfigurationPropertyFileIndex.Nci
                    If Me.File.NetworkVariableDefaultValues IsNot Nothing Then
                        Array.Copy(Me.m_DefaultValues, 0, Me.File.NetworkVariableDefaultValues, Me.Offset, Me.DefaultValues.Length)
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Decodes the buffer through the format's type tree into m_Value; the buffer itself is not
        ''' changed.
        ''' </summary>
        Private Sub UpdateValue(updateRawValue As Boolean)
            If Me.m_Format IsNot Nothing Then
                Dim rawValues As Byte()
                ' For arrays only the first element is decoded; e.g. Length 2 and Dimension 4 give
                ' an 8-byte buffer of which bytes 0 and 1 form Value.
                If Me.Dimension <= 1 Then
                    rawValues = Me.DefaultValues
                Else
                    ReDim rawValues(Me.Length - 1)
                    Array.Copy(Me.DefaultValues, 0, rawValues, 0, Me.Length)

                End If
                Try
                    m_Format.TypeRootNode.InternalSetRawValue(rawValues, True, False)
                    Me.m_Value = Me.m_Format.TypeRootNode.Value
                    If updateRawValue Then Me.UpdateRawValue()

                Catch e As Exception
                    Dim xifException As New InvalidXifFormatException(String.Format("ConfigProperty (TypeIndex:={0} in File := {1}) 's rawValue cannot be set by the input value '{2}'. The error was:", Me.TypeIndex, Me.File.Name, Me.Value), e)
                    ErrorManager.LogErrorBackgroundOnly(xifException)
                    Throw xifException
                End Try
            End If
        End Sub

        Public Function IsReadOnly() As Boolean
            ' Bit 2 of the masked flags marks read-only; InitializeObjectIndex uses it to pick the
            ' ReadOnly file array.
            Return (Me.Flags And &H4) > 0
        End Function

        Private Function GetFlag() As String
            ' Produces mode, then "\x", then the flags with bit 7 set as two hex digits; e.g. mode
            ' 0 and flags 4 give "0\x84", which SetFlag reads back to the same values.
            Return String.Format("{0}\x{1}", CInt(Me.TypeScope), (Me.Flags Or &H80).ToString("X2"))
        End Function

        Private Sub SetFlag(value As String)
            If String.IsNullOrEmpty(value) Then
                Dim xifException As New InvalidXifFormatException(String.Format("ConfigProperty (TypeIndex:={0} in File := {1}) 's mode and flag cannot be set by the null input value.", Me.TypeIndex, Me.File.Name))
                ErrorManager.LogErrorBackgroundOnly(xifException)
                Throw xifException
            End If
            ' Both "\x" and "0x" are turned into a comma, so "\x84" becomes ",84" and "1\x80"
            ' becomes "1,80"; anything other than exactly two parts is rejected below.
            value = Text.RegularExpressions.Regex.Replace(value.ToLower, "\\x|0x", ",")

            Dim values() As String = value.ToLower.Split(","c)

            Select Case values.Length
                Case 2
                    ' We have a Mode and flag value
                    If String.IsNullOrEmpty(values(0)) Then
                        ' An empty mode part, as in "\x84", means standard scope.
                        Me.TypeScope = FileScope.Standard
                    Else
                        Try
                            ' Both parts are read as hex; TypeScope is set before Flags and before
                            ' the caller sets TypeIndex, which depends on it.
                            Me.TypeScope = CInt("&H" & values(0))
                        Catch e As Exception
                            Dim xifException As New InvalidXifFormatException(String.Format("ConfigProperty (TypeIndex:={0} in File := {1}) 's mode cannot be set by the input value '{2}'.", Me.TypeIndex, Me.File.Name, values(0)), e)
                            ErrorManager.LogErrorBackgroundOnly(xifException)
                            Throw xifException
                        End Try
                    End If
                    Try
                        Me.Flags = CInt("&H" & values(1))
                    Catch e As Exception
                        Dim xifException As New InvalidXifFormatException(String.Format("ConfigProperty (TypeIndex:={0} in File := {1}) 's flag cannot be set by the input value '{2}'.", Me.TypeIndex, Me.File.Name, values(1)), e)
                        ErrorManager.LogErrorBackgroundOnly(xifException)
                        Throw xifException
                    End Try

                Case Else
                    Dim xifException As New InvalidXifFormatException(String.Format("ConfigProperty (TypeIndex:={0} in File := {1}) 's flag cannot be set by the input value '{2}'.", Me.TypeIndex, Me.File.Name, value))
                    ErrorManager.LogErrorBackgroundOnly(xifException)
                    Throw xifException
            End Select
        End Sub

        ''' <summary>
        ''' With selfDocInVariable the line ends after the type index; otherwise length, an optional
        ''' count and the range modification are appended.
        ''' </summary>
        Friend Function GetDefinitionString(selfDocInVariable As Boolean) As String
            If Me.m_DefinitionCp IsNot Nothing Then
                Return Me.m_DefinitionCp.GetDefinitionString(selfDocInVariable)
            Else
                Dim definitionString As String = String.Format("{0},{1},{2},{3}", CInt(Me.ObjectScope), IIf(Me.ObjectScope <> ConfigPropertyObjectScope.Device, Me.GetIndexSet(), String.Empty), Me.GetFlag(), Me.TypeIndex)
                ' The count comes from Indexes for a non-shared property whose dimension does not
                ' exceed its index count, and from Dimension otherwise.
                Dim useDimension As Integer = IIf((Me.Dimension <= Me.Indexes.Count()) AndAlso Not (Me.Shared), 0, 1)

                Dim currentLength As Integer = IIf(useDimension, Me.Dimension, Me.Indexes.Count)
                If Not selfDocInVariable Then
                    ' The count is written only when above 1 or when a range modification follows.
                    ' E.g. non-shared "1/2/3" with Length 2 gives ",2,3"; a single index with
                    ' dimension 1 and no range gives ",2".
                    definitionString &= String.Format(",{0}{1}{2}", Me.Length, IIf((currentLength <= 1 AndAlso String.IsNullOrEmpty(m_RangeModification)), "", "," & currentLength), IIf(Not String.IsNullOrEmpty(m_RangeModification), "," & m_RangeModification, String.Empty))
                End If

                Return definitionString
            End If
        End Function

        Public Function GetDefinitionStringWithoutSelection() As String()
            ' {0}: separator (comma) #1
            ' {1}: separator (comma) #2
            Dim definitionString As String = String.Format("{0},@,{1},{2},{3},@@", CInt(Me.ObjectScope), Me.GetFlag(), Me.TypeIndex, Me.Length).Replace("@@", "{1}").Replace("@", "{0}")

            ' "@@" is replaced before "@" so it becomes "{1}" rather than "{0}{0}". The first
            ' template keeps a trailing "{1}" field, the second drops it; both leave "{0}" for the
            ' caller to fill with String.Format.
            Return New String() {definitionString, definitionString.Replace(",{1}", "")}

        End Function

        Private Sub FillIndexInterval(data As String())
            Me.m_IndexInterval = True
            Dim start As Integer = CInt(data(0))
            Dim [end] As Integer = CInt(data(1))
            ' Start and end come from the first two split parts and are both included, e.g. "3~6"
            ' adds 3, 4, 5, 6; an end below the start adds nothing.
            For item As Integer = start To [end]
                Me.Indexes.Add(Me.Indexes.Count, item)
            Next
        End Sub


        ''' <summary>
        ''' Every split part must parse as an integer; a bad part throws and SetSelection wraps the
        ''' error.
        ''' </summary>
        Private Sub FillIndexSet(data As String())
            Me.m_IndexInterval = False
            Dim indexValue As Integer
            For Each item As String In data
                indexValue = CInt(item)
                Me.Indexes.Add(Me.Indexes.Count, indexValue)
            Next
        End Sub

        ''' <summary>
        ''' An inherited property under a network variable reuses the variable's format object;
        ''' otherwise, or when that is Nothing, the format is looked up by type index and scope.
        ''' Setting Format decodes the current bytes, and Name is then taken from the format's name.
        ''' </summary>
        Public Sub SetFormat()
            Try
                ' IIf evaluates both branches, so Me.File must be set here whatever the scope.
                Dim programId As ProgramIdInfo = IIf(Me.TypeScope = FileScope.Standard, ProgramIdInfo.Empty, Me.File.ProgramId)
                If Me.Inherited AndAlso Me.Parent IsNot Nothing AndAlso TypeOf Me.Parent Is NetworkVariable Then
                    Me.Format = CType(Me.Parent, NetworkVariable).Format
                End If
                If Me.Format Is Nothing Then
                    Me.Format = New TypeFormatInfo(Me.TypeIndex, Me.TypeScope, programId, TypeTreeSource.ConfigurationProperty)
                End If

                Me.Name = Me.FormatName

            Catch e As Exception
                Dim xifException As New InvalidXifFormatException(String.Format("ConfigProperty (TypeIndex:={0} in File := {1}) 's drf properties cannot be set by the input value '{2}'. The error was:", Me.TypeIndex, Me.File.Name, Me.Value), e)
                ErrorManager.LogErrorBackgroundOnly(xifException)
                Throw xifException
            End Try
        End Sub

        Public Function GetTypeFromProfile() As TypeFormatInfo
            ' Unlike SetFormat, the program id is always the file's, even for standard scope, and
            ' the result is not stored on this property.
            Return New TypeFormatInfo(Me.TypeIndex, Me.TypeScope, Me.File.ProgramId, TypeTreeSource.ConfigurationProperty)
        End Function


        Public Overrides Function ToString() As String
            Dim output As String
            If TypeOf Me.Parent Is NetworkVariable Then
                ' Diagnostic text; the parent-specific variants add the parent's name and index,
                ' the parentless one adds read/write state and SortKey.
                output = Me.Name & ": " & Me.GetDefinitionStringWithoutSelection()(0) & ":Offset: " & Me.Offset & "; SortValue:" & Me.SortValue & "Index: " & Me.Index & "; Value: " & Me.Value & "; nv name: " & DirectCast(Me.Parent, NetworkVariable).ProgrammaticName & "; nvIndex: " & DirectCast(Me.Parent, NetworkVariable).Table.Index
            ElseIf TypeOf Me.Parent Is LonMarkObject Then
                output = Me.Name & ": " & Me.GetDefinitionStringWithoutSelection()(0) & ":Offset: " & Me.Offset & "; SortValue:" & Me.SortValue & "Index: " & Me.Index & "; Value: " & Me.Value & "; lmo name: " & DirectCast(Me.Parent, LonMarkObject).ProgrammaticName & "; lmoIndex: " & DirectCast(Me.Parent, LonMarkObject).Index
            Else
                output = Me.Name & ": " & Me.GetDefinitionStringWithoutSelection()(0) & ":Offset: " & Me.Offset & "; SortValue:" & Me.SortValue & If(IsReadOnly(), "ReadOnly", "ReadWrite") & "Index: " & Me.Index & "; SortKey: " & Me.SortKey & "; Value: " & Me.Value

            End If
            Return output
        End Function

        Private Sub UpdateRawValue()
            If Me.m_Format Is Nothing Then
                Exit Sub
            End If

            ' A numeric zero under the ASCII-string format is turned into an empty string; the
            ' assignment re-enters the Value setter, which runs this method again with the string.
            If Me.Value.Equals(0.0) AndAlso (Me.m_Format.FormatName = "SNVT_str_asc") Then
                Me.Value = String.Empty
            End If

            ' If the type tree rejects the value, the value is decoded again from the current
            ' bytes and the error is raised.
            Try
                Me.m_Format.TypeRootNode.Value = Me.Value
            Catch ex As Exception
                Me.UpdateValue(False)
                Throw
            End Try
            ' The encoded bytes replace the buffer without decoding again, because Value already
            ' holds what was encoded.
            Me.SetRawValues(Me.m_Format.TypeRootNode.RawValue, False)
        End Sub

        Private Sub ConvertToArray(value As String)
            If String.IsNullOrEmpty(value) Then Exit Sub

            ' Empty text leaves the buffer as it was; otherwise a new buffer of Length bytes
            ' replaces it.
            m_DefaultValues = Tools.ConvertToArray(value, Me.Length)
        End Sub

        Private Function LoadFptObject() As Braretix.Network.Data.Lon.Drf.ProfileConfigurationProperty
            Try

                ' Device scope has no profile entry. Object scope uses member number 0 and the
                ' parent object's type; variable scope uses the variable's member number and the
                ' type of the object it belongs to. A parent of the wrong type makes the cast fail
                ' and the result is Nothing.
                Select Case Me.ObjectScope
                    Case ConfigPropertyObjectScope.Device
                        Exit Function
                    Case ConfigPropertyObjectScope.Object
                        Dim lmo As LonMarkObject = CType(Me.Parent, LonMarkObject)
                        Return Me.GetFptConfigurationProperty(0, lmo.TypeIndex)
                    Case ConfigPropertyObjectScope.Variable
                        Dim nv As NetworkVariable = CType(Me.Parent, NetworkVariable)
                        Return Me.GetFptConfigurationProperty(nv.LonMarkMemberNumber, Me.File.LonMarkObjects(nv.LonMarkObjectNumber).TypeIndex)
                End Select
                Return Nothing
            Catch e As Exception

            End Try

            Return Nothing
        End Function

        Private Function GetFptConfigurationProperty(lmoMemberNumber As Integer, lmoTypeIndex As Integer) As ProfileConfigurationProperty

            ' Profiles are searched in the order DrfManager returns them and the first match wins;
            ' a profile without the object type throws inside the loop and is skipped.
            Dim profileFiles As List(Of ProfileFile) = DrfManager.GetAllFiles(Of ProfileFile)(Me.File.ProgramId, True)
            For Each profile As ProfileFile In profileFiles
                Try
                    Dim lmo As ProfileLonMarkObject = profile.LonMarkObjects(lmoTypeIndex)
                    For Each item As ProfileConfigurationProperty In lmo.ConfigurationProperties
                        ' A match needs the same member number, type index and type scope.
                        If item.LonMarkMemberNumber = lmoMemberNumber AndAlso item.TypeIndex = Me.TypeIndex AndAlso item.TypeScope = Me.TypeScope Then
                            Return item
                        End If
                    Next
                Catch e As Exception
                    ' If this is a problem, it will be caught later..

                End Try
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Writes default bytes into a caller-supplied file image. A multiple property delegates to
        ''' every element, a single one with an element delegates to the first, and only a leaf
        ''' copies its own buffer at Offset.
        ''' </summary>
        Public Sub WriteDefaultValues(values As Byte())
            If Me.Multiple Then
                For Each cp As ConfigurationProperty In Me.ConfigurationProperties
                    cp.WriteDefaultValues(values)
                Next
            ElseIf Me.ConfigurationProperties IsNot Nothing AndAlso Me.ConfigurationProperties.Count > 0 Then
                Me.ConfigurationProperties(0).WriteDefaultValues(values)
            Else
                Try
                    Array.Copy(Me.DefaultValues, 0, values, Me.Offset, Me.DefaultValues.Length)
                Catch e As Exception
                    Console.WriteLine(e.ToString())
                    Throw
                End Try
            End If
        End Sub

        ''' <summary>
        ''' When the Line raises CommandingAction under an object parent, the Selection column is
        ''' refreshed with the object's current index.
        ''' </summary>
        Private Sub Line_CommandingAction(sender As Object, e As EventArgs) Handles m_Line.CommandingAction
            If Me.Parent IsNot Nothing AndAlso TypeOf Me.Parent Is LonMarkObject Then
                Me.Line(LineValueIndex.Selection).Value = CType(Me.Parent, LonMarkObject).Index
            End If

        End Sub

        ''' <summary>
        ''' Assigns scope and target array from the parent. Read-only flags choose the ReadOnly
        ''' array, otherwise ReadAndWrite; a property without an object or variable parent becomes
        ''' device scope in the Nci array.
        ''' </summary>
        Public Sub InitializeObjectIndex()
            Me.FileIndex = IIf(IsReadOnly(), ConfigurationPropertyFileIndex.ReadOnly, ConfigurationPropertyFileIndex.ReadAndWrite)

            Select Case True
                Case TypeOf Me.Parent Is LonMarkObject
                    Dim lmo As LonMarkObject = CType(Me.Parent, LonMarkObject)
                    Me.ObjectScope = ConfigPropertyObjectScope.Object

                    If Me.Table IsNot Nothing Then
                        Me.Table.Indexes.Add(Me.Table.Indexes.Count(), lmo.Index)
                        Me.Table.ObjectScope = Me.ObjectScope
                        Me.Table.SortValue = Me.Table.SortValue

                        ' The sort value is the table's value plus the parent index as four
                        ' digits, e.g. table "A" and index 7 give "A0007", so elements of one
                        ' table sort by index.
                        Me.SortValue = Me.Table.SortValue + lmo.Index.ToString("0000")
                    End If


                Case TypeOf Me.Parent Is NetworkVariable
                    Dim nv As NetworkVariable = CType(Me.Parent, NetworkVariable)
                    Me.ObjectScope = ConfigPropertyObjectScope.Variable

                    If Me.Table IsNot Nothing Then

                        Me.Table.Indexes.Add(Me.Table.Indexes.Count(), nv.Index)
                        Me.Table.ObjectScope = Me.ObjectScope
                        Me.Table.SortValue = Me.Table.SortValue

                        Me.SortValue = Me.Table.SortValue + nv.Index.ToString("0000")
                    End If


                Case Else
                    Me.ObjectScope = ConfigPropertyObjectScope.Device
                    Me.FileIndex = ConfigurationPropertyFileIndex.Nci
            End Select

        End Sub

        Private Function GetFullRawValue(value As String) As String
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            Else
                ' Prefixes zero characters and then keeps the rightmost Length * 2 hex digits, one
                ' pair per byte.
                Dim returnValue As String = String.Join("", Tools.GetArrayWithDefault(Me.Length * 2, "0", "0"c)) & value
                Return returnValue.Substring(returnValue.Length - (Me.Length * 2))
            End If
        End Function

        Private Function GetFullValue(value As String) As String
            ' Concatenating with an empty string turns a Nothing argument into "" instead of
            ' Nothing.
            Return value & String.Empty
        End Function
    End Class

End Namespace
