' Defines path matchers that decide whether an entry path fits a stored pattern: subclasses
' implement Matches against the read-only Value set at construction. The literal form compares
' whole strings with a chosen StringComparison, and the regex form treats Value as a regular
' expression pattern.
Imports System.Text.RegularExpressions

Namespace Tools
    Public MustInherit Class ZipDiffPath
        Public MustOverride Function Matches(ByVal path As String) As Boolean

        Private _Value As String

        Public ReadOnly Property Value() As String
            Get
                Return _Value
            End Get
        End Property

        Public Sub New(ByVal value As String)
            _Value = value
        End Sub
    End Class

    Public Class ZipDiffLiteralPath
        Inherits ZipDiffPath

        Private _Comparison As StringComparison

        Public ReadOnly Property Comparison() As StringComparison
            Get
                Return _Comparison
            End Get
        End Property

        Public Sub New(ByVal value As String)
            ' Without an explicit comparison, matching is ordinal and therefore case-sensitive.
            Me.New(value, StringComparison.Ordinal)
        End Sub

        Public Sub New(ByVal value As String, ByVal comparison As StringComparison)
            MyBase.New(value)

            _Comparison = comparison
        End Sub

        Public Overrides Function Matches(ByVal path As String) As Boolean
            Return String.Equals(path, Value, Comparison)
        End Function
    End Class

    Public Class ZipDiffRegExPath
        Inherits ZipDiffPath

        Private _Options As RegexOptions

        Public ReadOnly Property Options() As RegexOptions
            Get
                Return _Options
            End Get
        End Property

        Public Sub New(ByVal value As String)
            Me.New(value, RegexOptions.None)
        End Sub

        Public Sub New(ByVal value As String, ByVal options As RegexOptions)
            MyBase.New(value)

            _Options = options
        End Sub

        Public Overrides Function Matches(ByVal path As String) As Boolean
            ' Value is parsed as a regular expression on each call; IsMatch succeeds on a match
            ' anywhere in the path unless the pattern is anchored.
            Return Regex.IsMatch(path, Value, Options)
        End Function
    End Class
End Namespace
