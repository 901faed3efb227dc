Imports System.IO
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks


Namespace ClassLoader.Model

    ''' <summary>
    ''' Reads a code library snippet file and writes the block class that recreates it. Made by
    ''' SnippetParser inside its own AppDomain, so every call crosses that domain's boundary.
    ''' </summary>
    Public Class SnippetLoader
        Inherits MarshalByRefObject

        Private m_Snippet As CodeSnippetPlaceHolder


        Public Sub ParseSnippetFile(ByVal file As String)
            m_Snippet = CodeSnippetPlaceHolder.FromFile(file)
        End Sub


        ''' <summary>
        ''' Writes the class to classFilename and returns the file names of the assemblies its
        ''' shapes' types and their base types come from (the references of the toolbox project).
        ''' </summary>
        Public Function GenerateClass(ByVal file As String, ByVal classFilename As String, ByVal className As String, ByVal classNamespace As String, ByVal programmaticName As String, ByVal autoHandleVariableNames As Boolean, ByVal imageString As String, ByVal color As Color, ByVal category As BlockCategory, ByVal exposeContent As Boolean, ByVal extraInformation As String) As List(Of String)
            If m_Snippet Is Nothing Then ParseSnippetFile(file)

            ' A snippet of one custom block is that block: its content and its exported ports make the class.
            Dim shapes As List(Of Shape) = m_Snippet.Snippet.OfType(Of Shape)().ToList()
            Dim document As CompositeBlock = If(shapes.Count = 1, TryCast(shapes(0), CompositeBlock), Nothing)
            If document Is Nothing OrElse Not document.UserCustomizable Then
                document = New SimpleCompositeBlock()
                For Each shape As Shape In shapes
                    document.Shapes.Add(shape)
                Next
            End If
            Dim references As New List(Of String)
            For Each shape As Shape In GetGeneratedShapes(document)
                Dim shapeType As Type = shape.GetType()
                Do While shapeType IsNot GetType(Object)
                    Dim reference As String = Path.GetFileName(shapeType.Assembly.Location)
                    If Not references.Contains(reference) Then references.Add(reference)
                    shapeType = shapeType.BaseType
                Loop
            Next

            Dim parameters As New ClassGeneratorParameters(document, className)
            parameters.ClassNamespace = classNamespace
            parameters.ProgrammaticName = programmaticName
            parameters.AutoHandleVariableNames = autoHandleVariableNames
            parameters.ImageString = imageString
            parameters.Color = color
            parameters.Category = category
            parameters.ExposeContent = exposeContent
            parameters.ExtraInformation = extraInformation

            Dim generator As New DrawingClassGenerator(parameters)
            generator.WriteToFile(classFilename)
            Return references
        End Function

        ''' <summary>
        ''' The shapes of a document and those inside its custom blocks, which the class generator writes as well.
        ''' </summary>
        Private Shared Iterator Function GetGeneratedShapes(document As IDrawingDocument) As IEnumerable(Of Shape)
            For Each shape As Shape In document.Shapes
                Yield shape
                If TypeOf shape Is CompositeBlock AndAlso DirectCast(shape, CompositeBlock).UserCustomizable Then
                    For Each inner As Shape In GetGeneratedShapes(DirectCast(shape, CompositeBlock))
                        Yield inner
                    Next
                End If
            Next
        End Function

    End Class

End Namespace
