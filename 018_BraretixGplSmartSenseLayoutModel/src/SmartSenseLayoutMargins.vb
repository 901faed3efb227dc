' Represents four-sided margins as SmartSenseLayoutExtent values and converts them to and from a
' short comma-separated text form. The three constructors mirror the three text forms: one value
' for all sides, a horizontal and vertical pair, or left, top, right, bottom. ToXmlValue writes
' the shortest form the four values allow. FromXmlValue chooses the constructor by which named
' group of MargingsPattern matched.
Imports Braretix.Shared.Tools
Imports System
Imports System.Text.RegularExpressions

Public NotInheritable Class SmartSenseLayoutMargins

#Region "Public Const Fields"

    ''' <summary>
    '''   Provides Regex Pattern to check the content of a xml string and retrieve Margins values depending on
    '''   the kind of defined margins. Pattern is defined by :
    '''   <list type="bullet">
    '''     <item>All (All Margins) : <extent></item>
    '''     <item>Horizontal, Vertical (Horizontal Vertival Margins) : <horiz, vert></item>
    '''     <item>Left, Top, Right, Bottom (Left Top Right Bottom Margins) : <l, t, r, b></item>
    '''   </list>
    ''' </summary>
    Public Const MargingsPattern As String = "(?:^" & AllMarginsPattern & ")|(?:^" & HorizontalVerticalMargingsPattern & ")|(?:^" & LeftTopRightBottomMargingsPattern & ")"

    ''' <summary>
    ''' The value may not contain whitespace, commas or '|', so only a single token without a
    ''' separator matches here; this alternative is tried first in MargingsPattern.
    ''' </summary>
    Public Const AllMarginsPattern As String = "(?<All>[^\s|,]+)$"

    ''' <summary>
    ''' Both parts use *, so either may be empty, as in ', 5'; the lazy \s*? allows spaces around
    ''' the comma, as in '5, 10'.
    ''' </summary>
    Public Const HorizontalVerticalMargingsPattern As String = "(?<Horizontal>[^\s|^,]*)(?:\s*?),(?:\s*?)(?<Vertical>[^\s|^,]*)$"

    ''' <summary>
    ''' Each of the four parts needs at least one character; '1, 2, 3, 4' fails the two-value
    ''' alternative, which allows only one comma before $, and matches here.
    ''' </summary>
    Public Const LeftTopRightBottomMargingsPattern As String = "(?<Left>[^\s|^,]+)(?:\s*?),(?:\s*?)(?<Top>[^\s|^,]+)(?:\s*?),(?:\s*?)(?<Right>[^\s|^,]+)(?:\s*?),(?:\s*?)(?<Bottom>[^\s|^,]+)$"

#End Region

#Region "Public Properties"

    Public ReadOnly Property Left As SmartSenseLayoutExtent
        Get
            Return m_Left
        End Get
    End Property
    Private m_Left As SmartSenseLayoutExtent

    Public ReadOnly Property Top As SmartSenseLayoutExtent
        Get
            Return m_Top
        End Get
    End Property
    Private m_Top As SmartSenseLayoutExtent

    Public ReadOnly Property Right As SmartSenseLayoutExtent
        Get
            Return m_Right
        End Get
    End Property
    Private m_Right As SmartSenseLayoutExtent

    Public ReadOnly Property Bottom As SmartSenseLayoutExtent
        Get
            Return m_Bottom
        End Get
    End Property
    Private m_Bottom As SmartSenseLayoutExtent

#End Region

#Region "Ctors"

    Public Sub New(all As SmartSenseLayoutExtent)
        m_Left = all
        m_Top = all
        m_Right = all
        m_Bottom = all
    End Sub

    Public Sub New(horizontal As SmartSenseLayoutExtent, vertical As SmartSenseLayoutExtent)
        m_Left = horizontal
        m_Top = vertical
        m_Right = horizontal
        m_Bottom = vertical
    End Sub

    Public Sub New(left As SmartSenseLayoutExtent, top As SmartSenseLayoutExtent, right As SmartSenseLayoutExtent, bottom As SmartSenseLayoutExtent)
        m_Left = left
        m_Top = top
        m_Right = right
        m_Bottom = bottom
    End Sub

#End Region

#Region "Public Methods"

    Public Function ToXmlValue() As String
        Dim result As String

        ' Extents are compared with SmartSenseLayoutExtent's = operator; when all four sides
        ' agree, only that one extent's text is written.
        If (m_Left = m_Right AndAlso m_Top = m_Bottom AndAlso m_Left = m_Top) Then
            ' A missing extent is written as 0 in every branch, and 0 alone matches the
            ' single-value pattern.
            Dim extentString = If(m_Left IsNot Nothing, m_Left.ToXmlValue(), "0")

            result = $"{extentString}"
        ElseIf (m_Left = m_Right AndAlso m_Top = m_Bottom) Then
            Dim horizontalString = If(m_Left IsNot Nothing, m_Left.ToXmlValue(), "0")
            Dim verticalString = If(m_Top IsNot Nothing, m_Top.ToXmlValue(), "0")

            result = $"{horizontalString}, {verticalString}"
        Else
            ' Any other combination is written in full, in constructor order: left, top, right,
            ' bottom.
            Dim leftString = If(m_Left IsNot Nothing, m_Left.ToXmlValue(), "0")
            Dim topString = If(m_Top IsNot Nothing, m_Top.ToXmlValue(), "0")
            Dim rightString = If(m_Right IsNot Nothing, m_Right.ToXmlValue(), "0")
            Dim bottomString = If(m_Bottom IsNot Nothing, m_Bottom.ToXmlValue(), "0")

            result = $"{leftString}, {topString}, {rightString}, {bottomString}"
        End If

        Return result
    End Function

    Public Shared Function FromXmlValue(xmlValue As String) As SmartSenseLayoutMargins
        ' Every alternative is anchored with ^ and $, so the whole text must be one of the three
        ' forms.
        Dim m = Regex.Match(xmlValue, MargingsPattern)

        If (Not m.Success) Then
            Throw New ArgumentException($"The xml value '{xmlValue}' is not of {GetType(SmartSenseLayoutMargins).FullName} format", NameOf(xmlValue))
        End If
        Dim result As SmartSenseLayoutMargins = Nothing

        ' Only the named groups of the alternative that matched succeed, so testing All, then
        ' Horizontal, then Left picks the form; '5, 10' fails All and matches Horizontal, giving
        ' left = right = 5 and top = bottom = 10.
        If (m.Groups("All").Success) Then
            Dim allString = m.Groups("All").Value

            result = New SmartSenseLayoutMargins(SmartSenseLayoutExtentHelper.FromXmlValue(allString))
        ElseIf (m.Groups("Horizontal").Success) Then
            Dim horizontalString = m.Groups("Horizontal").Value
            Dim verticalString = m.Groups("Vertical").Value

            result = New SmartSenseLayoutMargins(SmartSenseLayoutExtentHelper.FromXmlValue(horizontalString),
                                                 SmartSenseLayoutExtentHelper.FromXmlValue(verticalString))
        ElseIf (m.Groups("Left").Success) Then
            Dim leftString = m.Groups("Left").Value
            Dim topString = m.Groups("Top").Value
            Dim rightString = m.Groups("Right").Value
            Dim bottomString = m.Groups("Bottom").Value

            result = New SmartSenseLayoutMargins(SmartSenseLayoutExtentHelper.FromXmlValue(leftString),
                                                 SmartSenseLayoutExtentHelper.FromXmlValue(topString),
                                                 SmartSenseLayoutExtentHelper.FromXmlValue(rightString),
                                                 SmartSenseLayoutExtentHelper.FromXmlValue(bottomString))
        End If

        ' After a successful match, one of the three branches has run, so result is set here.
        Return result
    End Function

    Public Overrides Function ToString() As String
        ' ToString returns the same text as ToXmlValue.
        Return ToXmlValue()
    End Function

#End Region

End Class
