' Progress report raised per object during a search, carrying the object, its position and the
' total count.
Imports System.ComponentModel

Namespace Utils
''' <summary>
''' Inheriting CancelEventArgs gives handlers a Cancel flag to request stopping the search.
''' </summary>
Public Class SearchProgressEventArgs
	Inherits CancelEventArgs

	Private m_TotalNumberOfObjects As Integer
	Private m_CurrentObjectIndex As Integer
	Private m_CurrentObject As Object

	Public ReadOnly Property TotalNumberOfObjects As Integer
		Get
			Return m_TotalNumberOfObjects
		End Get
	End Property

	Public ReadOnly Property CurrentObjectIndex As Integer
		Get
			Return m_CurrentObjectIndex
		End Get
	End Property

	Public ReadOnly Property CurrentObject As Object
		Get
			Return m_CurrentObject
		End Get
	End Property

	''' <summary>
	''' Values are fixed here and exposed read-only, so handlers cannot alter the progress they
	''' receive.
	''' </summary>
	Public Sub New(totalNumberOfObjects As Integer, currentObjectIndex As Integer, currentObject As Object)

		Me.m_TotalNumberOfObjects = totalNumberOfObjects
		Me.m_CurrentObjectIndex = currentObjectIndex
		Me.m_CurrentObject = currentObject

	End Sub

End Class
End Namespace
