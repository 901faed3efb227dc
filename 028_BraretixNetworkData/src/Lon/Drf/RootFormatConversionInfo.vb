Option Explicit On
Option Strict On

Namespace Lon.Drf
    ''' <summary>
    ''' One named format of a type. Its format string is parsed into a root multiplier and offset
    ''' plus per-field conversions.
    ''' </summary>
    Public Class RootFormatConversionInfo
        Inherits FormatConversionInfo

#Region "Fields"

        Private m_FormatName As String
        Private m_Fields As Dictionary(Of String, FieldFormatConversionInfo)
        Private m_IsDefault As Boolean
        Private m_Converter As FormatConverter

#End Region

#Region "Properties"

        Public ReadOnly Property FormatName() As String
            Get
                Return m_FormatName
            End Get
        End Property

        ''' <summary>
        ''' All conversions for specifics fields of the root node
        ''' </summary>
        Public ReadOnly Property Fields() As Dictionary(Of String, FieldFormatConversionInfo)
            Get
                If m_Fields Is Nothing Then
                    m_Fields = New Dictionary(Of String, FieldFormatConversionInfo)
                End If
                Return m_Fields
            End Get
        End Property

        ''' <summary>
        ''' Only one format should return true within the same TypeProperty in the same ProgramId
        ''' </summary>
        Public Property IsDefault() As Boolean
            Get
                Return m_IsDefault
            End Get
            Friend Set(ByVal value As Boolean)
                m_IsDefault = value
            End Set
        End Property

        Public ReadOnly Property IsBaseFormat() As Boolean
            Get
                ' Names without "#", or ending in "#si" or "#us" in any case, count as base
                ' formats. For example, "x#SI" is a base format and "x#alt" is not.
                If m_FormatName.Contains("#") = False Then
                    Return True
                End If
                If m_FormatName.ToLower().EndsWith("#si") = True Then
                    Return True
                End If
                If m_FormatName.ToLower().EndsWith("#us") = True Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property MeasurementSystem() As MeasurementSystem
            Get
                ' Contains is used rather than EndsWith, so any name holding "#us" anywhere reads
                ' as US. All other names read as metric.
                If m_FormatName.ToLower().Contains("#us") = True Then
                    Return Braretix.Network.Data.MeasurementSystem.US
                End If
                Return Braretix.Network.Data.MeasurementSystem.Metric
            End Get
        End Property

        Public Overrides ReadOnly Property FormatConverter() As FormatConverter
            Get
                Return m_Converter
            End Get
        End Property

        Public Overrides ReadOnly Property Units() As String
            Get
                Dim rtnValue As String
                ' A language index of zero or below skips the resource lookup. An empty or missing
                ' resource string falls back to the units of the type's root node. With no root
                ' node the result may be empty or Nothing.
                If LanguageIndex <= 0 Then
                    rtnValue = String.Empty
                Else
                    rtnValue = DrfManager.GetResourceString(LanguageScope, ProgramId, LanguageIndex)
                End If
                If String.IsNullOrEmpty(rtnValue) Then
                    Dim rootNode As TreeNodeBase = Me.FormatConverter.TypeRootNode
                    If rootNode IsNot Nothing Then
                        rtnValue = rootNode.NodeInfo.Units
                    End If
                End If
                Return rtnValue
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal converter As FormatConverter, ByVal formatName As String, ByVal formatString As String, ByVal programId As ProgramIdInfo, ByVal isDefault As Boolean)
            m_FormatName = formatName
            m_IsDefault = isDefault
            m_Converter = converter
            Me.ProgramId = programId
            Dim exponent As Integer
            Dim fieldName As String
            Dim langIndex As Integer
            Dim langScope As Integer
            Dim formatMatches As System.Text.RegularExpressions.MatchCollection

            Dim pattern As String
            ' Each match is an optional field name, "*" and a multiplier, an optional "e"
            ' exponent, an optional signed offset and an optional "(scope:index)" language
            ' reference. For "*0.1e1-40(1:5)" the root gets multiplier 0.1 * 10 = 1, offset -40,
            ' scope 1 and index 5.
            pattern = "(?<FieldName>[\w\[\]\d\.]*)?"
            pattern &= "\*(?<Multiplier>\d*(\.\d*)?)"
            pattern &= "(?:e(?<Exponent>(\-|\+)?\d*))?"
            pattern &= "((?<Offset>(?:\+|\-)\d*(?:\.\d*)?))?"
            pattern &= "(?:\((?<LangScope>\d)\:(?<LangIndex>\d*)\))?"

            formatMatches = System.Text.RegularExpressions.Regex.Matches(formatString, pattern, System.Text.RegularExpressions.RegexOptions.Compiled Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            Dim multiplierString As String
            Dim multiplierValue As Double = 1R
            Dim offsetString As String
            Dim offsetValue As Double


            For Each formatMatch As System.Text.RegularExpressions.Match In formatMatches
                fieldName = formatMatch.Groups("FieldName").Value
                exponent = CInt(IIf(String.IsNullOrEmpty(formatMatch.Groups("Exponent").Value), 0, formatMatch.Groups("Exponent").Value))
                langScope = CInt(IIf(String.IsNullOrEmpty(formatMatch.Groups("LangScope").Value), 0, formatMatch.Groups("LangScope").Value))
                langIndex = CInt(IIf(String.IsNullOrEmpty(formatMatch.Groups("LangIndex").Value), 0, formatMatch.Groups("LangIndex").Value))
                multiplierString = formatMatch.Groups("Multiplier").Value
                ' The "." is swapped for the current culture's decimal separator because parsing
                ' uses the current culture. Without the swap, "0.1" would misparse under a culture
                ' that uses ",".
                multiplierString = multiplierString.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                If Not Double.TryParse(multiplierString, multiplierValue) Then
                    multiplierValue = 1R
                End If
                ' The exponent defaults to 0, which leaves the multiplier unchanged. For example,
                ' "2.5" with exponent -1 gives 0.25.
                multiplierValue *= CDbl(Math.Pow(10, exponent))

                ' A missing offset becomes "0".
                offsetString = CStr(IIf(String.IsNullOrEmpty(formatMatch.Groups("Offset").Value), 0, formatMatch.Groups("Offset").Value))
                offsetString = offsetString.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                Double.TryParse(offsetString, offsetValue)

                ' A later root entry overwrites an earlier one.
                If String.IsNullOrEmpty(fieldName) Then
                    'It is a root node: set the multiplier/offset
                    Me.Multiplier = multiplierValue
                    Me.Offset = offsetValue
                    Me.LanguageScope = CType(langScope, FileScope)
                    Me.LanguageIndex = langIndex
                Else
                    'It is a field node: store it in a hash table
                    Dim fieldInfo As New FieldFormatConversionInfo(Me, fieldName, multiplierValue, offsetValue, CType(langScope, FileScope), langIndex, Me.ProgramId)
                    ' Field keys are lower-cased. Naming the same field twice in one format string
                    ' makes Add throw.
                    Fields.Add(fieldName.ToLower(), fieldInfo)
                End If
            Next
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' With no entry for the field, the value comes back unchanged; the root multiplier and
        ''' offset are not applied. fieldName must not be Nothing.
        ''' </summary>
        Public Overloads Function ConvertValueFromBase(ByVal value As Double, ByVal fieldName As String) As Double
            If m_Fields Is Nothing Then
                Return value
            End If
            If Not m_Fields.ContainsKey(fieldName.ToLower()) Then
                Return value
            End If
            Dim fieldInfo As FieldFormatConversionInfo = m_Fields.Item(fieldName.ToLower())
            Return fieldInfo.ConvertValueFromBase(value)
        End Function

        Public Overloads Function ConvertValueToBase(ByVal value As Double, ByVal fieldName As String) As Double
            If m_Fields Is Nothing Then
                Return value
            End If
            If Not m_Fields.ContainsKey(fieldName.ToLower()) Then
                Return value
            End If
            Dim fieldInfo As FieldFormatConversionInfo = m_Fields.Item(fieldName.ToLower())
            Return fieldInfo.ConvertValueToBase(value)
        End Function

        Public Function GetUnits() As String
            Return Me.Units
        End Function

        ''' <summary>
        ''' Unknown fields give an empty string rather than the root units.
        ''' </summary>
        Public Function GetUnits(ByVal fieldName As String) As String
            If m_Fields Is Nothing OrElse m_Fields.ContainsKey(fieldName.ToLower()) = False Then
                Return String.Empty
            End If
            Return m_Fields.Item(fieldName.ToLower()).Units
        End Function

#End Region

    End Class
End Namespace
