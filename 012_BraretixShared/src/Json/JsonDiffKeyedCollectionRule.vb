' Rule carrying only a path; the rule's type alone marks the matched node.
Imports Braretix.[Shared].Tools

Namespace Json
<SingleUsageRule()> _
Public Class JsonDiffKeyedCollectionRule
    Inherits JsonDiffRule

#Region "Ctor"
    Public Sub New(path As JsonDiffPath)
        MyBase.New(path)
    End Sub
#End Region
End Class
End Namespace
