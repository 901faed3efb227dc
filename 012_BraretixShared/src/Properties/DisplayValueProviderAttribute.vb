Imports System.Reflection

Namespace Properties

    ''' <summary>
    ''' Indicates that a property can provide its own display value.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)>
    Public Class DisplayValueProviderAttribute
        Inherits Attribute

        Private m_MethodName As String
        ''' <summary>
        ''' The name of the method to invoke to obtain the display value.
        ''' </summary>
        Public ReadOnly Property MethodName As String
            Get
                Return m_MethodName
            End Get
        End Property

        ''' <summary>
        ''' Takes priority over MethodName in GetDisplayValue. The callback constructor leaves
        ''' MethodName as Nothing and Static as False.
        ''' </summary>
        Private m_Callback As System.Func(Of ObjectProperty, String)
        Public ReadOnly Property Callback As System.Func(Of ObjectProperty, String)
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
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="methodName">The name of the method to invoke.</param>
        Public Sub New(ByVal methodName As String)
            ' The one-argument form always looks for an instance method on the owner.
            Me.New(methodName, False)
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
        Public Sub New(ByVal callback As System.Func(Of ObjectProperty, String))
            m_Callback = callback
        End Sub

        ''' <summary>
        ''' Gets the display value of the associated property.
        ''' </summary>
        ''' <param name="prop">The property associated with the attribute.</param>
        Public Function GetDisplayValue(ByVal prop As ObjectProperty) As String

            'First we need to make sure we have the required information
            'We need an owner for this because when a ManageableCollection is created the first one
            'created does not have an owner.  Subsequent ones do because they are created as part of 
            'loading and loading eventually leads back to the owner having a reference to the property
            If prop.Owner Is Nothing Then
                ' Without an owner the callback and method are skipped. A Nothing Value yields
                ' an empty string.
                Return If(prop.Value Is Nothing, String.Empty, prop.Value.ToString)
            End If

            'then we need to see if a callback is defined
            If m_Callback IsNot Nothing Then
                Return m_Callback.Invoke(prop)
            End If

            'Now we need to handle the case of using a custom method name for providing these members
            Dim bindingFlags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or If([Static], BindingFlags.[Static], BindingFlags.Instance)
            Dim methodInfo As MethodInfo = prop.Owner.GetType().GetMethod(MethodName, bindingFlags)

            Dim isValid As Boolean
            ' Accepts zero parameters or one ObjectProperty-compatible parameter, and a return
            ' type assignable to String.
            If methodInfo Is Nothing Then
                'throw the exception below
            ElseIf methodInfo.GetParameters().Length <= 1 Then

                'More specific signature validation (i.e. needs to be looked at from the method return type and allowed parameters)
                If methodInfo.GetParameters().Count = 1 AndAlso Not methodInfo.GetParameters()(0).ParameterType.IsAssignableFrom(prop.GetType()) Then
                    'throw the exception below
                ElseIf Not GetType(String).IsAssignableFrom(methodInfo.ReturnType) Then
                    'throw the exception below
                Else
                    isValid = True
                End If
            End If

            If Not isValid Then
                Throw New InvalidOperationException(String.Format("The method {0} specified as a display value provider for the property {1} of the type {2} does not exist or does not have the signature MethodName(ObjectProperty) As String or MethodName() As String.", MethodName, prop.Name, prop.Owner.GetType().Name))
            End If

            ' No TargetInvocationException unwrapping here, so exceptions thrown by the provider
            ' reach the caller wrapped.
            If methodInfo.GetParameters().Length = 0 Then
                'No params on method
                Return CStr(methodInfo.Invoke(If([Static], Nothing, prop.Owner), New Object() {}))
            Else
                'Param of type ObjectProperty
                Return CStr(methodInfo.Invoke(If([Static], Nothing, prop.Owner), New Object() {prop}))
            End If
        End Function

    End Class

End Namespace
