' Typed list of reset records that keeps insertion order and accepts duplicates.
Namespace Compilation.IP

   Public Class IPMemoryElementResetInfoCollection
      Inherits List(Of IPMemoryElementResetInfo)

      Public Sub New()
      End Sub

   End Class

End Namespace
