' Attaches conversion logic to a field or property, either as two delegates or as the names of a
' test method and a convert method declared on the property's owner type. CanConvert and Convert
' use a delegate when one was supplied. Otherwise they find the named method by reflection, check
' its signature and invoke it on the owner, or with no target when Static is set. Several
' instances may decorate the same member.
Imports System.Reflection

Namespace Properties
	<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=True)>
	Public NotInheritable Class PropertyValueConversionAttribute

		Inherits Attribute

#Region "Fields"

		Private m_CanConvertMethodName	As String
		Private m_ConvertMethodName		As String
		Private m_Static				As Boolean
		''' <summary>
		''' Delegates cannot be attribute arguments, so these are only set when the attribute is
		''' constructed in code through the callback constructor.
		''' </summary>
		Private m_CanConvertCallback	As Func(Of ObjectProperty, Object, Type, Boolean)
		Private m_ConvertCallback		As Func(Of ObjectProperty, Object, Type, Object)

#End Region

#Region "Properties"

		Public Property CanConvertMethodName() As String
			Get
				Return m_CanConvertMethodName
			End Get
			Set(value As String)
				m_CanConvertMethodName = value
			End Set
		End Property

		Public Property ConvertMethodName() As String
			Get
				Return m_ConvertMethodName
			End Get
			Set(value As String)
				m_ConvertMethodName = value
			End Set
		End Property

		Public Property [Static]() As Boolean
			Get
				Return m_Static
			End Get
			Set(value As Boolean)
				m_Static = value
			End Set
		End Property

		Public ReadOnly Property CanConvertCallback() As Func(Of ObjectProperty, Object, Type, Boolean)
			Get
				Return m_CanConvertCallback
			End Get
		End Property

		Public ReadOnly Property ConvertCallback() As Func(Of ObjectProperty, Object, Type, Object)
			Get
				Return m_ConvertCallback
			End Get
		End Property

#End Region

#Region "Constructor"

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(canConvertMethodName As String, convertMethodName As String)
			' Instance methods are the default for the name-based form.
			Me.New(canConvertMethodName, convertMethodName, False)
		End Sub

		Public Sub New(canConvertMethodName As String, convertMethodName As String, [static] As Boolean)
			MyBase.New()

			m_CanConvertMethodName = canConvertMethodName
			m_ConvertMethodName = convertMethodName
			m_Static = [static]
		End Sub

		Public Sub New(canConvertCallback As Func(Of ObjectProperty, Object, Type, Boolean), convertCallback As Func(Of ObjectProperty, Object, Type, Object))
			MyBase.New()

			m_CanConvertCallback = canConvertCallback
			m_ConvertCallback = convertCallback
		End Sub

#End Region

		Public Function CanConvert(prop As ObjectProperty, value As Object, targetType As Type) As Boolean
			' A supplied test delegate takes precedence over CanConvertMethodName.
			If CanConvertCallback IsNot Nothing Then
				Return CanConvertCallback(prop, value, targetType)
			Else
				Return CanConvertReflectionInvoke(prop, value, targetType)
			End If
		End Function

		Private Function CanConvertReflectionInvoke(prop As ObjectProperty, value As Object, targetType As Type) As Boolean
			' When no test method is named, the value is reported as not convertible rather than
			' failing.
			If String.IsNullOrEmpty(CanConvertMethodName) Then
				Return False
			End If

			If prop.Owner Is Nothing Then
				Throw New InvalidOperationException("Cannot invoke value conversion test on a property when its owner is unknown")
			End If

			' Public and non-public members are searched, but only the static or only the instance
			' ones depending on Static. Private methods of a base type of the owner are not found,
			' and an overloaded name makes GetMethod throw AmbiguousMatchException.
			Dim bindingFlags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or If([Static], BindingFlags.Static, BindingFlags.Instance)
			Dim method As MethodInfo = prop.Owner.GetType().GetMethod(CanConvertMethodName, bindingFlags)

			Dim hasValidSignature As Boolean = False
			' The first parameter may be the property's type or one of its base types. The other
			' parameters and the Boolean return must match exactly.
			If method IsNot Nothing AndAlso method.GetParameters().Length = 3 AndAlso method.GetParameters(0).ParameterType.IsAssignableFrom(prop.GetType()) AndAlso GetType(Object) Is method.GetParameters(1).ParameterType AndAlso GetType(Type) Is method.GetParameters(2).ParameterType AndAlso GetType(Boolean) Is method.ReturnType Then
				hasValidSignature = True
			End If
			If Not hasValidSignature Then
				Throw New InvalidOperationException(String.Format("The method '{0}' used for testing value conversion on property '{1}' of the type {2} does not exist or does not have the signature MethodName(ObjectProperty, Object, Type) As Boolean", CanConvertMethodName, prop.Name, prop.Owner.GetType().Name))
			End If
			' Static methods are invoked with no target; the boxed result is returned as the
			' Boolean answer.
			Return method.Invoke(If([Static], Nothing, prop.Owner), New Object() {prop, value, targetType})
		End Function

		Public Function Convert(prop As ObjectProperty, value As Object, targetType As Type) As Object
			If ConvertCallback IsNot Nothing Then
				Return ConvertCallback(prop, value, targetType)
			Else
				Return ConvertReflectionInvoke(prop, value, targetType)
			End If
		End Function

		Private Function ConvertReflectionInvoke(prop As ObjectProperty, value As Object, targetType As Type) As Object
			' Without a convert method name the conversion yields Nothing instead of throwing.
			If String.IsNullOrEmpty(ConvertMethodName) Then
				Return Nothing
			End If

			If prop.Owner Is Nothing Then
				Throw New InvalidOperationException("Cannot invoke value conversion on a property when its owner is unknown")
			End If

			Dim bindingFlags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or If([Static], BindingFlags.Static, BindingFlags.Instance)
			Dim method As MethodInfo = prop.Owner.GetType().GetMethod(ConvertMethodName, bindingFlags)

			Dim hasValidSignature As Boolean = False
			' Same rules as the test method, except the return type must be exactly Object: a
			' method declared As String is rejected even though a String is an Object.
			If method IsNot Nothing AndAlso method.GetParameters().Length = 3 AndAlso method.GetParameters(0).ParameterType.IsAssignableFrom(prop.GetType()) AndAlso GetType(Object) Is method.GetParameters(1).ParameterType AndAlso GetType(Type) Is method.GetParameters(2).ParameterType AndAlso GetType(Object) Is method.ReturnType Then
				hasValidSignature = True
			End If
			If Not hasValidSignature Then
				Throw New InvalidOperationException(String.Format("The method '{0}' used for value conversion on property '{1}' of the type {2} does not exist or does not have the signature MethodName(ObjectProperty, Object, Type) As Object", ConvertMethodName, prop.Name, prop.Owner.GetType().Name))
			End If
			' The owner instance is the target unless Static is set; whatever the method returns
			' is passed back unchanged.
			Return method.Invoke(If([Static], Nothing, prop.Owner), New Object() {prop, value, targetType})
		End Function

	End Class
End Namespace
