''' <summary>
''' Analysis settings; Scope decides whether analysis stops at the first reference found.
''' </summary>
Public Class ReferenceAnalysisOptions

    Public Property Scope As ReferenceAnalysisScope

    Public Property Criterias As ReferenceAnalysisCriterias

End Class
