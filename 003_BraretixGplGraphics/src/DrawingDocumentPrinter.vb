Imports Braretix.Gpl.Model

Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Model.Shapes.Blocks
''' <summary>
''' Class to print a GPL to printer
''' </summary>
''' <remarks></remarks>
Public Class DrawingDocumentPrinter
    Implements IDisposable

    Private WithEvents m_GlobalManager As GlobalManager

    Friend Property GlobalManager As GlobalManager
        Get
            Return m_GlobalManager
        End Get
        Set(value As GlobalManager)
            m_GlobalManager = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes go straight to the GlobalManager, which the constructor always creates.
    ''' </summary>
    Public Property Document As IDrawingDocument
        Get
            Return GlobalManager.Document
        End Get
        Set(value As IDrawingDocument)
            GlobalManager.Document = value
        End Set
    End Property

    ''' <summary>
    ''' The printer builds and owns its own GlobalManager, given a 7 pt Tahoma font and Nothing
    ''' for the other arguments. Dispose releases it.
    ''' </summary>
    Public Sub New(document As IDrawingDocument)
        Dim vFont As New Font("Tahoma", 7, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        GlobalManager = New GlobalManager(vFont, Nothing, Nothing, Nothing, Nothing)
        GlobalManager.Document = document
    End Sub

    ''' <summary>
    ''' Every Print overload only forwards to the GlobalManager.
    ''' </summary>
    Public Overloads Sub Print(ByVal g As System.Drawing.Graphics, ByVal logicRegion As Rectangle, ByVal percent As Single, drawGrid As Boolean, translateLocation As PointF)
        GlobalManager.Print(g, logicRegion, percent, drawGrid, translateLocation)
    End Sub

    Public Overloads Sub Print(document As Printing.PrintDocument)
        GlobalManager.Print(document)
    End Sub


    Public Overloads Sub Print(document As Printing.PrintDocument, drawingGrid As Boolean)
        GlobalManager.Print(document, drawingGrid)
    End Sub

    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        ' Only records disposal. The GlobalManager is released by the public Dispose before
        ' this runs.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        If GlobalManager IsNot Nothing Then
            GlobalManager.Dispose()
        End If
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
