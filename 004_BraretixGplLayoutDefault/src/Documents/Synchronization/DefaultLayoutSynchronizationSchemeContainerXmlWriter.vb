' Lets the XML object writing handle DefaultLayoutSynchronizationSchemeContainer and any subclass
' of it, resolving XML type names against the assembly this code runs in.
Imports System.Reflection
Imports Braretix.Shared.Properties

Namespace Documents.Synchronization
	Public Class DefaultLayoutSynchronizationSchemeContainerXmlWriter
		Inherits ComponentXmlWriter

		Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
			Get
				' A new resolver is built on every access.
				Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly)
			End Get
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			Return GetType(DefaultLayoutSynchronizationSchemeContainer).IsAssignableFrom(objectType)
		End Function

	End Class
End Namespace
