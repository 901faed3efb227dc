' Orders blocks by location through the generic base comparer, except that two blocks in different
' drawing documents are ordered by the positions of their documents in the project's document
' list.
Namespace Shapes.Blocks
   Public Class BlockLocationComparer
      Inherits GenericGraphicalObjectLocationComparer(Of Block)

      Public Sub New(ByVal horizontalComparison As Boolean, ByVal ascending As Boolean)
         MyBase.New(horizontalComparison, ascending)
      End Sub

      Public Overrides Function Compare(ByVal x As Block, ByVal y As Block) As Integer
         ' Applies only when the two documents differ and both are DrawingDocument. For example,
         ' indices 0 and 2 give -1, and the ascending flag does not reverse this.
         If x.Document IsNot y.Document AndAlso TypeOf x.Document Is DrawingDocument AndAlso TypeOf y.Document Is DrawingDocument Then
            Dim xDocumentIndex As Integer = x.Project.Documents.IndexOf(CType(x.Document, IDocument))
            Dim yDocumentIndex As Integer = y.Project.Documents.IndexOf(CType(y.Document, IDocument))
            If xDocumentIndex = yDocumentIndex Then
               Return 0
            ElseIf xDocumentIndex < yDocumentIndex Then
               Return -1
            Else
               Return 1
            End If
         Else
            Return MyBase.Compare(x, y)
         End If
      End Function
   End Class
End Namespace
