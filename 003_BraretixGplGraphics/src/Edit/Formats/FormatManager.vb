' Keeps one shared set of text layouts and fonts for drawing the editor, with arrays indexed
' directly by enum values, so each enum must number its members from 0 upward without gaps. The
' constructor builds every StringFormat, sizes the font array and derives the Normal and Bold
' fonts from the GlobalManager's font. After that, a "Percent" change on the GlobalManager, or
' assigning Font, rebuilds those two fonts through UpdateFonts. Clone gives a separate manager
' whose formats and fonts are copies, so another thread can draw without sharing GDI objects.
' FormatedText turns numeric strings into display text, with rounding settings taken from the
' GlobalManager.
Imports NLog
Imports Braretix.Gpl.Graphics.Utils
Imports Braretix.Shared.Tools

Namespace Edit.Formats
    Public Class FormatManager
        Implements IDisposable

#Region "Declaration "
        ''' <summary>
        ''' Base point size, reduced in the constructor when the screen DPI is high.
        ''' </summary>
        Protected Const DefaultFontSize As Integer = 7
#End Region

#Region "Property "
        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Edit)
#End Region

#Region "Vars "
        Private m_Fonts() As Font
        Private m_Formats() As StringFormat
        Private m_FontSize As Integer
#End Region

#Region "property  "

        ''' <summary>
        ''' WithEvents, so clearing this field in Dispose also detaches the PropertyChanged handler.
        ''' </summary>
        Private WithEvents m_GlobalManager As GlobalManager

        Default Public ReadOnly Property Format(ByVal index As Enums.Formats) As StringFormat
            Get
                Return CType(m_Formats(index), StringFormat)
            End Get
        End Property

        Public ReadOnly Property FontSize As Integer
            Get
                Return m_FontSize
            End Get
        End Property

        ''' <summary>
        ''' The index is ignored on set: the value always becomes the prototype font, and Normal and
        ''' Bold are rebuilt from its name.
        ''' </summary>
        Public Property Font(ByVal index As Enums.Fonts) As Font
            Get
                Return m_Fonts(index)
            End Get
            Set(ByVal value As Font)
                UpdateFonts(value, m_GlobalManager.Percent)
            End Set
        End Property
#End Region

#Region "SubNew  "
        Sub New(ByVal value As GlobalManager)
            m_GlobalManager = value
            m_FontSize = FormatManager.DefaultFontSize
            ' in order to avoid fonts problems when Windows DPI is greater than 96
            Select Case GlobalManager.SystemPDI.Y
                Case Is > 120 ' avoid problems when the screen resolution is too  high
                    m_FontSize -= 2
                Case Is > 96
                    m_FontSize -= 1
            End Select
            ' Formats are created before the fonts, and UpdateFonts needs the font array to be
            ' sized first.
            LoadFormats()
            ReDim m_Fonts(System.Enum.GetNames(GetType(Enums.Fonts)).Length - 1)
            UpdateFonts(m_GlobalManager.Font, m_GlobalManager.Percent)
        End Sub
#End Region

#Region "Functions "

#Region "Public "

        '> This is intended to help with the usage of multithreading during printing.
        Public Function Clone(ByVal manager As GlobalManager, ByVal zoom As Single) As FormatManager
            ' The new manager first builds its own defaults; SetProperties then replaces them with
            ' copies of this instance's formats and fonts.
            Dim FormatManager As New FormatManager(manager)
            FormatManager.SetProperties(zoom, m_Fonts, m_Formats)
            Return FormatManager
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each Format As Enums.Formats In System.Enum.GetValues(GetType(Enums.Formats))
                ' Entries are set to Nothing after disposal, so calling Dispose a second time
                ' skips them.
                If Not m_Formats(Format) Is Nothing Then
                    m_Formats(Format).Dispose()
                    m_Formats(Format) = Nothing
                End If
            Next
            DisposeFonts()
            m_GlobalManager = Nothing
        End Sub
#End Region

