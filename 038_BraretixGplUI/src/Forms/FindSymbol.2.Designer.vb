Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindSymbol
    Inherits Braretix.Win.Forms.ScalableForm
End Class
End Namespace
