' Abstract base for zip diff rules, each holding the ZipDiffPath that the resolver matches against
' path strings.
Namespace Tools
Public MustInherit Class ZipDiffRule
   Private _Path As ZipDiffPath
   Public ReadOnly Property Path As ZipDiffPath
      Get
         Return _Path
      End Get
   End Property
   Public Sub New(path As ZipDiffPath)
      _Path = path
   End Sub
End Class
End Namespace
