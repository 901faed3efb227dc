' Reflection helpers in three groups. One group tests whether a type derives from or implements
' another type, including open generic definitions, by walking a type's interfaces and base chain.
' Another group attaches and detaches event handlers by name. A few single-purpose lookups
' tolerate types that cannot be loaded. IsTypeOf hands generic bases to IsTypeOfGeneric, which
' hands open definitions to IsTypeOfGenericDefinition. The registration overload that takes a
' method name returns the delegate it attached, and the matching unregistration overload rebuilds
' an equal delegate from the same owner and method name.
Imports System.Reflection

Namespace Tools
    Public NotInheritable Class ReflectionTools
        ''' <summary>
        ''' The type of the assembly-qualified name, or Nothing when its assembly cannot be loaded.
        ''' </summary>
        Public Shared Function GetTypeIfLoadable(ByVal typeName As String) As Type
            Try
                ' With throwOnError False an unresolved name gives Nothing, and the Catch also
                ' turns any exception that still escapes, such as a failure loading a found
                ' assembly, into Nothing.
                Return Type.GetType(typeName, False)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' A non-generic base is tested with IsAssignableFrom, so the same type, a base class or an
        ''' implemented interface all count, e.g. List(Of Integer) against IEnumerable gives True; a
        ''' Nothing argument gives False rather than throwing.
        ''' </summary>
        Public Shared Function IsTypeOf(ByVal type As Type, ByVal baseType As Type) As Boolean
            If type Is Nothing OrElse baseType Is Nothing Then Return False
            If baseType.IsGenericType Then Return IsTypeOfGeneric(type, baseType)
            Return baseType.IsAssignableFrom(type)
        End Function

        ''' <summary>
        ''' A closed generic such as IList(Of String) is tested with IsAssignableFrom, while an open
        ''' definition such as List(Of ) needs the structural walk, since IsAssignableFrom does not
        ''' relate open definitions to constructed types.
        ''' </summary>
        Public Shared Function IsTypeOfGeneric(ByVal type As Type, ByVal genericBaseType As Type) As Boolean
            If type Is Nothing OrElse genericBaseType Is Nothing Then Return False
            If Not (genericBaseType.IsGenericType) Then Return False
            If genericBaseType.IsGenericTypeDefinition Then Return IsTypeOfGenericDefinition(type, genericBaseType)
            Return genericBaseType.IsAssignableFrom(type)
        End Function

        Public Shared Function IsTypeOfGenericDefinition(ByVal type As Type, ByVal genericBaseTypeDefinition As Type) As Boolean
            If type Is Nothing OrElse genericBaseTypeDefinition Is Nothing Then Return False
            If Not (genericBaseTypeDefinition.IsGenericTypeDefinition) Then Return False

            ' A type matches when it is the definition itself or a construction of it, e.g.
            ' List(Of Integer).GetGenericTypeDefinition() is List(Of ).
            If (type.IsGenericType) Then
                If type.IsGenericTypeDefinition Then
                    If type Is genericBaseTypeDefinition Then Return True
                ElseIf type.GetGenericTypeDefinition() Is genericBaseTypeDefinition Then
                    Return True
                End If
            End If

            ' Interfaces are searched only for an interface definition, each one recursively; an
            ' interface's BaseType is Nothing, so that branch ends at the Nothing guard.
            If genericBaseTypeDefinition.IsInterface Then
                For Each interfaceType As Type In type.GetInterfaces()
                    If IsTypeOfGenericDefinition(interfaceType, genericBaseTypeDefinition) Then Return True
                Next
            End If
            ' The recursion climbs the base chain until BaseType becomes Nothing above Object,
            ' where the guard returns False.
            Return IsTypeOfGenericDefinition(type.BaseType, genericBaseTypeDefinition)
        End Function

        ''' <summary>
        ''' Returns the constructed type rather than a Boolean so callers can read its generic
        ''' arguments, e.g. List(Of String) with IEnumerable(Of ) yields IEnumerable(Of String) from
        ''' its interfaces; when several constructions exist, whichever GetInterfaces lists first
        ''' wins.
        ''' </summary>
        Public Shared Function TryGetGenericConstructedTypeOf(ByVal type As Type, ByVal genericDefinitionType As Type) As Type
            If type Is Nothing OrElse genericDefinitionType Is Nothing Then Return Nothing
            If (type.IsConstructedGenericType = True AndAlso type.GetGenericTypeDefinition() Is genericDefinitionType) Then Return type
            If (genericDefinitionType.IsInterface) Then
                For Each implementedInterfaceType As Type In type.GetInterfaces()
                    Dim constructedType As Type = TryGetGenericConstructedTypeOf(implementedInterfaceType, genericDefinitionType)
                    If (constructedType IsNot Nothing) Then Return constructedType
                Next
            End If
            ' Base-chain recursion ends when BaseType is Nothing, which the guard turns into a
            ' Nothing result.
            Return TryGetGenericConstructedTypeOf(type.BaseType, genericDefinitionType)
        End Function

        ''' <summary>
        ''' GetEvent without binding flags finds only public events, and AddEventHandler throws if
        ''' handler is not of the event's delegate type.
        ''' </summary>
        Public Shared Sub RegisterEventHandler(ByVal objWithEvent As Object, ByVal eventName As String, ByVal handler As [Delegate])
            If objWithEvent Is Nothing Then
                Throw New ArgumentException("An object instance must be specified as event source.", "objwithEvent")
            End If
            If String.IsNullOrEmpty(eventName) Then
                Throw New ArgumentException("An event name must be specified.", "eventName")
            End If
            If handler Is Nothing Then
                Throw New ArgumentException("An event handler must be specified.", "handler")
            End If

            Dim eventRef As EventInfo = objWithEvent.[GetType]().GetEvent(eventName)
            If eventRef Is Nothing Then
                Throw New InvalidOperationException(String.Format("An event named '{0}' could not be found on object of type '{1}'", eventName, objWithEvent.[GetType]().FullName))
            Else
                objWithEvent.[GetType]().GetEvent(eventName).AddEventHandler(objWithEvent, handler)
            End If
        End Sub

        ''' <summary>
        ''' The handler method may be public or non-public but must be an instance method of
        ''' objectWithHandler; the returned delegate is the one attached, so a caller can later
        ''' detach it directly.
        ''' </summary>
        Public Shared Function RegisterEventHandler(ByVal objWithEvent As Object, ByVal eventName As String, ByVal objectWithHandler As Object, ByVal handlerMethodName As String) As [Delegate]
            If objWithEvent Is Nothing Then
                Throw New ArgumentException("An object instance must be specified as event source.", "objwithEvent")
            End If
            If String.IsNullOrEmpty(eventName) Then
                Throw New ArgumentException("An event name must be specified.", "eventName")
            End If
            If objectWithHandler Is Nothing Then
                Throw New ArgumentException("An object instance must be specified as event handler owner.", "objectWithHandler")
            End If
            If String.IsNullOrEmpty(handlerMethodName) Then
                Throw New ArgumentException("An handler method name must be specified.", "handlerMethodName")
            End If

            Dim eventRef As EventInfo = objWithEvent.[GetType]().GetEvent(eventName)

            If eventRef Is Nothing Then
                Throw New InvalidOperationException(String.Format("An event named '{0}' could not be found on object of type '{1}'", eventName, objWithEvent.[GetType]().FullName))
            Else
                Dim [delegate] As [Delegate]
                Dim methodRef As MethodInfo = objectWithHandler.[GetType]().GetMethod(handlerMethodName, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)

                If methodRef Is Nothing Then
                    Throw New InvalidOperationException(String.Format("A method named '{0}' could not be found on object of type '{1}'", handlerMethodName, objectWithHandler.[GetType]().FullName))
                End If

                ' CreateDelegate throws ArgumentException when the method's signature does not fit
                ' the event's delegate type.
                [delegate] = [Delegate].CreateDelegate(eventRef.EventHandlerType, objectWithHandler, methodRef)

                objWithEvent.[GetType]().GetEvent(eventName).AddEventHandler(objWithEvent, [delegate])

                Return [delegate]
            End If
        End Function

        ''' <summary>
        ''' Expects the same delegate that was attached, e.g. the one returned by the name-based
        ''' RegisterEventHandler.
        ''' </summary>
        Public Shared Sub UnregisterEventHandler(ByVal objwithEvent As Object, ByVal eventName As String, ByVal handler As [Delegate])
            If objwithEvent Is Nothing Then
                Throw New ArgumentException("An object instance must be specified as event source.", "objwithEvent")
            End If
            If String.IsNullOrEmpty(eventName) Then
                Throw New ArgumentException("An event name must be specified.", "eventName")
            End If

            Dim eventRef As EventInfo = objwithEvent.[GetType]().GetEvent(eventName)

            If eventRef Is Nothing Then
                Throw New InvalidOperationException(String.Format("An event named '{0}' could not be found on object of type '{1}'", eventName, objwithEvent.[GetType]().FullName))
            Else
                objwithEvent.[GetType]().GetEvent(eventName).RemoveEventHandler(objwithEvent, handler)
            End If
        End Sub

        Public Shared Sub UnregisterEventHandler(ByVal objwithEvent As Object, ByVal eventName As String, ByVal objectWithHandler As Object, ByVal handlerMethodName As String)
            If objwithEvent Is Nothing Then
                Throw New ArgumentException("An object instance must be specified as event source.", "objwithEvent")
            End If
            If String.IsNullOrEmpty(eventName) Then
                Throw New ArgumentException("An event name must be specified.", "eventName")
            End If
            If objectWithHandler Is Nothing Then
                Throw New ArgumentException("An object instance must be specified as event handler.", "objectWithHandler")
            End If
            If String.IsNullOrEmpty(handlerMethodName) Then
                Throw New ArgumentException("An handler method name must be specified.", "handlerMethodName")
            End If

            Dim eventRef As EventInfo = objwithEvent.[GetType]().GetEvent(eventName)

            If eventRef Is Nothing Then
                Throw New InvalidOperationException(String.Format("An event named '{0}' could not be found on object of type '{1}'", eventName, objwithEvent.[GetType]().FullName))
            Else
                Dim methodRef As MethodInfo = objectWithHandler.[GetType]().GetMethod(handlerMethodName, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)

                If methodRef Is Nothing Then
                    Throw New InvalidOperationException(String.Format("A method named '{0}' could not be found on object of type '{1}'", handlerMethodName, objectWithHandler.[GetType]().FullName))
                Else
                    ' A newly created delegate over the same target and method compares equal to
                    ' the attached one, so removal finds it without the caller keeping the
                    ' original delegate.
                    Dim [delegate] As [Delegate] = [Delegate].CreateDelegate(eventRef.EventHandlerType, objectWithHandler, methodRef)

                    objwithEvent.[GetType]().GetEvent(eventName).RemoveEventHandler(objwithEvent, [delegate])
                End If
            End If
        End Sub
        ''' <summary>
        ''' The number of base-type steps from type up to relatedType (0 for the same type). An
        ''' interface counts one step above the highest base type still implementing it. Nothing
        ''' when type is not assignable to relatedType.
        ''' </summary>
        Public Shared Function ComputeTypeRelationDepth(ByVal type As Type, ByVal relatedType As Type) As Integer?
            ' Example: String against Object gives 1 by one base step. List(Of Integer) against
            ' IEnumerable gives 1, because the base Object no longer implements IEnumerable, so
            ' the interface is counted one step above List.
            If type Is Nothing OrElse relatedType Is Nothing OrElse Not relatedType.IsAssignableFrom(type) Then Return Nothing

            Dim depth As Integer = 0
            Dim current As Type = type
            While current IsNot Nothing
                If current Is relatedType Then Return depth
                If relatedType.IsInterface AndAlso (current.BaseType Is Nothing OrElse Not relatedType.IsAssignableFrom(current.BaseType)) Then Return depth + 1
                current = current.BaseType
                depth += 1
            End While
            ' Reached when the chain runs out without meeting relatedType, e.g. an interface type
            ' measured against Object: its BaseType is Nothing, so the loop stops after one step
            ' and returns 1.
            Return depth
        End Function


        ''' <summary>
        ''' The types of the assembly that load; the ones that fail with a ReflectionTypeLoadException are skipped.
        ''' </summary>
        Public Shared Function GetAssemblyLoadableTypes(ByVal asm As Assembly) As Type()
            Try
                Return asm.GetTypes()
            Catch ex As ReflectionTypeLoadException
                ' ex.Types holds Nothing in the slots of types that failed to load, and dropping
                ' them keeps the types that did load.
                Return ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
        End Function


        ''' <summary>
        ''' The default value of a type: a zeroed instance for value types, Nothing otherwise.
        ''' </summary>
        Public Shared Function GetTypeDefault(ByVal type As Type) As Object
            If type IsNot Nothing AndAlso type.IsValueType Then
                ' Activator.CreateInstance on a value type gives its zero-initialised value, e.g.
                ' 0 for Integer or False for Boolean.
                Return Activator.CreateInstance(type)
            End If
            Return Nothing
        End Function

    End Class
End Namespace
