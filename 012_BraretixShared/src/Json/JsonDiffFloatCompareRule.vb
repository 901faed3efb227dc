' Treats two JSON numbers as equal when they format identically, rounded to a set number of
' decimals.
Imports Newtonsoft.Json.Linq

Namespace Json
Public Class JsonDiffFloatCompareRule
    Inherits JsonDiffCompareRule

#Region "Private members"
    Private _NumberOfDecimals As Integer
#End Region

#Region "Public properties"
    Public ReadOnly Property NumberOfDecimals As Integer
        Get
            Return _NumberOfDecimals
        End Get
    End Property
#End Region

#Region "Ctor"
    Public Sub New(path As JsonDiffPath, numberOfDecimals As Integer)
        MyBase.New(path)
        _NumberOfDecimals = numberOfDecimals
    End Sub
#End Region

#Region "Public methods"
    Public Overrides Function AreEqual(analyzer As JsonDiffAnalyzer, actual As Newtonsoft.Json.Linq.JToken, expected As Newtonsoft.Json.Linq.JToken) As Boolean
        Try
            ' With 2 decimals the format is "{0:#,0.##}", so 1.004 and 1.0 both give "1" and
            ' match, while 1.006 gives "1.01"; formatting uses the current culture.
            Dim format As String = "{0:" & Me.GetNumericFormat & "}"
            ' Null becomes NaN, so two nulls match each other but not a number; non-numeric tokens
            ' throw and yield False.
            Dim s As String = String.Format(format, If(actual.Type = JTokenType.Null, Double.NaN, DirectCast(actual, JValue).Value(Of Double)))
            Dim e As String = String.Format(format, If(expected.Type = JTokenType.Null, Double.NaN, DirectCast(expected, JValue).Value(Of Double)))
            Return String.Equals(s, e)
        Catch ex As Exception
        End Try
        Return False
    End Function
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Zero or negative decimals give "#,0", which compares whole numbers only.
    ''' </summary>
    Private Function GetNumericFormat() As String
        Dim str As String = "#,0"
        If NumberOfDecimals > 0 Then
            str = str + "."
            For i As Integer = 0 To Me.NumberOfDecimals - 1
                str = str + "#"
            Next
        End If
        Return str
    End Function
#End Region
End Class
End Namespace
