Namespace Runtime


	''' <summary>
	''' Type -> attributes cache.
	''' </summary>
	Public Class TypeAttributesCache

		''' <summary>
		''' The inherited attributes.
		''' </summary>
		Private m_TypeInheritedAttributes As New Dictionary(Of Type, Dictionary(Of Type, Object()))

		''' <summary>
		''' The non inherited attributes.
		''' </summary>
		Private m_TypeNotInheritedAttributes As New Dictionary(Of Type, Dictionary(Of Type, Object()))

		''' <summary>
		''' The lock object.
		''' </summary>
		Private m_Lock As New Object

		''' <summary>
		''' Gets the lock object.
		''' </summary>
		Private ReadOnly Property Lock As Object
			Get
				Return Me.m_Lock
			End Get
		End Property

		''' <summary>
		''' Gets the type attributes dictionary.
		''' </summary>
		Private Function GetTypeAttributesDictionary(inherit As Boolean) As Dictionary(Of Type, Dictionary(Of Type, Object()))
			' Results differ by inherit flag, so each flag gets its own cache.
			Return If(inherit, Me.m_TypeInheritedAttributes, Me.m_TypeNotInheritedAttributes)
		End Function

		''' <summary>
		''' Determines whether the specific attribute is defined on the given type.
		''' </summary>
		Public Function IsDefined(objectType As Type, attributeType As Type, inherit As Boolean) As Boolean
			Return Me.GetCustomAttributes(objectType, attributeType, inherit).Count > 0
		End Function

		''' <summary>
		''' Gets the custom attributes of the specified type applied to the given type.
		''' </summary>
		Public Function GetCustomAttributes(objectType As Type, attributeType As Type, inherit As Boolean) As Object()
			' One lock guards both dictionaries. Running the reflection call inside it stops two
			' first-time callers from both adding the same key, which Dictionary.Add would reject.
			SyncLock Me.Lock
				Dim attributesDictionary As Dictionary(Of Type, Dictionary(Of Type, Object())) = Me.GetTypeAttributesDictionary(inherit)

				Dim cachedAttributes As Dictionary(Of Type, Object()) = Nothing

				If Not attributesDictionary.TryGetValue(objectType, cachedAttributes) Then
					cachedAttributes = New Dictionary(Of Type, Object())
					attributesDictionary.Add(objectType, cachedAttributes)
				End If

				Dim objectNameAttributes As Object() = Nothing

				' The same array instance is returned on every call, so callers must not modify
				' it.
				If cachedAttributes.TryGetValue(attributeType, objectNameAttributes) Then Return objectNameAttributes

				' Empty results are cached too, so a missing attribute is not looked up again.
				' IsDefined depends on this array's Count.
				objectNameAttributes = objectType.GetCustomAttributes(attributeType, inherit)
				cachedAttributes.Add(attributeType, objectNameAttributes)

				Return objectNameAttributes
			End SyncLock
		End Function

	End Class

End Namespace
