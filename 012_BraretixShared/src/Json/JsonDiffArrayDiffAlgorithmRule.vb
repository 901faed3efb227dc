' Rule tying a JSON path to an array diff algorithm. It carries the SingleUsageRule attribute and
' only stores the path and the chosen algorithm.
Imports Braretix.[Shared].Tools

Namespace Json
<SingleUsageRule()> _
Public Class JsonDiffArrayDiffAlgorithmRule
    Inherits JsonDiffRule

#Region "Private members"
    Private _Algorithm As JsonArrayDiffAlgorithm
#End Region

#Region "Public properties"
    Public ReadOnly Property Algorithm As JsonArrayDiffAlgorithm
        Get
            Return _Algorithm
        End Get
    End Property
#End Region

#Region "Ctor"
    Public Sub New(path As JsonDiffPath, algorithm As JsonArrayDiffAlgorithm)
        MyBase.New(path)
        _Algorithm = algorithm
    End Sub
#End Region
End Class
End Namespace
