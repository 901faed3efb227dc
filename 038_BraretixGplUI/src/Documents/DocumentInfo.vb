Imports System.Drawing.Printing
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.UI.Documents.Views

Namespace Documents

	Public MustInherit Class DocumentInfo
		Implements IDisposable

		''' <summary>
		''' The document register matching this presentation.
		''' </summary>
		Private m_Document As IDocument

		''' <summary>
		''' The application.
		''' </summary>
		Private m_Application As GplApplication

#Region "Properties"

		''' <summary>
		''' The document view for this document info.
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public MustOverride ReadOnly Property View As IDocumentView

		''' <summary>
		''' Determines if the document can be modified or not.
		''' </summary>
		Public MustOverride Property Locked As Boolean

		''' <summary>
		''' The document register matching this presentation.
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property Document As IDocument
			Get
				Return m_Document
			End Get
		End Property

		''' <summary>
		''' The application.
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property Application As GplApplication
			Get
				Return m_Application
			End Get
		End Property

		''' <summary>
		''' Always False here, even if a subclass overrides BeginBatchUpdate and FinishBatchUpdate;
		''' those subclasses override this too.
		''' </summary>
		Public Overridable ReadOnly Property IsInBatchUpdate As Boolean
			Get
				Return False
			End Get
		End Property

#End Region ' Properties

#Region "Methods"

		''' <summary>
		''' Constructor.
		''' </summary>
		Protected Sub New(application As GplApplication, document As IDocument)
			m_Application = application
			m_Document = document
		End Sub

		''' <summary>
		''' Dispose.
		''' </summary>
		Public Overridable Sub Dispose() Implements IDisposable.Dispose

		End Sub

		''' <summary>
		''' Closes the document view.
		''' </summary>
		Public MustOverride Sub CloseView()

		''' <summary>
		''' Activates this document info.
		''' </summary>
		Public Overridable Sub Activate()
			' Passes this instance to the project manager, so Application and its ProjectManager
			' must be set before Activate is called; the constructor does not check for Nothing.
			Application.ProjectManager.ActivateDocument(Me)
		End Sub

		''' <summary>
		''' By default the command is discarded, so CanUndo stays False.
		''' </summary>
		Public Overridable Sub AddUndoCommand(command As Command)

		End Sub

		''' <summary>
		''' Each Can method returns False by default, so the matching action stays off until an
		''' editor overrides both the check and the action.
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

		End Sub

		Public Overridable Sub Cut()

		End Sub

		Public Overridable Sub Paste()

		End Sub

		Public Overridable Sub UndoLastCommand()

		End Sub

		Public Overridable Sub RedoNextCommand()

		End Sub

		''' <summary>
		''' Does nothing by default; the print document is left untouched.
		''' </summary>
		Public Overridable Sub Print(document As PrintDocument)

		End Sub

		Public Overridable Sub BeginBatchUpdate()

		End Sub

		Public Overridable Sub FinishBatchUpdate()

		End Sub

#End Region ' Methods

	End Class

	Public Class DocumentInfoEventArgs
		Inherits EventArgs

#Region "Properties"

		''' <summary>
		''' The document information.
		''' </summary>
		Private m_Document As DocumentInfo

#End Region ' Properties

#Region "Properties"

		Public ReadOnly Property Document As DocumentInfo
			Get
				Return m_Document
			End Get
		End Property

#End Region ' Properties

#Region "Methods"

		''' <summary>
		''' The reference is stored as given; Nothing is accepted.
		''' </summary>
		Public Sub New(document As DocumentInfo)
			m_Document = document
		End Sub

#End Region ' Methods

	End Class

End Namespace
