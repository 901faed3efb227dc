Imports System.Reflection
Imports Braretix.[Shared].Tools

Namespace Properties

	''' <summary>
	''' Indicates that the associated property is an enum and provides the name of a method 
	''' that must be invoked with the ObjectProperty instance as unique argument to get the 
	''' collection of available members. If no method name is specified, standard enumeration 
	''' members are used as available contents.
	''' </summary>
	<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
	Public Class CustomEnumProviderAttribute
		Inherits ValidatorAttribute

		Private m_MethodName As String
		''' <summary>
		''' The name of the method to invoke to obtain the collection of available enum members.
		''' </summary>
		Public ReadOnly Property MethodName As String
            Get
                Return m_MethodName
            End Get
        End Property

        ''' <summary>
        ''' When set, the callback takes priority over MethodName and over the standard enum members
        ''' in GetEnumMembers. The callback constructors leave MethodName as Nothing and Static as
        ''' False.
        ''' </summary>
        Private m_Callback As Func(Of ObjectProperty, List(Of PropertyEnumMember))
        Public ReadOnly Property Callback As Func(Of ObjectProperty, List(Of PropertyEnumMember))
            Get
                Return m_Callback
            End Get
        End Property

		Private m_Static As Boolean
		''' <summary>
		''' Indicates if the method is static or not.
		''' </summary>
		Public ReadOnly Property [Static] As Boolean
            Get
                Return m_Static
            End Get
        End Property

		''' <summary>
		''' Defaults to False. Only the three- and four-argument method-name constructors and the
		''' callback constructors that take restrictive can set it. Any other instance lets Validate
		''' accept every value.
		''' </summary>
		Private m_Restrictive As Boolean
		''' <summary>
		''' Restrictive
		''' </summary>
		''' <remarks>
		''' If True, then we will not allow user to put a value that is outside the custom enum values.
		''' Otherwise, then user values will be stored even if they are outside the range.
		''' This will also prevent the LeftAddChildAsContent from adding custom messages via the "Add" command.
		''' </remarks>
		Public ReadOnly Property Restrictive As Boolean
            Get
                Return m_Restrictive
            End Get
        End Property

		''' <summary>
		''' Only affects the standard enum branch of GetEnumMembers. Lists from a callback or a
		''' provider method are returned in their own order.
		''' </summary>
		Private m_SortMembers As Boolean
		''' <summary>
		''' Sort Members
		''' </summary>
		''' <remarks>
		''' When true, the collection of returned enumeration members are sorted in alphabetical order
		''' before being made available to client code.
		''' </remarks>
		Public ReadOnly Property SortMembers As Boolean
            Get
                Return m_SortMembers
            End Get
        End Property

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="methodName">The name of the method to invoke.</param>
		Public Sub New(ByVal methodName As String)
            m_MethodName = methodName
			' Same as the field default: the provider is looked up as an instance method of the
			' owner.
			m_Static = False
		End Sub

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="methodName">The name of the method to invoke.</param>
		''' <param name="static">Indicates if the method is static or not.</param>
        Public Sub New(ByVal methodName As String, ByVal [static] As Boolean)

            m_MethodName = methodName
            m_Static = [static]
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal methodName As String, ByVal [static] As Boolean,
            ByVal restrictive As Boolean)
            m_MethodName = methodName
            m_Static = [static]
            m_Restrictive = restrictive
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal methodName As String, ByVal [static] As Boolean,
            ByVal restrictive As Boolean, ByVal sortMembers As Boolean)
            m_MethodName = methodName
            m_Static = [static]
            m_Restrictive = restrictive
            m_SortMembers = sortMembers
        End Sub

        ''' <summary>
        ''' Create a new instance of the attribute
        ''' </summary>
        Public Sub New(ByVal callback As Func(Of ObjectProperty, List(Of PropertyEnumMember)))

            m_Callback = callback
        End Sub

        ''' <summary>
        ''' Creates a new instance of the attribute
        ''' </summary>
        Public Sub New(ByVal callback As Func(Of ObjectProperty, List(Of PropertyEnumMember)), ByVal restrictive As Boolean)

            m_Callback = callback
            m_Restrictive = restrictive
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal callback As Func(Of ObjectProperty, List(Of PropertyEnumMember)), ByVal restrictive As Boolean, ByVal sortMembers As Boolean)

            m_Callback = callback
            m_Restrictive = restrictive
            m_SortMembers = sortMembers
        End Sub

        ''' <summary>
	    ''' Overridden: Validates the value according to the restrictive state of the attribute.
	    ''' </summary>
	    ''' <param name="prop">The property being validated.</param>
	    ''' <param name="value">The value to validate.</param>
	    Public Overrides Function Validate(ByVal prop As ObjectProperty, ByVal value As Object) As Object

            ' Not restrictive: the value is returned unchanged and no member list is built.
            If Not Restrictive Then
                Return value
            End If

            ' With no owner this list is empty, so a restrictive check rejects every value with
            ' ArgumentException.
            Dim members As List(Of PropertyEnumMember) = GetEnumMembers(prop)
            If prop.ValueType Is GetType(String) Then
                ValidateStringProperty(prop, members, CStr(value))
            Else
                ValidateNumericProperty(prop, members, Convert.ToDouble(value))
            End If
            ' The caller always gets the original value back; this validator only accepts or
            ' throws.
            Return value
        End Function

        ''' <summary>
        ''' Validates the specified numeric value against the list of potential members.
        ''' </summary>
        ''' <param name="prop">The property to validate.</param>
        ''' <param name="members">The collection of members to verify against.</param>
        ''' <param name="value">The value to validate.</param>
        Private Sub ValidateNumericProperty(ByVal prop As ObjectProperty, ByVal members As List(Of PropertyEnumMember), ByVal value As Double)

            Dim isValid As Boolean
            For Each member As PropertyEnumMember In members
                ' Exact Double equality. The first match ends the loop, so duplicate members do no
                ' harm.
                If member.NumericValue = value Then
                    isValid = True
                    Exit For
                End If
            Next

            If Not isValid Then
                Throw New ArgumentException(String.Format("The value {0} is not in the list of valid values.", value))
            End If
        End Sub

        ''' <summary>
        ''' Validates the specified string value against the list of potential members.
        ''' </summary>
        ''' <param name="prop">The property to validate.</param>
        ''' <param name="members">The collection of members to verify against.</param>
        ''' <param name="value">The value to validate.</param>
        Private Sub ValidateStringProperty(ByVal prop As ObjectProperty, ByVal members As List(Of PropertyEnumMember), ByVal value As String)

            Dim isValid As Boolean
            For Each member As PropertyEnumMember In members
                ' Case-insensitive match through ToLower on both sides, so "Auto" matches "AUTO".
                ' A Nothing value fails here whenever the list has members.
                If member.Name.ToLower() = value.ToLower() Then
                    isValid = True
                    Exit For
                End If
            Next

            If Not isValid Then
                Throw New ArgumentException(String.Format("The value {0} is not in the list of valid values.", value))
            End If

        End Sub

        ''' <summary>
	    ''' Gets the collection of members of the associated enum.
	    ''' </summary>
	    ''' <param name="prop">The property to whom this attribute is associated.</param>
	    Public Function GetEnumMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            ' Stays False unless every signature check below passes.
            Dim isValid As Boolean

            'First we need to make sure we have the required information
            'We need an owner for this because when a ManageableCollection is created the first one
            'created does not have an owner.  Subsequent ones do because they are created as part of 
            'loading and loading eventually leads back to the owner having a reference to the property
            If prop.Owner Is Nothing Then
                ' This check comes before the callback, so a callback is never invoked for a
                ' property without an owner.
                Return New List(Of PropertyEnumMember)
            End If

            'then we need to see if a callback is defined
            If m_Callback IsNot Nothing Then
                ' Returned as given: not sorted, even when SortMembers is True, and not checked
                ' for Nothing.
                Return m_Callback.Invoke(prop)
            End If

            'then if no custom method name and plain enum then return standard enum members
            If String.IsNullOrEmpty(Me.MethodName) AndAlso prop.ValueType.IsEnum Then
                Dim members = Me.GetStandardEnumMembers(prop)
                If Me.SortMembers Then
                    ' Sorts by Name with the default string comparer and replaces the unsorted
                    ' list.
                    members = (From t In members Order By t.Name).ToList
                End If
                Return members
            End If

            'Now we need to handle the case of using a custom method name for providing these members
            Dim bindingFlags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or If(Me.[Static], BindingFlags.[Static], BindingFlags.Instance)
            Dim methodInfo As MethodInfo = prop.Owner.GetType().GetMethod(Me.MethodName, bindingFlags)

            ' Accepted shapes: no parameters, or one parameter of the property's type or a base
            ' type of it. The return type must be List(Of PropertyEnumMember) or derived from
            ' it.
            If methodInfo Is Nothing Then
                'throw the exception below
            ElseIf methodInfo.GetParameters().Length <= 1 Then

                'More specific signature validation (i.e. needs to be looked at from the method return type and allowed parameters)
                If methodInfo.GetParameters().Count = 1 AndAlso Not methodInfo.GetParameters()(0).ParameterType.IsAssignableFrom(prop.GetType()) Then
                    'throw the exception below
                ElseIf Not GetType(List(Of PropertyEnumMember)).IsAssignableFrom(methodInfo.ReturnType) Then
                    'throw the exception below
                Else
                    isValid = True
                End If

            End If

            If Not isValid Then
                ' Covers both a missing method and a wrong signature. The message names the
                ' method, the property and the owner type.
                Throw New InvalidOperationException(String.Format("The method {0} specified as a custom enum provider for the property {1} of the type {2} does not exist or does not have the signature MethodName(ObjectProperty) As List(Of PropertyEnumMember) or MethodName() As List(Of PropertyEnumMember).", Me.MethodName, prop.Name, prop.Owner.GetType().Name))
            End If

            Try

                Dim itemList As List(Of PropertyEnumMember)
                ' The target is Nothing for a static method and the owner otherwise.
                If methodInfo.GetParameters().Length = 0 Then
                    'No params on method
                    itemList = DirectCast(methodInfo.Invoke(If(Me.[Static], Nothing, prop.Owner), New Object() {}), List(Of PropertyEnumMember))
                Else
                    'Param of type ObjectProperty
                    itemList = DirectCast(methodInfo.Invoke(If(Me.[Static], Nothing, prop.Owner), New Object() {prop}), List(Of PropertyEnumMember))
                End If

                ' Returned unsorted and possibly Nothing, whatever SortMembers says.
                Return itemList

            Catch ex As TargetInvocationException
                ' Rethrows the provider's own exception in place of the reflection wrapper.
                Throw ex.InnerException
            End Try

        End Function

        ''' <summary>
        ''' Gets the collection of members of the specified enum.
        ''' </summary>
        ''' <param name="prop">The property to whom this attribute is associated.</param>
        Private Function GetStandardEnumMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)

            ' One member per pair, in the order EnumTools yields them.
            For Each pair As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(prop.ValueType)
                members.Add(New PropertyEnumMember(pair.Key, pair.Value))
            Next

            Return members
        End Function

    End Class

End Namespace
