' Options for one search: where to look, how to match text, and which parts of each object to
' inspect.
Namespace Utils
Public Class SearchParameters
    ''' <summary>
    ''' By default only the current document's properties and object types are searched.
    ''' </summary>
    Public Property Location As SearchLocation = SearchLocation.CurrentDocument
    Public Property MatchCase As Boolean
    Public Property MatchWholeWord As Boolean
    Public Property SearchInProperties As Boolean = True
    Public Property SearchInObjectType As Boolean = True
    Public Property SearchInPorts As Boolean
    Public Property SearchInResourceProperties As Boolean
    Public Property UseRegularExpressions As Boolean
End Class
End Namespace
