' Wraps a value that lives elsewhere as an ObjectProperty: reads call the getter delegate and
' writes call the setter delegate. The owner's validator switch decides whether the
' ValidatorAttribute validators run first. No pending copy is kept, so Save and Cancel do nothing
' and HasChanged is False.
Namespace Properties

    Public Class CustomGenericProperty(Of T)
        Inherits ObjectProperty

#Region " Members "

        Public Property Value As T
            Get
                Return CType(GetValue(), T)
            End Get
            Set(ByVal Value As T)
                Me.SetValue(Value)
            End Set
        End Property

        Public ReadOnly Property DefaultValue As T
            Get
                Return CType(MyBase.DefaultValue, T)
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As Type
            Get
                Return GetType(T)
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the property is readonly.
        ''' </summary>
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                ' Without a setter delegate, as with the three-argument constructor, the property
                ' is read-only regardless of the base class.
                If Me.m_SetValueCallback Is Nothing Then Return True

                Return MyBase.IsReadOnly
            End Get
        End Property

        Private m_GetValueCallback As Func(Of T)
        Private m_SetValueCallback As Action(Of T)

#End Region

#Region " Constructors "

        Public Sub New(owner As Object, name As String, getValueCallback As Func(Of T))
            MyBase.New(owner, name)

            Me.m_GetValueCallback = getValueCallback
        End Sub

        Public Sub New(owner As Object, name As String, getValueCallback As Func(Of T), setValueCallback As Action(Of T))
            MyBase.New(owner, name)

            Me.m_GetValueCallback = getValueCallback
            Me.m_SetValueCallback = setValueCallback
        End Sub

#End Region

#Region " Value Methods "

        ''' <summary>
        ''' Validates the value to set for the property.
        ''' </summary>
        ''' <param name="value">The value to set.</param>
        ''' <returns>The validated value.</returns>
        Protected Overridable Function ValidateValue(value As T) As T
            ' Validation also guards writes: a read-only property throws here whenever validators
            ' run.
            If Me.IsReadOnly Then Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.DisplayName, Me.Owner.GetType()))

            ' Apply all the validators.
            Dim validators As List(Of ValidatorAttribute) = Me.GetAttributes(Of ValidatorAttribute)(True)

            ' Validators are chained, each receiving the previous one's result, so their order
            ' matters.
            For Each validator As ValidatorAttribute In validators
                value = CType(validator.Validate(Me, value), T)
            Next

            Return value
        End Function

        Protected Overrides Function GetValue() As Object
            ' No getter gives Nothing, which Value converts to T's default, e.g. 0 for Integer.
            If Me.m_GetValueCallback Is Nothing Then Return Nothing

            Return Me.m_GetValueCallback.Invoke()
        End Function

        Protected Overrides Sub SetValue(value As Object)
            ' Validation runs when the owner does not implement IPropertyValidationHandler, or
            ' does and has validators enabled; a Component being copied or deserialized has them
            ' off, so raw values reach the setter.
            If TypeOf (Me.Owner) IsNot IPropertyValidationHandler OrElse CType(Me.Owner, IPropertyValidationHandler).PropertyValidatorsEnabled Then
                value = Me.ValidateValue(CType(value, T))
            End If

            ' Without a setter the value is dropped; this is reached only with validation off,
            ' since ValidateValue throws for read-only properties.
            If Me.m_SetValueCallback IsNot Nothing Then Me.m_SetValueCallback.Invoke(CType(value, T))
        End Sub

        ''' <summary>
        ''' Follows the same path as SetValue: validated under the same condition, then handed to
        ''' the setter.
        ''' </summary>
        Public Overrides Sub FastSetValue(value As Object)
            If TypeOf (Me.Owner) IsNot IPropertyValidationHandler OrElse CType(Me.Owner, IPropertyValidationHandler).PropertyValidatorsEnabled Then
                value = Me.ValidateValue(CType(value, T))
            End If

            If Me.m_SetValueCallback IsNot Nothing Then Me.m_SetValueCallback.Invoke(CType(value, T))
        End Sub

#End Region

#Region " Save/Cancel Values "

        ''' <summary>
        ''' The CustomGenericProperty(Of T) class saves its values automatically.
        ''' </summary>
        Public Overrides Sub Save(force As Boolean)
        End Sub

        ''' <summary>
        ''' The CustomGenericProperty(Of T) class saves its values automatically.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' Always returns False for the CustomGenericProperty.
        ''' </summary>
        Public Overrides Function HasChanged() As Boolean
            Return False
        End Function

#End Region

    End Class

End Namespace
