' Path matcher that tests concrete JSON paths against a regular expression with optional regex
' options.
Imports System.Text.RegularExpressions

Namespace Json
Public Class JsonDiffRegExPath
    Inherits JsonDiffPath

#Region "Private members"
    Private _Options As RegexOptions
#End Region

#Region "Public properties"
    Public ReadOnly Property Options As RegexOptions
        Get
            Return _Options
        End Get
    End Property
#End Region

#Region "Ctor"
    Public Sub New(value As String)
        Me.New(value, RegexOptions.None)
    End Sub

    Public Sub New(value As String, options As RegexOptions)
        MyBase.New(value)
        _Options = options
    End Sub
#End Region

#Region "Public methods"
    Public Overrides Function Matches(path As String) As Boolean
        ' Match is unanchored, so the pattern "items" also matches "root.items[0]"; use ^ and $
        ' for an exact path.
        Return Regex.IsMatch(path, Me.Value, Me.Options)
    End Function
#End Region
End Class
End Namespace
