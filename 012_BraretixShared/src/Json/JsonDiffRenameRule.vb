' Rule tying a JSON path to a new name. It carries the SingleUsageRule attribute and stores the
' target name for whatever applies the rule.
Imports Braretix.[Shared].Tools

Namespace Json
<SingleUsageRule()> _
Public Class JsonDiffRenameRule
    Inherits JsonDiffRule

#Region "Private members"
    Private _NewName As String
#End Region

#Region "Public properties"
    Public ReadOnly Property NewName As String
        Get
            Return _NewName
        End Get
    End Property
#End Region

#Region "Ctor"
    Public Sub New(path As JsonDiffPath, newName As String)
        MyBase.New(path)
        _NewName = newName
    End Sub
#End Region
End Class
End Namespace
