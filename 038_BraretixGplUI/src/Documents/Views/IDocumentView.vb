' The contract between a DocumentController and its window: title, refresh, MDI parenting, show
' and close, printing, and hit testing of screen points.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports System.Drawing.Printing

Namespace Documents.Views
Public Interface IDocumentView
    Property DocumentController As DocumentController
    Property Text As String
    Sub UpdateView()
    Sub SetMdiParent(ByVal parent As Form)
    Sub Show()
    Sub Close()
    Sub Print(ByVal document As PrintDocument)
    Function ContainsPoint(ByVal screenPoint As Point) As Boolean
End Interface
End Namespace
