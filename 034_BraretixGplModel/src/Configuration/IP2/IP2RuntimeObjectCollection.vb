Namespace Configuration.IP2
	''' <summary>
	''' Runtime object collection
	''' </summary>
	Public Class IP2RuntimeObjectCollection
		Inherits List(Of IP2RuntimeObject)

#Region "Public methods"

		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="items">items to insert in the collection</param>
		Public Sub New(items As IEnumerable(Of IP2RuntimeObject))
			MyBase.New(items)
		End Sub

		''' <summary>
		''' Get a runtime object by its name.
		''' </summary>
		''' <param name="name">object name</param>
		''' <returns>runtime object or <c>Nothing</c> if not found</returns>
		Public Function GetObject(name As String) As IP2RuntimeObject
			Return Me.FirstOrDefault(Function(o As IP2RuntimeObject) Object.Equals(o.Name.Value, name))
		End Function

		''' <summary>
		''' Get a runtime object by its identification
		''' </summary>
		''' <param name="identifier">object identifier</param>
		''' <returns>runtime object or <c>Nothing</c> if not found</returns>
		Public Function GetObject(identifier As IIP2RuntimeObjectIdentifier) As IP2RuntimeObject
			' Both identifiers are cast to IP2RuntimeObjectIdentifier, so an identifier not
			' derived from it throws InvalidCastException. AreEqual is False when either side is
			' Nothing, so a Nothing argument never finds an object. Only the first match is
			' returned.
			Return Me.FirstOrDefault(Function(o As IP2RuntimeObject) IP2RuntimeObjectIdentifier.AreEqual(DirectCast(o.Identifier.Value, IP2RuntimeObjectIdentifier), DirectCast(identifier, IP2RuntimeObjectIdentifier)))
		End Function

		''' <summary>
		''' Get the runtime objects of a given type
		''' </summary>
		''' <param name="runtimeType">object type</param>
		''' <returns>list of runtime objects of the given type</returns>
		Public Function GetObjects(runtimeType As IP2RuntimeObjectType) As List(Of IP2RuntimeObject)
			' Every object needs an identifier value here. The result keeps collection order and
			' is empty when nothing matches.
			Return Me.Where(Function(o As IP2RuntimeObject) o.Identifier.Value.Type = runtimeType).ToList()
		End Function

#End Region

	End Class

End Namespace
