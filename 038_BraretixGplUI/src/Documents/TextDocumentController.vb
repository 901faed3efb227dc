' Controls a text document displayed in one TextDocumentView, an MDI child of the main form.
' Activate creates the view lazily, registers the controller through the base, then shows the
' view. When the form closes, its Closed handler detaches itself and clears m_View, so the next
' Activate builds a fresh view. Clipboard, undo, print, select-all and delete requests go to the
' current view and become False or no-ops while none exists. SelectedObjects is always empty and
' Locked always False.
Imports System.ComponentModel
Imports System.Drawing.Printing

Imports Braretix.Gpl.UI.Documents.Views

Namespace Documents
  Public Class TextDocumentController
    Inherits DocumentController
    Implements ISelectableObjects

#Region "Fields"

    ''' <summary>
    ''' Selection changed.
    ''' </summary>
    Public Event SelectedObjectsChanged As ISelectableObjects.SelectedObjectsChangedEventHandler Implements ISelectableObjects.SelectedObjectsChanged

    ''' <summary>Store the active view to display the document.</summary>
    Private m_View As ITextDocumentView

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Standard constructor.
    ''' </summary>
    ''' <param name="application"></param>
    ''' <param name="document"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal application As GplApplication, document As Model.IDocument)
      MyBase.New(application, document)
    End Sub

#End Region

#Region "Privates methods"

    ''' <summary>
    ''' Closes the view if one is open, then calls the base Dispose.
    ''' </summary>
    Public Overrides Sub Dispose()
      ' CloseView only asks the form to close. m_View is cleared later, by OnTextViewFormClosed
      ' when Closed fires, not here.
      CloseView()
      MyBase.Dispose()
    End Sub

    Public Overrides Sub Activate()
      ' CreateView must run first, because the later Show call uses m_View without a null check.
      ' The project manager learns of this controller before the form becomes visible.
      CreateView()

      ' Call inherited method
      MyBase.Activate()

      m_View.Show()
    End Sub

    Private Sub CreateView()
      ' The guard makes repeated Activate calls reuse the open view instead of creating a second
      ' form and a second Closed handler.
      If m_View Is Nothing Then
        m_View = New Views.TextDocumentView()
        ' The cast requires the view to be a Form. With this handler attached, closing by the user
        ' or through CloseView both reset m_View.
        AddHandler DirectCast(m_View, Form).Closed, AddressOf OnTextViewFormClosed
        m_View.DocumentController = Me
        m_View.SetMdiParent(Application.MainForm)
      End If
    End Sub

    Public Overrides Sub CloseView()
      If m_View IsNot Nothing Then
        ' Does not clear m_View itself; that happens in the Closed handler.
        m_View.Close()
      End If
    End Sub

    Private Sub OnTextViewFormClosed(sender As Object, e As EventArgs)
      ' Unsubscribing before dropping the reference leaves no handler on the closed form, so the
      ' next CreateView subscribes only to the new form.
      RemoveHandler DirectCast(m_View, Form).Closed, AddressOf OnTextViewFormClosed
      m_View = Nothing
    End Sub

    Public Overrides Function CanCut() As Boolean
      ' Like every Can query here, this answers False while no view exists, for example after the
      ' user closed the window, and otherwise defers to the view.
      If m_View Is Nothing Then
        Return False
      Else
        Return m_View.CanCut
      End If
    End Function

    Public Overrides Function CanCopy() As Boolean
      If m_View Is Nothing Then
        Return False
      Else
        Return m_View.CanCopy
      End If
    End Function

    Public Overrides Function CanPaste() As Boolean
      If m_View Is Nothing Then
        Return False
      Else
        Return m_View.CanPaste
      End If
    End Function

    Public Overrides Function CanDelete() As Boolean
      If m_View Is Nothing Then
        Return False
      Else
        Return m_View.CanDelete
      End If
    End Function

    Public Overrides Function CanUndo() As Boolean
      If m_View IsNot Nothing Then
        Return m_View.CanUndo
      Else
        Return False
      End If
    End Function

    Public Overrides Function CanRedo() As Boolean
      If m_View IsNot Nothing Then
        Return m_View.CanRedo
      Else
        Return False
      End If
    End Function

    Public Overrides Sub Copy()
      ' As with the queries, each command is silently ignored when no view is open.
      If m_View IsNot Nothing Then
        m_View.Copy()
      End If
    End Sub

    Public Overrides Sub Cut()
      If m_View IsNot Nothing Then
        m_View.Cut()
      End If
    End Sub

    Public Overrides Sub Paste()
      If m_View IsNot Nothing Then
        m_View.Paste()
      End If
    End Sub

    Public Overrides Sub UndoLastCommand()
      If m_View IsNot Nothing Then
        m_View.Undo()
      End If
    End Sub

    Public Overrides Sub RedoNextCommand()
      If m_View IsNot Nothing Then
        m_View.Redo()
      End If
    End Sub

    ''' <summary>
    ''' Delete arrives through ISelectableObjects rather than a base override, while CanDelete still
    ''' reports what the view allows.
    ''' </summary>
    Public Sub DeleteSelectedObjects() Implements ISelectableObjects.DeleteSelectedObjects
      If m_View IsNot Nothing Then
        m_View.DeleteSelection()
      End If
    End Sub

    Public Sub SelectAll() Implements ISelectableObjects.SelectAll
      If m_View IsNot Nothing Then
        m_View.SelectAll()
      End If
    End Sub

    Public Overrides Sub Print(document As System.Drawing.Printing.PrintDocument)
      If m_View IsNot Nothing Then
        m_View.Print(document)
      End If
    End Sub

    ''' <summary>
    ''' Unlike the base no-op, this ignores what is selected and always opens the same fixed help
    ''' entry.
    ''' </summary>
    Public Overrides Sub ShowHelpOnSelectedObject()
      ' Show commands list
      Application.ShowHelpContents(900)
    End Sub

#End Region

#Region "Properties"

    <Browsable(False)>
    Public Overrides ReadOnly Property View As Views.IDocumentView
      Get
        ' Returns Nothing whenever no view is open, including before the first Activate.
        Return m_View
      End Get
    End Property

    Public Overrides Property Locked As Boolean
      Get

        ' Lock is useless so far for text doc (but it may appear someday!)

        ' Get lock status
        Return False
      End Get
      Set

      End Set
    End Property

    ''' <summary>
    ''' Each get returns a new empty array, and the setter discards its value, so assignments have
    ''' no effect.
    ''' </summary>
    Public Property SelectedObjects As Object() Implements ISelectableObjects.SelectedObjects
      Get
        ' Text doc never supports any selection
        Return New Object() {}
      End Get
      Set(value As Object())
        ' Text doc never supports any selection
        Return
      End Set
    End Property

#End Region
  End Class
End Namespace
