Imports System.Collections.ObjectModel

Namespace Configuration.IP2.Synchronization

	''' <summary>
	''' Defines a context for batch requests.
	''' </summary>
	Public Class IP2BatchConfigurationContext
		Implements IIP2ConfigurationContext

#Region "Public properties"

#Region "Requests"

		Private _Requests As ReadOnlyCollection(Of IP2ConfigurationRequest)
		''' <summary>
		''' The batched requests.
		''' </summary>
		Public ReadOnly Property Requests() As ReadOnlyCollection(Of IP2ConfigurationRequest)
			Get
				Return _Requests
			End Get
		End Property

#End Region

#Region "RequestEntryIdMap"

		Private _RequestEntryIdMap As ReadOnlyDictionary(Of IP2ConfigurationRequest, String)
		''' <summary>
		''' Keeps track of request to its corresponding entry Id (present in the submitted json).
		''' </summary>
		Public ReadOnly Property RequestEntryIdMap() As ReadOnlyDictionary(Of IP2ConfigurationRequest, String)
			Get
				Return _RequestEntryIdMap
			End Get
		End Property

#End Region

#End Region

#Region "Ctors"

		''' <summary>
		''' Creates a new instance of the <see cref="IP2BatchConfigurationContext"/> class.
		''' </summary>
		''' <param name="requests">The requests to batch.</param>
		''' <param name="requestEntryIdMap">A dictionary mapping requests to their corresponding json entry Id.</param>
		Public Sub New(requests As IEnumerable(Of IP2ConfigurationRequest), requestEntryIdMap As IDictionary(Of IP2ConfigurationRequest, String))
			' The requests are enumerated once into a snapshot, so later changes to the source are
			' not seen. Nothing throws ArgumentNullException.
			_Requests = requests.ToList().AsReadOnly()
			' ReadOnlyDictionary wraps the given dictionary without copying it. Later changes made
			' by the caller show through RequestEntryIdMap. Nothing throws.
			_RequestEntryIdMap = New ReadOnlyDictionary(Of IP2ConfigurationRequest, String)(requestEntryIdMap)
		End Sub

#End Region

#Region "IConfigurationProviderContext Members"

		Public ReadOnly Property Name() As String Implements IIP2ConfigurationContext.Name
			Get
				Return "Requests Batch Service"
			End Get
		End Property

		Public ReadOnly Property InnerContexts() As ReadOnlyCollection(Of IIP2ConfigurationContext) Implements IIP2ConfigurationContext.InnerContexts
			Get
				' Rebuilt on every read, and requests whose Context is Nothing are skipped.
				' Example: 3 requests, one with no context, give 2 inner contexts.
				Return Requests.Select(Function(r) r.Context).Where(Function(c) c IsNot Nothing).ToList().AsReadOnly()
			End Get
		End Property

#End Region

	End Class
End Namespace
