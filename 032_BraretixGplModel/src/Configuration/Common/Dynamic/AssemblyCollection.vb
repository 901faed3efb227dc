Imports Braretix.Shared.Collections

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' Represents the collection of <see cref="Assembly"/>.
	''' </summary>
	<Serializable>
	Public Class AssemblyCollection
		Inherits PowerList(Of Assembly)

#Region "Constructors"

		''' <summary>
		''' Creates a new instance of <see cref="AssemblyCollection"/>.
		''' </summary>
		Public Sub New()
			' Creates an empty collection with the default PowerList setup.
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="AssemblyCollection"/>.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			' Needed for deserialization; it only forwards to the PowerList constructor.
			MyBase.New(info, context)
		End Sub

#End Region

	End Class

End Namespace
