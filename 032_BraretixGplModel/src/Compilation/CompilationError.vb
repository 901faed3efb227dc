Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration

Namespace Compilation
    ''' <summary>
    ''' Represents a couple (block, message) to describe a compilation problem.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CompilationError

#Region "Properties"

        ''' <summary>
        ''' The block with the problem. This can be Nothing.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Block() As Block

        ''' <summary>
        ''' The link with the problem. This can be Nothing.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Link() As Link

        ''' <summary>
        ''' The port with the problem. This can be Nothing.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Port() As IPort

        ''' <summary>
        ''' A message to explain the problem
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Message() As String

        ''' <summary>
        ''' The document of the error to be used when even link has been deleted.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Document() As IDrawingDocument

        ''' <summary>
        ''' The severity of the error (Warning or Error).
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Severity() As ErrorSeverity

        ''' <summary>
        ''' Resource associated to the compilation error. If a resource is associated to the error, the
        ''' block should be linked to this resource.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Resource As ResourceUsageInfo

#End Region

    End Class
End Namespace
