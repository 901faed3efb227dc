' Converts layout extents to and from their XML text forms: a percentage such as "25%", a
' per-mille value such as "250‰", a weight such as "*" or "3*", and a plain absolute number such
' as "120". Each concrete extent class keeps one XmlPattern, which its MatchesXmlValue and its
' shadowing FromXmlValue share, and its ToXmlValue writes the value in that form. The helper's
' FromXmlValue picks the class by testing each pattern in turn, and its From methods build extents
' directly from integers. Absolute and weight extents compare and hash by their exact type and
' value.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text.RegularExpressions

#Region "Base Extent Helper"

Public Class SmartSenseLayoutExtentHelper

    ''' <summary>
    ''' Creates a new layout extent from a xml value.
    ''' </summary>
    ''' <param name="xmlValue">The xml value.</param>
    ''' <returns>The layout extent.</returns>
    Public Shared Function FromXmlValue(ByVal xmlValue As String) As SmartSenseLayoutExtent
        ' The four patterns are disjoint because each text ends differently (%, ‰, * or a digit),
        ' so at most one branch matches; for example "40%" returns a percent extent with value 40.
        If SmartSenseLayoutPercentExtent.MatchesXmlValue(xmlValue) Then
            Return SmartSenseLayoutPercentExtent.FromXmlValue(xmlValue)
        ElseIf SmartSenseLayoutPermilleExtent.MatchesXmlValue(xmlValue) Then
            Return SmartSenseLayoutPermilleExtent.FromXmlValue(xmlValue)
        ElseIf SmartSenseLayoutWeightExtent.MatchesXmlValue(xmlValue) Then
            Return SmartSenseLayoutWeightExtent.FromXmlValue(xmlValue)
        ElseIf SmartSenseLayoutAbsoluteExtent.MatchesXmlValue(xmlValue) Then
            Return SmartSenseLayoutAbsoluteExtent.FromXmlValue(xmlValue)
        End If
        ' Reached for any text that no pattern accepts, such as "12px", "-5" or an empty string; a
        ' Nothing value makes Regex.IsMatch throw ArgumentNullException before this point.
        Throw New ArgumentException(String.Format("The xml value '{0}' is not of a {1} format",
                                           xmlValue, GetType(SmartSenseLayoutExtent).FullName), "xmlValue")
    End Function

    ''' <summary>
    ''' Returns a proportional layout extent in percent [%].
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Shared Function FromPercent(ByVal value As Integer) _
        As SmartSenseLayoutPercentExtent
        Return New SmartSenseLayoutPercentExtent(value)
    End Function

    ''' <summary>
    ''' Returns a proportional layout extent in per mill [‰].
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Shared Function FromPermille(ByVal value As Integer) _
        As SmartSenseLayoutPermilleExtent
        Return New SmartSenseLayoutPermilleExtent(value)
    End Function

    ''' <summary>
    ''' Returns a weight extent.
    ''' </summary>
    ''' <param name="value">The weight value.</param>
    Public Shared Function FromWeight(ByVal value As Integer) As SmartSenseLayoutWeightExtent
        Return New SmartSenseLayoutWeightExtent(value)
    End Function

    ''' <summary>
    ''' Returns an absolute layout extent.
    ''' </summary>
    ''' <param name="value">The absolute value.</param>
    ''' <returns></returns>
    Public Shared Function FromAbsolute(ByVal value As Integer) As SmartSenseLayoutAbsoluteExtent
        Return New SmartSenseLayoutAbsoluteExtent(value)
    End Function

End Class

#End Region

#Region "Proportional extents"

