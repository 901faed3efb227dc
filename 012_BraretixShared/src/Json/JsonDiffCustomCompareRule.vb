' Turns a caller-supplied function into the comparison for a JsonDiffCompareRule. The constructor
' hands the path to the base class and keeps the function, and AreEqual forwards the analyzer and
' both tokens to it, turning any exception into False.
Namespace Json
''' <summary>
''' Lets the caller supply the equality test for paths matching Path.
''' </summary>
Public Class JsonDiffCustomCompareRule
    Inherits JsonDiffCompareRule

#Region "Private members"
    Private _EqualityCallback As Func(Of JsonDiffAnalyzer, Newtonsoft.Json.Linq.JToken, Newtonsoft.Json.Linq.JToken, Boolean)
#End Region

#Region "Private properties"
    Private Property EqualityCallback As Func(Of JsonDiffAnalyzer, Newtonsoft.Json.Linq.JToken, Newtonsoft.Json.Linq.JToken, Boolean)
        Get
            Return _EqualityCallback
        End Get
        Set(value As Func(Of JsonDiffAnalyzer, Newtonsoft.Json.Linq.JToken, Newtonsoft.Json.Linq.JToken, Boolean))
            _EqualityCallback = value
        End Set
    End Property
#End Region

#Region "Ctor"
    ''' <summary>
    ''' equalCallback is stored as is and is not checked for Nothing here, so a Nothing callback
    ''' makes every AreEqual call return False.
    ''' </summary>
    Public Sub New(path As JsonDiffPath, equalCallback As Func(Of JsonDiffAnalyzer, Newtonsoft.Json.Linq.JToken, Newtonsoft.Json.Linq.JToken, Boolean))
        MyBase.New(path)
        Me.EqualityCallback = equalCallback
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' The callback gets its arguments in this method's order: analyzer, then actual, then
    ''' expected.
    ''' </summary>
    Public Overrides Function AreEqual(analyzer As JsonDiffAnalyzer, actual As Newtonsoft.Json.Linq.JToken, expected As Newtonsoft.Json.Linq.JToken) As Boolean
        Try
            ' A throwing or missing callback counts as unequal.
            Return Me.EqualityCallback.Invoke(analyzer, actual, expected)
        Catch ex As Exception
        End Try
        ' Reached only after an exception is caught, because a normal return leaves from inside
        ' the Try.
        Return False
    End Function
#End Region
End Class
End Namespace
