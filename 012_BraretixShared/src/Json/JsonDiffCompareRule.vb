' Base for rules that decide whether two JSON tokens at a matching path are equal. Subclasses
' implement AreEqual, which also receives the analyzer running the diff.
Imports Braretix.[Shared].Tools

Namespace Json
<SingleUsageRule()> _
Public MustInherit Class JsonDiffCompareRule
    Inherits JsonDiffRule

#Region "Public methods"
    Public MustOverride Function AreEqual(analyzer As JsonDiffAnalyzer, actual As Newtonsoft.Json.Linq.JToken, expected As Newtonsoft.Json.Linq.JToken) As Boolean
#End Region

#Region "Ctor"
    Public Sub New(path As JsonDiffPath)
        MyBase.New(path)
    End Sub
#End Region
End Class
End Namespace