Public NotInheritable Class SmartSenseLayoutPermilleExtent
    Inherits SmartSenseLayoutProportionalExtent

    ''' <summary>
    ''' ToXmlValue writes this after the value, and the pattern requires it as the last character.
    ''' </summary>
    Public Const XmlSuffix As String = "‰"
    Public Const XmlPattern As String = "^(?<Value>\d+)‰$"

    Sub New(ByVal value As Integer)
        ' Passes 1000 to the proportional base together with the value, where the percent class
        ' passes 100.
        MyBase.New(value, 1000)
    End Sub

#Region "Xml conversions"

    Public Overrides Function ToXmlValue() As String
        Return String.Format("{0}{1}", Me.Value, XmlSuffix)
    End Function

    Public Shared Shadows Function FromXmlValue(ByVal xmlValue As String) As SmartSenseLayoutPermilleExtent
        ' An anchored match: "250‰" gives a Value group of "250", while "250 ‰" or "250%" fails
        ' and throws below.
        Dim xmlMatch As Match = Regex.Match(xmlValue, XmlPattern)
        If Not xmlMatch.Success Then
            Throw New ArgumentException(String.Format("The xml value '{0}' is not of {1} format",
                                           xmlValue, GetType(SmartSenseLayoutPermilleExtent).FullName), "xmlValue")
        End If
        ' The group holds only digits, but CInt throws OverflowException for a run too long for an
        ' Integer, such as "3000000000‰".
        Dim value As Integer = CInt(xmlMatch.Groups("Value").Value)
        Return New SmartSenseLayoutPermilleExtent(value)
    End Function

    Public Shared Shadows Function MatchesXmlValue(xmlValue As String) As Boolean
        Return Regex.IsMatch(xmlValue, XmlPattern)
    End Function

#End Region

End Class

Public NotInheritable Class SmartSenseLayoutPercentExtent
    Inherits SmartSenseLayoutProportionalExtent

    Public Const XmlSuffix As String = "%"
    Public Const XmlPattern As String = "^(?<Value>\d+)%$"

    Sub New(ByVal value As Integer)
        MyBase.New(value, 100)
    End Sub

#Region "Xml conversions"

    Public Overrides Function ToXmlValue() As String
        Return String.Format("{0}{1}", Me.Value, XmlSuffix)
    End Function

    Public Shared Shadows Function FromXmlValue(ByVal xmlValue As String) As SmartSenseLayoutPercentExtent
        Dim xmlMatch As Match = Regex.Match(xmlValue, XmlPattern)
        If Not xmlMatch.Success Then
            Throw New ArgumentException(String.Format("The xml value '{0}' is not of {1} format",
                                           xmlValue, GetType(SmartSenseLayoutPercentExtent).FullName), "xmlValue")
        End If
        ' For "25%" the group is "25", which gives a percent extent of 25 that ToXmlValue writes
        ' back as "25%".
        Dim value As Integer = CInt(xmlMatch.Groups("Value").Value)
        Return New SmartSenseLayoutPercentExtent(value)
    End Function

    Public Shared Shadows Function MatchesXmlValue(xmlValue As String) As Boolean
        Return Regex.IsMatch(xmlValue, XmlPattern)
    End Function

#End Region

End Class

#End Region

#Region "Absolute extent"

Public NotInheritable Class SmartSenseLayoutAbsoluteExtent
    Inherits SmartSenseLayoutExtent

    ''' <summary>
    ''' Digits only, with no sign or suffix, so no other extent's text can match it.
    ''' </summary>
    Public Const XmlPattern As String = "^\d+$"

    Public Sub New(ByVal value As Integer)
        MyBase.New(value)
    End Sub

#Region "Xml conversions"

    Public Overrides Function ToXmlValue() As String
        Return Me.Value.ToString()
    End Function

    Public Shared Shadows Function FromXmlValue(ByVal xmlValue As String) As SmartSenseLayoutAbsoluteExtent
        If Not Regex.IsMatch(xmlValue, XmlPattern) Then
            Throw New ArgumentException(String.Format("The xml value '{0}' is not of {1} format",
                                           xmlValue, GetType(SmartSenseLayoutAbsoluteExtent).FullName), "xmlValue")
        End If
        ' Integer.Parse still throws OverflowException when the digits exceed Integer.MaxValue.
        Return New SmartSenseLayoutAbsoluteExtent(Integer.Parse(xmlValue))
    End Function

    Public Shared Shadows Function MatchesXmlValue(xmlValue As String) As Boolean
        Return Regex.IsMatch(xmlValue, XmlPattern)
    End Function

#End Region

