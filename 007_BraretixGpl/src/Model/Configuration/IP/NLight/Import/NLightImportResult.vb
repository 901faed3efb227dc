' Tracks the outcome of one typed import request. The constructor copies the request's objects
' into the remaining list, and the three lists plus an exception hold the outcome. The private
' members expose the same list instances and the same exception through the untyped
' INLightImportResult interface, so a caller holding only the interface sees the same state.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.NLight

Namespace Model.Configuration.IP.NLight.Import
	''' <summary>
	''' An nLight [import] request execution result.
	''' </summary>
	Public Class NLightImportResult(Of T)
		Implements INLightImportResult
		Private ReadOnly m_Request As NLightImportRequest(Of T)
		Public ReadOnly Property Request As NLightImportRequest(Of T)
			Get
				Return m_Request
			End Get
		End Property

		''' <summary>
		''' Returned by reference, so whoever holds the result can add or remove items directly.
		''' </summary>
		Private ReadOnly m_RemainingObjectsToImport As New List(Of T)
		Public ReadOnly Property RemainingObjectsToImport As List(Of T)
			Get
				Return m_RemainingObjectsToImport
			End Get
		End Property

		Private ReadOnly m_ImportedObjects As New List(Of T)
		Public ReadOnly Property ImportedObjects As List(Of T)
			Get
				Return m_ImportedObjects
			End Get
		End Property

		Private ReadOnly m_NotImportedObjects As New List(Of T)
		Public ReadOnly Property NotImportedObjects As List(Of T)
			Get
				Return m_NotImportedObjects
			End Get
		End Property

		Private m_Exception As Exception
		Public Property Exception As Exception
			Get
				Return m_Exception
			End Get
			Set
				m_Exception = value
			End Set
		End Property

		Public Sub New(request As NLightImportRequest(Of T))
			m_Request = request
			' AddRange takes a snapshot at construction, so later changes to
			' request.ObjectsToImport do not show up here; a Nothing request throws
			' NullReferenceException.
			m_RemainingObjectsToImport.AddRange(request.ObjectsToImport)
		End Sub

		Private ReadOnly Property Request1 As INLightImportRequest Implements INLightImportResult.Request
			Get
				Return Request
			End Get
		End Property

		Private ReadOnly Property RemainingObjectsToImport1 As IEnumerable(Of Object) Implements INLightImportResult.RemainingObjectsToImport
			Get
				Return RemainingObjectsToImport
			End Get
		End Property

		Private ReadOnly Property ImportedObjects1 As IEnumerable(Of Object) Implements INLightImportResult.ImportedObjects
			Get
				Return ImportedObjects
			End Get
		End Property

		Private ReadOnly Property NotImportedObjects1 As IEnumerable(Of Object) Implements INLightImportResult.NotImportedObjects
			Get
				Return NotImportedObjects
			End Get
		End Property

		''' <summary>
		''' Routes through the public property, so both views read and write the single m_Exception
		''' field.
		''' </summary>
		Private Property Exception1 As Exception Implements INLightImportResult.Exception
			Get
				Return Exception
			End Get
			Set
				Exception = value
			End Set
		End Property
	End Class
End Namespace
