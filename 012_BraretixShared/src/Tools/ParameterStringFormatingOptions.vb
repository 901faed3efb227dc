' Holds the parameter-string format and three delimiter characters, and turns them into a regular
' expression pattern. Each match of the pattern is one parameter and ends at the parameter
' separator or at the end of the text. Its groups Name, QuotedValue and UnquotedValue hold the
' parts found. ScanningPattern is rebuilt from the current property values on every read, so a
' changed delimiter or format takes effect on the next read.
Namespace Tools

    Public Class ParameterStringFormatingOptions

#Region " Statics, Constants and Members "
        ''' <summary>
        ''' Placeholder {0} is the quotation delimiter and {1} is the parameter separator. With the
        ''' defaults, a;"x y" matches twice: first unquoted a, then quoted x y. An unquoted value
        ''' must start with a non-space character and grows lazily only up to the next separator or
        ''' the end.
        ''' </summary>
        Private Const ValueParametersOnlyPatternFormat As String = "(?:(?:(?:\s*?){0}(?<QuotedValue>.*?){0}(?:\s*?))|(?:(?:\s*?)(?<UnquotedValue>[^\s].*?)(?:\s*?)))(?:{1}|$)"
        ''' <summary>
        ''' Adds placeholder {2}, the name-value separator, and every parameter needs a name of
        ''' non-space characters before it. a=1;b="x y" gives Name a with unquoted 1, then Name b
        ''' with quoted x y.
        ''' </summary>
        Private Const NamedParametersOnlyPatternFormat As String = "(?:(?:\s*?)(?<Name>[^\s]+?)(?:\s*?){2}(?:(?:(?:\s*?){0}(?<QuotedValue>.*?){0}(?:\s*?))|(?:(?:\s*?)(?<UnquotedValue>[^\s].*?)(?:\s*?))))(?:{1}|$)"
        ''' <summary>
        ''' The named alternative is tried first and a name may not contain the quote or the
        ''' parameter separator, so a quoted value is not read as a name and a value parameter is
        ''' not merged into the next name. With defaults, a=1;"x y";b yields Name a with value 1,
        ''' then quoted x y, then unquoted b, and x;b=2 yields unquoted x, then Name b with value 2.
        ''' </summary>
        Private Const NamedAndValueParametersPatternFormat As String = "(?:(?:(?:\s*?)(?<Name>[^\s{0}{1}]+?)(?:\s*?){2}(?:(?:(?:\s*?){0}(?<QuotedValue>.*?){0}(?:\s*?))|(?:(?:\s*?)(?<UnquotedValue>[^\s].*?)(?:\s*?))))|(?:(?:(?:\s*?){0}(?<QuotedValue>.*?){0}(?:\s*?))|(?:(?:\s*?)(?<UnquotedValue>[^\s].*?)(?:\s*?))))(?:{1}|$)"

        Private _Format As ParameterStringFormat
        Private _ParameterSeparator As Char
        Private _NameValueSeparator As Char
        Private _QuotationDelimiter As Char
#End Region

#Region " Constructors "
        ''' <summary>
        ''' The defaults are mixed named and value parameters, ';' between parameters, '=' between a
        ''' name and its value, and '"' around quoted values.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Format = Tools.ParameterStringFormat.NamedAndValueParameters
            Me.ParameterSeparator = ";"c
            Me.NameValueSeparator = "="c
            Me.QuotationDelimiter = """"c
        End Sub
#End Region

#Region " Public Properties "
        Public Property Format() As Tools.ParameterStringFormat
            Get
                Return _Format
            End Get
            Set(ByVal value As Tools.ParameterStringFormat)
                _Format = value
            End Set
        End Property

        Public Property ParameterSeparator() As Char
            Get
                Return _ParameterSeparator
            End Get
            Set(ByVal value As Char)
                _ParameterSeparator = value
            End Set
        End Property

        Public Property NameValueSeparator() As Char
            Get
                Return _NameValueSeparator
            End Get
            Set(ByVal value As Char)
                _NameValueSeparator = value
            End Set
        End Property

        Public Property QuotationDelimiter() As Char
            Get
                Return _QuotationDelimiter
            End Get
            Set(ByVal value As Char)
                _QuotationDelimiter = value
            End Set
        End Property

        ''' <summary>
        ''' Each delimiter goes through Regex.Escape first. Without that, a character such as '|' or
        ''' '.' would act as regex syntax instead of matching itself.
        ''' </summary>
        Public ReadOnly Property ScanningPattern() As String
            Get
                Dim escapedQuotation, escapedNameValueSeparator, escapedParameterSeparator As String
                Dim pattern As String
                escapedQuotation = System.Text.RegularExpressions.Regex.Escape(CStr(Me.QuotationDelimiter))
                escapedNameValueSeparator = System.Text.RegularExpressions.Regex.Escape(CStr(Me.NameValueSeparator))
                escapedParameterSeparator = System.Text.RegularExpressions.Regex.Escape(CStr(Me.ParameterSeparator))
                Select Case Me.Format
                    Case Tools.ParameterStringFormat.ValueParametersOnly
                        pattern = String.Format(ValueParametersOnlyPatternFormat, escapedQuotation, escapedParameterSeparator)
                        Exit Select
                    Case Tools.ParameterStringFormat.NamedParametersOnly
                        pattern = String.Format(NamedParametersOnlyPatternFormat, escapedQuotation, escapedParameterSeparator, escapedNameValueSeparator)
                        Exit Select
                    Case Tools.ParameterStringFormat.NamedAndValueParameters
                        pattern = String.Format(NamedAndValueParametersPatternFormat, escapedQuotation, escapedParameterSeparator, escapedNameValueSeparator)
                        Exit Select
                    ' A Format value outside the three defined members, such as one cast from an
                    ' integer, throws ArgumentException instead of returning a pattern.
                    Case Else
                        Throw New ArgumentException(String.Format("Unknown parameter string format of {0}", Me.Format.ToString))
                End Select
                Return pattern
            End Get
        End Property
#End Region

    End Class

End Namespace
