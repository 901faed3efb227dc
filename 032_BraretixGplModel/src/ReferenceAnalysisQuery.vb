''' <summary>
''' Input to ReferenceAnalyzer.Analyze: the items to check and their options.
''' </summary>
Public Class ReferenceAnalysisQuery

    Property Options As ReferenceAnalysisOptions

    Property Referenceables As List(Of IReferenceable)

End Class
