Imports System.ComponentModel

''' =======================================================================
''' <summary>
''' The IDocument encapsulates a component that belongs to a project
''' </summary>
''' <remarks>
''' It could be something like a drawing document (which could be replaced
''' by an IDrawingDocument interface in the future)
''' </remarks>
''' =======================================================================
Public Interface IDocument
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Name of the document
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Property Name() As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Project associated to the document
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property Project() As Project

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Set the project associated to this document
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub SetProject(ByVal prj As Project)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' ProjectChanged Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event ProjectChanged(ByVal sender As Object, ByVal e As EventArgs)
End Interface
