''' ============================================================
''' <summary>
''' ReferenceAnalyzer is an interface to be implmented by classes
''' which could be registered with a ReferenAnalyzer object to 
''' provides explicit reference analysis
''' </summary>
''' ============================================================
Public Interface IReferenceAnalysisHandler
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Analyzes references of an IReferenceable
   ''' </summary>
   ''' <returns>
   ''' True to stop current analysis, False to keep on going
   ''' reference resolution.
   ''' </returns>
   ''' ----------------------------------------------------------------------
   Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, _
                             ByVal referenceable As  IReferenceable, _
                             ByVal result As ReferenceAnalysisResult) As Boolean

End Interface
