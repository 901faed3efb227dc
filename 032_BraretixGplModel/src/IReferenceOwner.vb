Imports Braretix.Gpl.Model.Shapes.Blocks

''' --------------------------------------------------------------------------------
''' <summary>
''' This object interface is implemented by the objects which own references
''' </summary>
''' --------------------------------------------------------------------------------
Public Interface IReferenceOwner
   ReadOnly Property Owner() As Object

    ''' <summary>
    ''' Returns the references found by the given analyzer under the given options.
    ''' </summary>
    Function GetReferences(ByVal analyzer As ReferenceAnalyzer, ByVal options As ReferenceAnalysisOptions) As List(Of IReference)

    ''' <summary>
    ''' T is constrained to IReferenceable. The result is still List(Of IReference).
    ''' </summary>
    Function GetReferences(Of T As IReferenceable)(ByVal analyzer As ReferenceAnalyzer, ByVal options As ReferenceAnalysisOptions) As List(Of IReference)
End Interface
