' Base of all JSON diff rules. It holds the path matcher that decides where a rule applies, and
' the path is fixed at construction.
Namespace Json
Public MustInherit Class JsonDiffRule

#Region "Private members"
    Private _Path As JsonDiffPath
#End Region

#Region "Public properties"
    Public ReadOnly Property Path As JsonDiffPath
        Get
            Return _Path
        End Get
    End Property
#End Region

#Region "Ctor"
    Public Sub New(path As JsonDiffPath)
        _Path = path
    End Sub
#End Region
End Class
End Namespace