#Region "Protected "
        Protected Sub SetProperties(ByVal zoom As Single, ByVal Fonts() As Font, ByVal formats() As StringFormat)
            ' The IIf condition is the constant True, so _zoom is 1.0 whatever zoom is passed.
            Dim _zoom As Single = IIf(True, 1.0, zoom)
            For Each Format As Graphics.Edit.Enums.Formats In System.Enum.GetValues(GetType(Graphics.Edit.Enums.Formats))
                If Not m_Formats(Format) Is Nothing Then m_Formats(Format).Dispose()
                ' Each format is cloned rather than shared, so the two managers can dispose their
                ' formats independently.
                m_Formats(Format) = CType(formats(Format).Clone, StringFormat)
            Next
            DisposeFonts()
            ' The loop starts at index 1, so the element at index 0 is not replaced here. Each
            ' copied font keeps the source font's style.
            For Font As Integer = 1 To System.Enum.GetNames(GetType(Enums.Fonts)).Length - 1
                m_Fonts(Font) = Me.GetFont(Fonts(Font), FontSize * _zoom, Fonts(Font).Style)
            Next
        End Sub

        Public Sub UpdateProperties(ByVal zoom As Single)
            ' The current prototype is passed back in, and UpdateFonts' identity check keeps it
            ' from being disposed.
            UpdateFonts(Me.Font(Graphics.Edit.Enums.Fonts.Prototype), zoom)
        End Sub
#End Region

#Region "Private "
        Private Sub LoadFormats()
            ReDim m_Formats(System.Enum.GetNames(GetType(Enums.Formats)).Length - 1)
            For Each Format As Enums.Formats In System.Enum.GetValues(GetType(Enums.Formats))
                ' Every format starts with the same no-wrap, vertically centred, ellipsis-trimmed
                ' settings. Only the three below get their own horizontal alignment, and the rest
                ' keep the default, Near.
                m_Formats(Format) = Me.GetFormatText
            Next
            m_Formats(Enums.Formats.OutputPort).Alignment = StringAlignment.Far
            m_Formats(Enums.Formats.InputPort).Alignment = StringAlignment.Near
            m_Formats(Enums.Formats.Header).Alignment = StringAlignment.Center
        End Sub

        Public Function GetFormatText() As StringFormat
            Return New StringFormat() With {.FormatFlags = StringFormatFlags.NoWrap, _
                                            .LineAlignment = StringAlignment.Center, _
                                            .Trimming = StringTrimming.EllipsisPath}
        End Function

        Private Sub DisposeFonts()
            ' Like SetProperties, this starts at index 1, so the element at index 0 is neither
            ' disposed nor cleared.
            For Font As Integer = 1 To System.Enum.GetNames(GetType(Enums.Fonts)).Length - 1
                If Not m_Fonts(Font) Is Nothing Then
                    m_Fonts(Font).Dispose()
                    m_Fonts(Font) = Nothing
                End If
            Next
        End Sub

        Private Sub UpdateFonts(ByVal value As Font, ByVal zoom As Single)
            Dim _zoom As Single = IIf(True, 1.0, zoom)
            ' The old prototype is disposed only when a different font replaces it; passing in the
            ' current prototype leaves it alive.
            If Not m_Fonts(Enums.Fonts.Prototype) Is Nothing AndAlso Not m_Fonts(Enums.Fonts.Prototype) Is value Then
                m_Fonts(Enums.Fonts.Prototype).Dispose()
            End If
            If Not m_Fonts(Enums.Fonts.Normal) Is Nothing Then
                m_Fonts(Enums.Fonts.Normal).Dispose()
            End If
            If Not m_Fonts(Enums.Fonts.Bold) Is Nothing Then
                m_Fonts(Enums.Fonts.Bold).Dispose()
            End If

            m_Fonts(Enums.Fonts.Prototype) = value
            ' value must not be Nothing. Because _zoom is 1.0, both fonts use FontSize: for
            ' example 7 points at 96 DPI, regardless of the zoom.
            m_Fonts(Enums.Fonts.Normal) = New Font(value.Name, FontSize * _zoom, FontStyle.Regular)
            m_Fonts(Enums.Fonts.Bold) = New Font(value.Name, FontSize * _zoom, FontStyle.Bold)
        End Sub

        Private Function GetFont(ByVal f As Font) As Font
            Dim Zoom As Single = IIf(True, 1.0, m_GlobalManager.Percent)
            Return New Font(f.Name, Zoom * FontSize)
        End Function

        Private Function GetFont(ByVal f As Font, ByVal size As Integer, ByVal style As FontStyle) As Font
            Dim Zoom As Single = IIf(True, 1.0, m_GlobalManager.Percent)
            ' The font takes only the name of f; size and style come from the arguments.
            Return New Font(f.Name, size, style)
        End Function
