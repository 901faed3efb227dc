' Wraps a document with a text editing view that is created the first time the document is
' activated and forwards the cut, copy, paste, undo, redo, delete and select-all commands to that
' view. The view is made an MDI child of the application's main form. When its form closes, the
' reference is dropped, so each forwarding method first checks for a view and returns False or
' does nothing if none is open. Activate must create the view before base activation and showing.
Imports System.ComponentModel
Imports Braretix.Gpl.UI.Documents.Views

Namespace Documents
	Public Class TextDocumentInfo
		Inherits DocumentInfo
		Implements ISelectableObjects

		'Client code can communicate with a TextDocumentView using the interface
		Private m_View As ITextDocumentView

		Public Sub New(application As GplApplication, document As Model.IDocument)
			MyBase.New(application, document)
		End Sub

		Public Overrides Sub Dispose()
		End Sub

		''' <summary>
		''' CreateView runs first, so the view exists before base activation runs and before Show is
		''' called on it.
		''' </summary>
		Public Overrides Sub Activate()
			CreateView()
			MyBase.Activate()
			m_View.Show()
		End Sub

		''' <summary>
		''' A view is built only when none is open, so repeated Activate calls reuse the same
		''' window. The cast assumes the view implementation is a Form.
		''' </summary>
		Private Sub CreateView()
			If (m_View Is Nothing) Then
				m_View = New TextDocumentView()
				' The Closed handler is hooked before the view is shown, so every close of the
				' window resets the field.
				AddHandler CType(m_View, Form).Closed, AddressOf OnTextViewFormClosed
				m_View.Document = Me
				m_View.SetMdiParent(Me.Application.MainForm)
			End If
		End Sub

		''' <summary>
		''' The field is not cleared here; the Closed handler clears it when the form actually
		''' closes.
		''' </summary>
		Public Overrides Sub CloseView()
			If (m_View Is Nothing) Then
				Return
			End If
			m_View.Close()
		End Sub

		''' <summary>
		''' Unhooking removes the form's delegate pointing at this document. Clearing the field then
		''' makes the Can queries return False.
		''' </summary>
		Private Sub OnTextViewFormClosed(sender As Object, e As EventArgs)
			RemoveHandler CType(m_View, Form).Closed, AddressOf OnTextViewFormClosed
			m_View = Nothing
		End Sub

		''' <summary>
		''' Each Can query reports False while no view is open and otherwise defers to the view.
		''' </summary>
		Public Overrides Function CanCut() As Boolean
			If (m_View Is Nothing) Then
				Return False
			End If
			Return m_View.CanCut()
		End Function

		Public Overrides Function CanCopy() As Boolean
			If (m_View Is Nothing) Then
				Return False
			End If
			Return m_View.CanCopy()
		End Function

		Public Overrides Function CanPaste() As Boolean
			If (m_View Is Nothing) Then
				Return False
			End If
			Return m_View.CanPaste()
		End Function

		Public Overrides Function CanDelete() As Boolean
			If (m_View Is Nothing) Then
				Return False
			End If
			Return m_View.CanDelete()
		End Function

		Public Overrides Function CanUndo() As Boolean
			If (m_View Is Nothing) Then
				Return False
			End If
			Return m_View.CanUndo()
		End Function

		Public Overrides Function CanRedo() As Boolean
			If (m_View Is Nothing) Then
				Return False
			End If
			Return m_View.CanRedo()
		End Function

		''' <summary>
		''' Edit commands are silently ignored while no view is open.
		''' </summary>
		Public Overrides Sub Copy()
			If (m_View Is Nothing) Then
				Return
			End If
			m_View.Copy()
		End Sub

		Public Overrides Sub Cut()
			If (m_View Is Nothing) Then
				Return
			End If
			m_View.Cut()
		End Sub

		Public Overrides Sub Paste()
			If (m_View Is Nothing) Then
				Return
			End If
			m_View.Paste()
		End Sub

		Public Overrides Sub UndoLastCommand()
			If (m_View Is Nothing) Then
				Return
			End If
			m_View.Undo()
		End Sub

		Public Overrides Sub RedoNextCommand()
			If (m_View Is Nothing) Then
				Return
			End If
			m_View.Redo()
		End Sub

		''' <summary>
		''' Deleting selected objects maps onto deleting the view's current selection.
		''' </summary>
		Public Sub DeleteSelectedObjects() Implements ISelectableObjects.DeleteSelectedObjects
			If (m_View Is Nothing) Then
				Return
			End If
			m_View.DeleteSelection()
		End Sub

		Public Sub SelectAll() Implements ISelectableObjects.SelectAll
			If (m_View Is Nothing) Then
				Return
			End If
			m_View.SelectAll()
		End Sub

#Region "Implements ISelectableObject"

		Public Property SelectedObjects() As Object() Implements ISelectableObjects.SelectedObjects
			Get
				Return New Object() {}
			End Get
			Set(value As Object())

			End Set
		End Property

		Public Event SelectedObjectsChanged As ISelectableObjects.SelectedObjectsChangedEventHandler Implements ISelectableObjects.SelectedObjectsChanged

#End Region

		''' <summary>
		''' Browsable(False) hides this property from property grids.
		''' </summary>
		<Browsable(False)> _
		Public Overrides ReadOnly Property View() As IDocumentView
			Get
				Return m_View
			End Get
		End Property

		Public Overrides Property Locked() As Boolean
			Get
				Return False
			End Get
			Set

			End Set
		End Property

		''' <summary>
		''' This passes the print document straight to the view, so it expects an open view.
		''' </summary>
		Public Overrides Sub Print(document As System.Drawing.Printing.PrintDocument)
			m_View.Print(document)
		End Sub
	End Class
End Namespace