#Region "Equals overrides"

    ''' <summary>
    ''' Returns true if 'obj' defines an absolute extent with the same value.
    ''' </summary>
    ''' <param name="other">Another extent.</param>
    Protected Overrides Function InternalEqual(ByVal other As SmartSenseLayoutExtent) As Boolean
        Dim otherAbsolute As SmartSenseLayoutAbsoluteExtent = TryCast(other, SmartSenseLayoutAbsoluteExtent)
        ' Any other extent type, or Nothing, is unequal, even with the same value; for example
        ' absolute 3 differs from weight "3*".
        If otherAbsolute Is Nothing Then
            Return False
        End If
        If Not Me.Value = otherAbsolute.Value Then
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function InternalGetHashCode() As Integer
        ' The type hash goes into the result because InternalEqual also requires the same type;
        ' extents that are equal always share both inputs and so share a hash.
        Return Me.GetType().GetHashCode() Xor Me.Value.GetHashCode()
    End Function

#End Region

End Class

#End Region

#Region "Weight extent"

Public NotInheritable Class SmartSenseLayoutWeightExtent
    Inherits SmartSenseLayoutExtent

    Public Const XmlSuffix As String = "*"
    ''' <summary>
    ''' The digit group may be empty, so "*" alone is valid; the group then succeeds with an empty
    ''' capture, which is why the empty-string test below decides the default.
    ''' </summary>
    Public Const XmlPattern As String = "^(?<Weight>\d*)(?<Suffix>\*)$"

    Sub New()
        ' A bare "*" stands for weight 1.
        MyBase.New(1)
    End Sub

    Sub New(ByVal value As Integer)
        MyBase.New(value)
    End Sub

#Region "Xml conversions"

    Public Overrides Function ToXmlValue() As String
        ' Weight 1 is written in the short "*" form, so "1*" read in is written back as "*", while
        ' "3*" stays "3*".
        If Me.Value = 1 Then
            Return XmlSuffix
        Else
            Return String.Format("{0}{1}", Me.Value, XmlSuffix)
        End If

    End Function

    Public Shared Shadows Function FromXmlValue(ByVal xmlValue As String) As SmartSenseLayoutWeightExtent
        Dim xmlMatch As Match = Regex.Match(xmlValue, XmlPattern)
        If Not xmlMatch.Success Then
            Throw New ArgumentException(String.Format("The xml value '{0}' is not of {1} format",
                                           xmlValue, GetType(SmartSenseLayoutWeightExtent).FullName), "xmlValue")
        End If
        ' For "*" the Weight group captures an empty string, so the parameterless constructor
        ' gives weight 1.
        If (Not xmlMatch.Groups("Weight").Success) OrElse String.IsNullOrEmpty(xmlMatch.Groups("Weight").Value) Then
            Return New SmartSenseLayoutWeightExtent()
        Else
            ' As in the other parsers, CInt throws OverflowException for a digit run that does not
            ' fit in an Integer.
            Dim weight As Integer = CInt(xmlMatch.Groups("Weight").Value)
            Return New SmartSenseLayoutWeightExtent(weight)
        End If
    End Function

    Public Shared Shadows Function MatchesXmlValue(xmlValue As String) As Boolean
        Return Regex.IsMatch(xmlValue, XmlPattern)
    End Function

#End Region

#Region "Equals overrides"

    ''' <summary>
    ''' Returns true if 'obj' defines a weight extent with the same value.
    ''' </summary>
    ''' <param name="other">Another extent.</param>
    Protected Overrides Function InternalEqual(ByVal other As SmartSenseLayoutExtent) As Boolean
        ' A non-weight extent, or Nothing, yields Nothing here and so is unequal.
        Dim otherAbsolute As SmartSenseLayoutWeightExtent = TryCast(other, SmartSenseLayoutWeightExtent)
        If otherAbsolute Is Nothing Then
            Return False
        End If
        If Not Me.Value = otherAbsolute.Value Then
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function InternalGetHashCode() As Integer
        ' Same scheme as the absolute extent, so equal weights always share a hash.
        Return Me.GetType().GetHashCode() Xor Me.Value.GetHashCode()
    End Function

#End Region

End Class

#End Region
