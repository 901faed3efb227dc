Imports Braretix.Shared.Identity

Namespace Collections
	''' <summary>
	''' A collection whose elements are reached by a string key.
	''' </summary>
	Public Interface IKeyedCollection

		Property IdentityGenerator As IIdentityGenerator

		Function GetElementKey(ByVal element As Object) As String
		Function GetElementFromKey(ByVal key As String) As Object
		Sub AddElement(ByVal key As String, ByVal element As Object)
		Function RemoveElement(ByVal key As String) As Boolean

	End Interface

	Public Interface IKeyedGenericCollection(Of T)
		Inherits IKeyedCollection

		Overloads Function GetElementKey(ByVal element As T) As String
		Overloads Function GetElementFromKey(ByVal key As Object) As T
		Overloads Sub AddElement(ByVal key As String, ByVal element As T)

	End Interface

	''' <summary>
	''' Supplies element keys for collections that do not hold them.
	''' </summary>
	Public Interface ICollectionElementKeyProvider

		Function CanProvideElementKey(ByVal collection As IList) As Boolean
		Function GetElementKey(ByVal collection As IList, ByVal element As Object) As String
		Function GetElementFromKey(ByVal collection As IList, ByVal key As String) As Object

	End Interface
End Namespace