#End Region

        Public Function GetFont(ByVal name As String, ByVal size As Integer, ByVal style As FontStyle) As Font
            Return New Font(name, size, style)
        End Function

#End Region

#Region "Events Subroutines "

        Private Sub m_MouseAgent_PropertyChanged(sender As Object, e As Model.PropertyChangedEventArgs) Handles m_GlobalManager.PropertyChanged
            Select Case e.PropertyName
                ' Only "Percent" is handled, and NewValue must be convertible to Single.
                Case "Percent" : UpdateProperties(CType(e.NewValue, Single))
            End Select
        End Sub

#End Region

#Region "Classes  "
        Public Structure FormatedText
            Public SingleValue As Single
            Public _formatedText As String
            Public FormatedRoundedText As String
            ''' <summary>
            ''' Should be something like "{0:R}{0:U=°C}"
            ''' </summary>
            ''' <remarks></remarks>
            Public Format As String

            Public Sub New(ByVal value As String, formatString As String, roundValue As Boolean, precision As Integer)
                ' A bare {0} becomes {0:R}, so "{0} V" shows a value with round-trip precision,
                ' for example "1.5 V".
                formatString = formatString.Replace("{0}", "{0:R}")
                Format = formatString
                ' For an empty value both texts are empty and SingleValue stays at its default of
                ' 0.
                If String.IsNullOrEmpty(value) Then
                    Me._formatedText = String.Empty
                    FormatedRoundedText = String.Empty
                Else
                    NumberTools.TryParseDouble(value, SingleValue)
                    InitializeFormatedValue()
                    FormatedRoundedText = ToString(roundValue, precision)
                End If
            End Sub

            Public Overrides Function ToString() As String
                Return Me._formatedText
            End Function

            Public Overloads Function ToString(ByVal roundValue As Boolean, ByVal presicion As Integer) As String
                ' When rounding is off, or the value is NaN or infinite, the text comes from
                ' GetFormattedSingle and Format is not used.
                If roundValue AndAlso Not Single.IsNaN(SingleValue) AndAlso Not Single.IsInfinity(SingleValue) Then
                    Return String.Format(Format, PointManager.GetRoundValue(SingleValue, presicion))
                Else
                    Return Model.Shapes.Blocks.PortFormat.GetFormattedSingle(SingleValue, -1)
                End If
            End Function

            Private Sub InitializeFormatedValue()
                ' NaN and infinity skip Format and use GetFormattedSingle instead.
                If Single.IsNaN(SingleValue) OrElse Single.IsInfinity(SingleValue) Then
                    Me._formatedText = Model.Shapes.Blocks.PortFormat.GetFormattedSingle(SingleValue, -1)
                Else
                    Me._formatedText = String.Format(Format, SingleValue)
                End If
            End Sub
        End Structure

#End Region

#Region "Interface "
        Public Function GetFormatedValue(ByVal value As String, ByVal formatString As String) As FormatedText
            Return New FormatedText(value, formatString, Me.m_GlobalManager.PrintRoundValue, Me.m_GlobalManager.RoundValuePrecision)
        End Function

        Public Function GetFormatedValue(ByVal value As Single, ByVal formatString As String, ByVal forcingRound As Boolean) As FormatedText
            ' The value goes through "R" so no digits are lost before parsing. Rounding applies if
            ' either PrintRoundValue or forcingRound is True.
            Return New FormatedText(value.ToString("R"), formatString, If(Me.m_GlobalManager.PrintRoundValue, True, forcingRound), Me.m_GlobalManager.RoundValuePrecision)
        End Function
#End Region

    End Class

End Namespace
