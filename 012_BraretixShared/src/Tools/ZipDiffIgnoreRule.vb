' Path rule carrying the single-usage attribute that AddRule checks.
Namespace Tools
<SingleUsageRule>
Public Class ZipDiffIgnoreRule
   Inherits ZipDiffRule
   Public Sub New(name As ZipDiffPath)
      MyBase.New(name)
   End Sub
End Class
End Namespace
