' Holds options for building queries; the representation mode starts as Strong.
Namespace Queries

    Public Class QueryBuildingOptions

        Public Sub New()
            RepresentationMode = QueryRepresentation.Strong
        End Sub

        Public Property RepresentationMode() As QueryRepresentation

    End Class

End Namespace
