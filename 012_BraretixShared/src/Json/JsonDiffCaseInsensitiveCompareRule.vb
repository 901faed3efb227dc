' Compares two JSON values by their string form, ordinal and ignoring case, so "ABC" equals "abc".
Namespace Json
Public Class JsonDiffCaseInsensitiveCompareRule
    Inherits JsonDiffCompareRule

#Region "Ctor"
    Public Sub New(path As JsonDiffPath)
        MyBase.New(path)
    End Sub
#End Region

#Region "Public methods"
    Public Overrides Function AreEqual(analyzer As JsonDiffAnalyzer, actual As Newtonsoft.Json.Linq.JToken, expected As Newtonsoft.Json.Linq.JToken) As Boolean
        Try
            ' Two JSON nulls both convert to Nothing and compare equal; a token that is not a
            ' JValue throws and ends up as False.
            Return String.Equals(CStr(DirectCast(actual, Newtonsoft.Json.Linq.JValue).Value), CStr(DirectCast(expected, Newtonsoft.Json.Linq.JValue).Value), StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
        End Try
        Return False
    End Function
#End Region
End Class
End Namespace
