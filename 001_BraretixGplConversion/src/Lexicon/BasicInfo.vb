' Keeps a conversion's collected info entries and a flags-style status, where InError checks only
' whether the Error bit is set in Result.
Imports Braretix.Shared

Namespace Lexicon
    Public Class BasicInfo
        Public Property Infos As List(Of LexiconConversionInfoArgs) = New List(Of LexiconConversionInfoArgs)
        Public Property Result As LexiconConversionStatus = LexiconConversionStatus.None

        Public Overridable Function InError() As Boolean
            Return (Result And LexiconConversionStatus.Error) = LexiconConversionStatus.Error
        End Function
    End Class
End Namespace
