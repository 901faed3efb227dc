' Base for path matchers: it keeps the raw pattern text, and each subclass decides through Matches
' whether a concrete path string falls under that pattern.
Namespace Json
Public MustInherit Class JsonDiffPath

#Region "Private members"
    Private _Value As String
#End Region

#Region "PUblic properties"
    Public ReadOnly Property Value As String
        Get
            Return _Value
        End Get
    End Property
#End Region

#Region "Ctor"
    Public Sub New(value As String)
        _Value = value
    End Sub
#End Region

#Region "Public methods"
    Public MustOverride Function Matches(path As String) As Boolean
#End Region
End Class
End Namespace
