' Rule carrying only a path; the rule's type alone tells the diff what to do there.
Imports Braretix.[Shared].Tools

Namespace Json
<SingleUsageRule()> _
Public Class JsonDiffIgnoreRule
    Inherits JsonDiffRule

#Region "Ctor"
    Public Sub New(path As JsonDiffPath)
        MyBase.New(path)
    End Sub
#End Region
End Class
End Namespace
