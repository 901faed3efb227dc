' Creates a synchronization manager for any platform passed in, each one tied to the single
' document given at construction.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms

Namespace Documents.Synchronization
	Public Class DefaultLayoutSynchronizationManagerCreator
		Implements ISynchronizationManagerCreator

		Private m_Document As DefaultLayoutDocument

		Public ReadOnly Property Document As DefaultLayoutDocument
			Get
				Return m_Document
			End Get
		End Property

		Public Sub New(document As DefaultLayoutDocument)
			m_Document = document
		End Sub

		Public Function CreateSynchronizationManager(platform As Platform) As SynchronizationManager Implements ISynchronizationManagerCreator.CreateSynchronizationManager
			' Returns a new manager on each call, and its constructor reads the document's schemes
			' at that moment, so each manager's download parameters match the schemes present when
			' it was created.
			Return New DefaultLayoutSynchronizationManager(platform, Document)
		End Function
	End Class
End Namespace
