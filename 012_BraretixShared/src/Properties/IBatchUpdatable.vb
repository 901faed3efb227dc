Imports Braretix.Shared.ObjectModel
Imports System.ComponentModel

Namespace Properties

#Region "Notify interfaces"

	''' <summary>
	''' Pair each BeginUpdate with an EndUpdate. Put EndUpdate in a Finally block so that an
	''' exception inside the batch still ends it. The started and finished events use plain
	''' EventArgs, so handlers get no details of the batch.
	''' </summary>
	Public Interface IBatchUpdatable

#Region "Indicates the processing state of the object"

		''' <summary>
		''' Gets a value indicating if the object is in a batch update
		''' </summary>
		ReadOnly Property InUpdate() As Boolean

#End Region

#Region "Handles batch edit events"

		''' <summary>
		''' Defines the signature of a method that handles the BatchEditStarted event
		''' </summary>
		Delegate Sub BatchUpdateStartedEventHandler(ByVal sender As Object, _
																							 ByVal e As System.EventArgs)
		''' <summary>
		''' Notifies that a batch update operation has started
		''' </summary>
		''' <remarks></remarks>
		Event BatchUpdateStarted As BatchUpdateStartedEventHandler

		''' <summary>
		''' Defines the signature of a method that handles the BatchEditFinished event
		''' </summary>
		Delegate Sub BatchUpdateFinishedEventHandler(ByVal sender As Object, _
																								 ByVal e As System.EventArgs)
		''' <summary>
		''' Notifies that a batch update operation has completed
		''' </summary>
		''' <remarks></remarks>
		Event BatchUpdateFinished As BatchUpdateFinishedEventHandler

#End Region

		Sub BeginUpdate()
		Sub EndUpdate()

	End Interface

#End Region

End Namespace
