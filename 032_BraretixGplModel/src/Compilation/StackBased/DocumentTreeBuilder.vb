' Builds the compilation tree for a drawing document as soon as the builder is constructed, so a
' new instance is ready to use.
Namespace Compilation.StackBased
  Public Class DocumentTreeBuilder
    Inherits CompilationTreeBuilder

    '**********************************************************************************************************************
    ' Private declarations
    '**********************************************************************************************************************
    Private m_Document As IDrawingDocument

    '**********************************************************************************************************************
    ' Public constructor
    '**********************************************************************************************************************
    Public Sub New(ByVal document As IDrawingDocument, ByVal compilationOutput As CompilationOutput)
      MyBase.New(document, compilationOutput)

      m_Document = document

      ' Runs last, after the base constructor and the document field are set, so the build works
      ' on a fully initialised builder.
      BuildTree()
    End Sub

  End Class
End Namespace
