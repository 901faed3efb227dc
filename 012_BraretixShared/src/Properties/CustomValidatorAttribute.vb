Imports System.Reflection

Namespace Properties

	''' <summary>
	''' Indicates that the associated property has some custom validation rules applied.
	''' </summary>
	<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=True)> _
	Public Class CustomValidatorAttribute
		Inherits ValidatorAttribute

		''' <summary>
		''' Ignored whenever Validator is set, because Validate tries the delegate first.
		''' </summary>
		Private m_MethodName As String
		''' <summary>
		''' The name of the method to invoke to perform the validation.
		''' </summary>
        ''' <remarks>
        ''' If it is known that the method is defined, then use the 'Validator' property instead as it
        ''' will be faster.
        ''' </remarks>
		Public ReadOnly Property MethodName As String
            Get
                Return m_MethodName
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
		''' Holds either a Func(Of ObjectProperty, Object, Object) or an Action(Of ObjectProperty,
		''' Object). Only the two delegate constructors set it.
		''' </summary>
		Private m_Validator As [Delegate]
		''' <summary>
		''' The validatior function to invoke.
		''' </summary>
		Public ReadOnly Property Validator As [Delegate]
            Get
                Return m_Validator
            End Get
        End Property

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="methodName">The name of the method to evaluate.</param>
		Public Sub New(ByVal methodName As String)
            m_MethodName = methodName
			m_Static = False
		End Sub

        ''' <summary>
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="validator">The action to invoke.</param>
        Public Sub New(ByVal validator As Action(Of ObjectProperty, Object))
            m_Validator = validator
        End Sub

        ''' <summary>
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="validator">The function to invoke.</param>
        Public Sub New(ByVal validator As Func(Of ObjectProperty, Object, Object))
            m_Validator = validator
        End Sub

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="methodName">The name of the method to evaluate.</param>
		''' <param name="static">Indicates if the method is static or not.</param>
		Public Sub New(ByVal methodName As String, ByVal [static] As Boolean)
            Me.m_MethodName = methodName
            Me.m_Static = [static]
		End Sub

		''' <summary>
		''' Overridden: Validates the value according to some custom rules.
		''' </summary>
		''' <param name="prop">The property being validated.</param>
		''' <param name="value">The value to validate.</param>
		Public Overrides Function Validate(ByVal prop As ObjectProperty, ByVal value As Object) As Object

            ' A delegate validator runs even when the property has no owner.
            If Me.Validator IsNot Nothing Then
                Return Me.ValidateWithValidatorMethod(prop, value)
            End If
            ' Without an owner the named method cannot be resolved, so the value is accepted
            ' unchanged.
            If prop.Owner Is Nothing Then
                Return value
            End If

            ' Same lookup as the enum provider: no FlattenHierarchy, so static methods of base
            ' classes are not found.
            Dim bindingFlags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or If(Me.[Static], BindingFlags.[Static], BindingFlags.Instance)
            Dim methodInfo As MethodInfo = prop.Owner.GetType().GetMethod(Me.MethodName, bindingFlags)
            Dim isValid As Boolean
            ' Exactly two parameters. Only the first parameter type is checked; the second
            ' receives the value as is when it already fits, else after Convert.ChangeType, so
            ' "5" becomes 5 for an Integer parameter. A value that cannot be converted throws
            ' before the method runs.
            If methodInfo IsNot Nothing AndAlso methodInfo.GetParameters().Length = 2 Then

                'More specific signature validation
                If Not methodInfo.GetParameters()(0).ParameterType.IsAssignableFrom(prop.GetType()) Then
                    'throw the exception below
                Else
                    isValid = True
                End If
            End If

            If Not isValid Then
                Throw New InvalidOperationException(String.Format("The method {0} specified as a custom validator for the property {1} of the type {2} does not exist or does not have the signature MethodName(ObjectProperty, Object).", MethodName, prop.Name, prop.Owner.GetType().Name))
            End If

            Try

                If methodInfo.ReturnType Is GetType(Void) Then
                    'If void do not assign value to returned value
                    methodInfo.Invoke(If(Me.[Static], Nothing, prop.Owner), New Object() {prop, ConvertArgument(value, methodInfo.GetParameters()(1).ParameterType)})
                Else
                    'The value returned by the validation method replaces the validated value
                    value = methodInfo.Invoke(If(Me.[Static], Nothing, prop.Owner), New Object() {prop, ConvertArgument(value, methodInfo.GetParameters()(1).ParameterType)})
                End If

            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try

            Return value
        End Function

        Private Shared Function ConvertArgument(ByVal value As Object, ByVal parameterType As Type) As Object
            If parameterType.IsInstanceOfType(value) Then
                Return value
            End If
            Return Convert.ChangeType(value, parameterType)
        End Function

        Private Function ValidateWithValidatorMethod(ByVal prop As ObjectProperty, ByVal value As Object) As Object
            Try
                ' Checked as a Func first; any other delegate is treated as the Action form and
                ' returns the value unchanged.
                If TypeOf m_Validator Is Func(Of ObjectProperty, Object, Object) Then
                    value = CType(m_Validator, Func(Of ObjectProperty, Object, Object)).Invoke(prop, value)
                Else
                    CType(m_Validator, Action(Of ObjectProperty, Object)).Invoke(prop, value)
                End If
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
            Return value
        End Function

	End Class

End Namespace
