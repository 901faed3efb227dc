Imports Braretix.Shared.Tools

Namespace Platforms
    ''' <summary>
    ''' Indicates to a <see cref="PlatformInheritedTypesSurrogateResolver"/> that the class bearing 
    ''' this attribute is expected to inherit from another class, and should replace its inherited 
    ''' type in inventory lookups.
    ''' </summary>
    ''' <remarks>Only one class that inherits a given type can bear this attribute.</remarks>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class PlatformInheritedSurrogateAttribute
        Inherits Attribute
    End Class

    ''' <summary>
    ''' Represents a resolver for platform inventory lookups.
    ''' </summary>
    ''' <remarks>
    ''' The purpose of this class is to facilitate inventory lookups for a 
    ''' model type given a platform type.
    ''' </remarks>
    Public Class PlatformInheritedTypesSurrogateResolver
        ''' <summary>
        ''' Maps a base type to the concrete class that replaces it. Each base type has one entry,
        ''' and a later registration for the same base type overwrites the earlier one.
        ''' </summary>
        Private m_InheritedSurrogate As New Dictionary(Of Type, Type)()

	#Region "Public Methods"
		''' <summary>
		''' Registers into the resolver a surrogate inheritance for each type inheriting
		''' from a type and bearing the <see cref="PlatformInheritedSurrogateAttribute"/>.  
		''' </summary>
		''' <param name="asm">The <see cref="System.Reflection.Assembly"/> to examine.</param>
		Public Sub Register(asm As Reflection.Assembly)
			For Each t In ReflectionTools.GetAssemblyLoadableTypes(asm)
				' Abstract classes are skipped, because a surrogate has to be instantiable.
				If t.IsClass AndAlso Not t.IsAbstract Then
					' Inherit is False, so the attribute counts only where it is declared; a
					' subclass of a surrogate is not registered just by inheriting the attribute.
					Dim surrogate = t.GetCustomAttributes(GetType(PlatformInheritedSurrogateAttribute), False).FirstOrDefault()
                    If surrogate Is Nothing Then
                        Continue For
                    End If

					' Only the direct base type is registered. If that base is abstract the
					' overload below throws, which stops the scan and leaves the remaining types
					' unregistered.
					Register(t.BaseType, t)
				End If
			Next
		End Sub
	#End Region

	#Region "Private Methods"
		Private Sub Register(inheritedType As Type, surrogateType As Type)
			If inheritedType Is Nothing Then
				Throw New ArgumentNullException("inheritedType", $"Argument {NameOf(inheritedType)} cannot be null.")
			End If
			If inheritedType.IsAbstract Then
                Throw New ArgumentException($"{inheritedType.FullName} is not an instantiatable type.", NameOf(inheritedType))
			End If
			If surrogateType Is Nothing Then
				Throw New ArgumentNullException("surrogateType", $"Argument {NameOf(surrogateType)} cannot be null.")
			End If
			If surrogateType.IsAbstract Then
				Throw New ArgumentException($"{surrogateType.FullName} is not an instantiatable type.", NameOf(surrogateType))
			End If
			' The surrogate must derive directly from the type it replaces. A chain A, B, C is
			' registered as A to B and B to C, then flattened by recursive resolution.
			If Not surrogateType.BaseType Is inheritedType Then
				Throw New ArgumentException($"{surrogateType.FullName} does not inherit from {inheritedType.FullName}", NameOf(surrogateType))
			End If

			' Indexer assignment, so registering again replaces the entry instead of throwing.
			m_InheritedSurrogate(inheritedType) = surrogateType
		End Sub
	#End Region

	#Region "Methods - Inventory lookups"
        ''' <summary>
        ''' Resolves a platform type to a model type using a type full name during a lookup.
        ''' </summary>
        ''' <param name="typeFullName">The fullname of the type to resolve during the lookup.</param>
        ''' <returns>Returns either the original type or its resolved surrogate
        ''' type as defined by the <see cref="PlatformInheritedSurrogateAttribute"/>.</returns>
        Public Function Resolve(typeFullName As String) As Type
            ' Only registered base types are searched. A name that is not a key gives Nothing, not
            ' a type found by name.
            For Each type In m_InheritedSurrogate.Keys
                ' String.Equals without a comparison argument is ordinal and case-sensitive.
                If type.FullName.Equals(typeFullName) Then
                    Return Resolve(type)
                End If
            Next

            Return Nothing
        End Function

		''' <summary>
		''' Resolves a platform type to a model type during a lookup.
		''' </summary>
		''' <param name="type">The type to resolve during the lookup.</param>
		''' <returns>Returns either the original type or its resolved surrogate
		''' type as defined by the <see cref="PlatformInheritedSurrogateAttribute"/>.</returns>
		Public Function Resolve(type As Type) As Type
			' Recursion is on, so the last surrogate in the chain is returned: with A to B and B
			' to C registered, Resolve(A) gives C.
			Return Resolve(type, True)
		End Function

		''' <summary>
		''' Resolves a platform type to a model type during a lookup.
		''' </summary>
		''' <param name="type">The type to resolve during the lookup.</param>
		''' <param name="recurse">Indicates if surrogates should be resolved
		''' recursively.</param>
		''' <returns>Returns either the original type or its resolved surrogate
		''' type as defined by the <see cref="PlatformInheritedSurrogateAttribute"/>.</returns>
		Public Function Resolve(type As Type, recurse As Boolean) As Type
			Dim surrogate As Type = Nothing

			If TryGetInheritedSurrogate(type, recurse, surrogate) Then
				Return surrogate
			End If
			' Types without a surrogate, including Nothing, are returned unchanged.
			Return type
		End Function

		''' <summary>
		''' Attempts to retrieve the inherited surrogate type for a given type.
		''' </summary>
		''' <param name="type">The type for which to retrieve the surrogate type.</param>
		''' <param name="surrogateType">The surrogate type.  Initially this field is
		''' the original type to check, and upon success it will contain the
		''' type defined by the <see cref="PlatformInheritedSurrogateAttribute"/>.</param>
		''' <returns>Returns True if the surrogate type was obtained, or False
		''' otherwise.</returns>
		Public Function TryGetInheritedSurrogate(type As Type, ByRef surrogateType As Type) As Boolean
			Return TryGetInheritedSurrogate(type, True, surrogateType)
		End Function

		''' <summary>
		''' Attempts to retrieve the inherited surrogate type for a given type.
		''' </summary>
		''' <param name="type">The type for which to retrieve the surrogate type.</param>
		''' <param name="recurse">Indicates if the surrogates should be resolved
		''' recursively.</param>
		''' <param name="surrogateType">The surrogate type.  Initially this field is
		''' the original type to check, and upon success it will contain the
		''' type defined by the <see cref="PlatformInheritedSurrogateAttribute"/>.</param>
		''' <returns>Returns True if the surrogate type was obtained, or False
		''' otherwise.</returns>
		Public Function TryGetInheritedSurrogate(type As Type, recurse As Boolean, ByRef surrogateType As Type) As Boolean
			' On a miss TryGetValue sets surrogateType to Nothing, so after a False result the
			' ByRef argument no longer holds the type that was passed in.
			If type IsNot Nothing AndAlso m_InheritedSurrogate.TryGetValue(type, surrogateType) Then
				If recurse Then
					Dim foundRecursiveSurrogate As Type = Nothing

					' The recursion always ends, because each entry maps a type to one of its
					' direct subclasses and a type cannot be its own ancestor.
					If TryGetInheritedSurrogate(surrogateType, True, foundRecursiveSurrogate) Then
						' The first-level surrogate is kept when no deeper entry exists.
						surrogateType = foundRecursiveSurrogate
					End If
				End If
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Indicates if an inherited surrogate type exists for a given type.
		''' </summary>
		''' <param name="type">The type to check for the specific 
		''' <see cref="PlatformInheritedSurrogateAttribute"/>.</param>
		''' <returns>Returns True if the platform type inherits from a given model type,
		''' or False otherwise.</returns>
		Public Function HasInheritedSurrogate(type As Type) As Boolean
			' Nothing is passed as the ByRef target to discard the result; only the first level is
			' checked, since any entry proves a surrogate exists.
			Return TryGetInheritedSurrogate(type, False, Nothing)
		End Function

        ''' <summary>
        ''' Creates an instance of a type, resolved through the inheritance
        ''' surrogate.
        ''' </summary>
        ''' <param name = "type">The type to instantiate.</param>
        ''' <returns>
        ''' Returns a reference to the created object.
        ''' </returns>
        ''' <remarks>The object is created using the default constructor of
        ''' the resolved type.</remarks>
        Public Function CreateInstance(type As Type) As Object
            ' Activator uses the resolved type, so the surrogate, not the requested type, needs a
            ' public parameterless constructor; without one MissingMethodException is thrown.
            Return Activator.CreateInstance(Resolve(type))

        End Function

        ''' <summary>
        ''' Creates an instance of a type, resolved through the inheritance
        ''' surrogate, using the constructor that best matches the specified 
        ''' parameters.
        ''' </summary>
        ''' <param name = "type">The type to instantiate.</param>
        ''' <param name="args">An array of arguments that match in number, order, and
        ''' type the parameters of the constructor to invoke.</param>
        ''' <returns>
        ''' Returns a reference to the created object.
        ''' </returns>
        Public Function CreateInstance(type As Type, _
                                       ParamArray args() As Object) As Object
            ' The arguments are matched against the surrogate's constructors, not those of the
            ' requested type.
            Return Activator.CreateInstance(Resolve(type), _
                                            args)

        End Function

        ''' <summary>
        ''' Creates an instance of a type, resolved through the inheritance
        ''' surrogate.
        ''' </summary>
        ''' <typeparam name = "T">The type to instantiate.</typeparam>
        ''' <returns>
        ''' Returns a reference to the created object.
        ''' </returns>
        ''' <remarks>The object is created using the default constructor of
        ''' the resolved type.</remarks>
        Public Function CreateInstance(Of T)() As T
            ' The cast to T succeeds because a surrogate always derives from the type it replaces.
            Return CType(Activator.CreateInstance(Resolve(GetType(T))), _
                         T)

        End Function

        ''' <summary>
        ''' Creates an instance of a type, resolved through the inheritance
        ''' surrogate, using the constructor that best matches the specified 
        ''' parameters.
        ''' </summary>
        ''' <typeparam name = "T">The type to instantiate.</typeparam>
        ''' <param name="args">An array of arguments that match in number, order, and
        ''' type the parameters of the constructor to invoke.</param>
        ''' <returns>Returns a reference to the created object.</returns>
        Public Function CreateInstance(Of T)(ParamArray args() As Object) As T
            Return CType(Activator.CreateInstance(Resolve(GetType(T)), _
                                                  args), _
                         T)

        End Function
	#End Region

	End Class

End Namespace
