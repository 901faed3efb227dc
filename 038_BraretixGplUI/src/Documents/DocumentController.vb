' Defines the common base for controllers that tie a GplApplication to a model document.
' Subclasses must supply the view, CloseView and the Locked state. Everything else is inert by
' default: every Can query answers False, and the edit, undo, print, batch and help operations do
' nothing until a subclass overrides them. Activate hands the controller to the application's
' project manager. Application and Document are fixed at construction and have no setters.
Imports System.ComponentModel
Imports System.Drawing.Printing

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.ExportInfo
Imports Braretix.Gpl.UI.Documents.Views

Namespace Documents
  ''' <summary>
  ''' Base class for document controllers.
  ''' </summary>
  Public MustInherit Class DocumentController
    Implements IDisposable


#Region "Fields"

    ''' <summary>A simple backing field for the 'Document' property.</summary>
    Private m_Document As IDocument

    ''' <summary>A simple backing field for the 'Application' property.</summary>
    Private m_Application As GplApplication

#End Region


#Region "Class constructors"

    ''' <summary>The constructor for this class.</summary>
    Protected Sub New(application As GplApplication, document As IDocument) ' INHERITABLE !
      ' Both references are stored as given, with no null check, and the read-only properties
      ' return them unchanged for the controller's whole lifetime.
      m_Application = application
      m_Document = document

    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Does nothing here. A subclass that owns a view overrides it, as the text controller does to
    ''' close its view before calling this.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub


    Public Overridable Sub Activate()
      ' Requires a non-Nothing application from the constructor, because the project manager is
      ' reached through it.
      Application.ProjectManager.ActivateDocument(Me)
    End Sub

    Public MustOverride Sub CloseView()

    ''' <summary>
    ''' The default discards the command, so a controller without undo support silently ignores
    ''' anything pushed to it.
    ''' </summary>
    Public Overridable Sub AddUndoCommand(command As Command)

    End Sub

    ''' <summary>
    ''' Each Can query defaults to False to match its empty operation below, so a caller that checks
    ''' first never reaches a no-op.
    ''' </summary>
    Public Overridable Function CanCut() As Boolean
      Return False
    End Function

    Public Overridable Function CanCopy() As Boolean
      Return False
    End Function

    Public Overridable Function CanPaste() As Boolean
      Return False
    End Function

    Public Overridable Function CanDelete() As Boolean
      Return False
    End Function

    Public Overridable Function CanUndo() As Boolean
      Return False
    End Function

    Public Overridable Function CanRedo() As Boolean
      Return False
    End Function

    Public Overridable Sub Copy()
      ' Empty implementation here.
    End Sub

    Public Overridable Sub Cut()
      ' Empty implementation here.
    End Sub

    Public Overridable Sub Paste()
      ' Empty implementation here.
    End Sub

    Public Overridable Sub UndoLastCommand()
      ' Empty implementation here.
    End Sub

    Public Overridable Sub RedoNextCommand()
      ' Empty implementation here.
    End Sub

    Public Overridable Sub Print(document As PrintDocument)
      ' Empty implementation here.
    End Sub

    ''' <summary>
    ''' Begin and Finish are meant as a pair, but the base records nothing, so IsInBatchUpdate stays
    ''' False whatever order they are called in.
    ''' </summary>
    Public Overridable Sub BeginBatchUpdate()

    End Sub

    Public Overridable Sub FinishBatchUpdate()

    End Sub

    Public Overridable Sub FocusLost()

    End Sub

    Public Overridable Sub ShowHelpOnSelectedObject()
      ' Empty implementation here.
    End Sub

#End Region


#Region "Properties"

    ''' <summary>
    ''' Browsable(False) keeps this reference out of a PropertyGrid, as with Document and
    ''' Application.
    ''' </summary>
    <Browsable(False)>
    Public MustOverride ReadOnly Property View As IDocumentView

    Public MustOverride Property Locked As Boolean

    <Browsable(False)>
    Public ReadOnly Property Document As IDocument
      Get
        Return m_Document
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property Application As GplApplication
      Get
        Return m_Application
      End Get
    End Property

    ''' <summary>
    ''' Always False in the base; an override of this needs matching overrides of BeginBatchUpdate
    ''' and FinishBatchUpdate to have anything to report.
    ''' </summary>
    Public Overridable ReadOnly Property IsInBatchUpdate As Boolean
      Get
        Return False
      End Get
    End Property

#End Region


  End Class
End Namespace
