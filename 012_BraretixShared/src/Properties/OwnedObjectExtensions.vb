Namespace Properties

	''' <summary>
	''' Helpers for owned objects.
	''' </summary>	
	Public Module OwnedObjectExtensions

		''' <summary>
		''' Gets the owners up to the targeted owner.
		''' </summary>	
		<System.Runtime.CompilerServices.Extension()>
		Public Function OwnersUpTo(thisOwnedObject As IOwnedObject, targetedOwner As Object) As IEnumerable(Of Object)
			Dim ownersEnum As New List(Of Object)

			Dim nextLevelOwnedObject As IOwnedObject = thisOwnedObject

			Do
				' Reaching the end of the chain, or an owner that is not IOwnedObject, before
				' finding targetedOwner throws. A Nothing targetedOwner therefore always throws.
				If nextLevelOwnedObject Is Nothing Then Throw New InvalidOperationException("The object not owned under the specified one.")

				If nextLevelOwnedObject.Owner IsNot Nothing Then
					' targetedOwner is included as the last element.
					ownersEnum.Add(nextLevelOwnedObject.Owner)

					If nextLevelOwnedObject.Owner Is targetedOwner Then Exit Do
				End If

				nextLevelOwnedObject = TryCast(nextLevelOwnedObject.Owner, IOwnedObject)
			Loop

			Return ownersEnum
		End Function

		''' <summary>
		''' Determines whether the object is owned under the given object.
		''' </summary>	
		<System.Runtime.CompilerServices.Extension()>
		Public Function IsOwnedUnder(thisOwnedObject As IOwnedObject, possibleOwner As Object) As Boolean
			Dim nextLevelOwnedObject As IOwnedObject = thisOwnedObject

			While nextLevelOwnedObject IsNot Nothing
				' A Nothing possibleOwner returns True once an object with no owner is reached.
				If nextLevelOwnedObject.Owner Is possibleOwner Then Return True

				nextLevelOwnedObject = TryCast(nextLevelOwnedObject.Owner, IOwnedObject)
			End While

			Return False
		End Function

		''' <summary>
		''' Determines whether the object is owned under an object of the given type.
		''' </summary>	
		<System.Runtime.CompilerServices.Extension()>
		Public Function IsOwnedUnder(Of T)(thisOwnedObject As IOwnedObject) As Boolean
			Return NearestOwner(Of T)(thisOwnedObject) IsNot Nothing
		End Function

		''' <summary>
		''' Gets the nearest owner.
		''' </summary>	
		<System.Runtime.CompilerServices.Extension()>
		Public Function NearestOwner(Of T)(thisOwnedObject As IOwnedObject) As T
			' The direct owner is checked first, so the closest match wins. The chain end yields
			' the default of T.
			If TypeOf thisOwnedObject.Owner Is T Then
				Return CType(thisOwnedObject.Owner, T)
			ElseIf TypeOf thisOwnedObject.Owner Is IOwnedObject Then
				Return NearestOwner(Of T)(CType(thisOwnedObject.Owner, IOwnedObject))
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Gets the nearest owner.
		''' </summary>	
		<System.Runtime.CompilerServices.Extension()>
		Public Function NearestOwner(thisOwnedObject As IOwnedObject, ParamArray ownerTypes As Type()) As Object
			' Within one level any listed type matches. A nearer level wins over the order of
			' ownerTypes.
			For Each ownerType In ownerTypes
				If ownerType.IsInstanceOfType(thisOwnedObject.Owner) Then
					Return thisOwnedObject.Owner
				End If
			Next

			If TypeOf thisOwnedObject.Owner Is IOwnedObject Then
				Return NearestOwner(CType(thisOwnedObject.Owner, IOwnedObject), ownerTypes)
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Gets the furthest owner.
		''' </summary>	
		<System.Runtime.CompilerServices.Extension()>
		Public Function FurthestOwner(thisOwnedObject As IOwnedObject) As Object
			' With Object, this gives the topmost non-Nothing owner.
			Return FurthestOwner(Of Object)(thisOwnedObject)
		End Function

		''' <summary>
		''' Gets the furthest owner.
		''' </summary>	
		<System.Runtime.CompilerServices.Extension()>
		Public Function FurthestOwner(Of T)(thisOwnedObject As IOwnedObject) As T
			Dim buffer As T = Nothing

			If TypeOf thisOwnedObject.Owner Is T Then
				buffer = CType(thisOwnedObject.Owner, T)
			End If

			' A deeper match replaces buffer. For A owned by B(T), owned by C(T), the result is C.
			If TypeOf thisOwnedObject.Owner Is IOwnedObject Then
				Dim furthesrOwnerFromOwner As T = FurthestOwner(Of T)(CType(thisOwnedObject.Owner, IOwnedObject))
				If furthesrOwnerFromOwner IsNot Nothing Then
					Return furthesrOwnerFromOwner
				End If
			End If

			Return buffer
		End Function

		''' <summary>
		''' Enumerates the owners of the given object.
		''' </summary>	
		<System.Runtime.CompilerServices.Extension()>
		Public Iterator Function Owners(thisOwnedObject As IOwnedObject) As IEnumerable(Of Object)
			' The chain is read lazily, as it stands at enumeration time. It ends after the first
			' owner that is not IOwnedObject, and Nothing owners are never yielded.
			Dim currentOwner As IOwnedObject = thisOwnedObject

			Do While currentOwner IsNot Nothing
				If currentOwner.Owner IsNot Nothing Then
					Yield currentOwner.Owner
				End If

				currentOwner = TryCast(currentOwner.Owner, IOwnedObject)
			Loop
		End Function

	End Module

End Namespace
