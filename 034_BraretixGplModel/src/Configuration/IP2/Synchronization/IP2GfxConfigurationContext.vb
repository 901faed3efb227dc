Imports System.Collections.ObjectModel

Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Defines a context for a gfx request.
	''' </summary>
	Public Class IP2GfxConfigurationContext
		Implements IIP2ConfigurationContext

#Region "Public properties"

#Region "GfxObject"

		Private _GfxObject As IGfxConfigurableObject
		''' <summary>
		''' Gets the GfxObject which will be configured with this request.
		''' </summary>
		Public ReadOnly Property GfxObject() As IGfxConfigurableObject
			Get
				Return _GfxObject
			End Get
		End Property

#End Region

#Region "Requests"

		Private _Requests As ReadOnlyCollection(Of IP2ConfigurationRequest)
		''' <summary>
		''' The requests this context is associated with.
		''' </summary>
		Public ReadOnly Property Requests() As ReadOnlyCollection(Of IP2ConfigurationRequest)
			Get
				Return _Requests
			End Get
		End Property

#End Region

#End Region

#Region "Ctors"

		''' <summary>
		''' Creates a new instance of the <see cref="IP2GfxConfigurationContext"/> class.
		''' </summary>
		''' <param name="gfxObject">The Gfx object whose configuration will change based on the requests.</param>
		''' <param name="requests">The requests to configure on the specified Gfx object.</param>
		Public Sub New(gfxObject As IGfxConfigurableObject, requests As IEnumerable(Of IP2ConfigurationRequest))
			' Stored as given and may be Nothing.
			_GfxObject = gfxObject
			' The list is a snapshot taken here, so later changes to the source sequence are not
			' seen. Nothing throws ArgumentNullException.
			_Requests = requests.ToList().AsReadOnly()
		End Sub

#End Region

#Region "IConfigurationProviderContext Members"

		Public ReadOnly Property Name() As String Implements IIP2ConfigurationContext.Name
			Get
				Return "Gfx Configuration Service"
			End Get
		End Property

		Public ReadOnly Property InnerContexts() As ReadOnlyCollection(Of IIP2ConfigurationContext) Implements IIP2ConfigurationContext.InnerContexts
			Get
				' Rebuilt on every read, and requests with no Context are skipped, so the count
				' can be lower than Requests.Count.
				Return Requests.Select(Function(r) r.Context).Where(Function(c) c IsNot Nothing).ToList().AsReadOnly()
			End Get
		End Property

#End Region

	End Class
End Namespace
