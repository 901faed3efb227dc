' Rule tying a JSON path to a diff mode. It carries the SingleUsageRule attribute and stores only
' those two values.
Imports Braretix.[Shared].Tools

Namespace Json
<SingleUsageRule()> _
Public Class JsonDiffModeRule
    Inherits JsonDiffRule

#Region "Private members"
    Private _Mode As JsonDiffMode
#End Region

#Region "Public properties"
    Public ReadOnly Property Mode As JsonDiffMode
        Get
            Return _Mode
        End Get
    End Property
#End Region

#Region "Ctor"
    Public Sub New(path As JsonDiffPath, mode As JsonDiffMode)
        MyBase.New(path)
        _Mode = mode
    End Sub
#End Region
End Class
End Namespace
